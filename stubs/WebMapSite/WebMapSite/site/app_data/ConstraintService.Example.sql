-- The example site's FindIT configuration: the map "Constraints" searched on the GeognoSIS
-- stand-in at 127.0.0.1:8091 (its workspace Constraints.json), results saved to the connection
-- numbered 2 in web.config (FindITResults). The report templates come with the PDF report.
INSERT INTO MapSearchConfig (MapName, GeognosisUrl, ConstraintsSwdPath, TableTemplateFile, FrontTemplateFile, BackTemplateFile,
    RowHeightCoefficient, PageHeight, SaveToDB, ShowAttributesDialog, ReturnFirstAttributeOnly, TimeoutMilliseconds)
VALUES ('Constraints', 'http://127.0.0.1:8091/', 'Constraints.json', '', '', '', 1.0, 250, 1, 0, 0, 120000);

INSERT INTO ServiceConfig (ConnectionStringId, SearchesTable, ConstraintsTable, ConstraintSearchEnabledProperty,
    MasterMapPropertyToDisplay, MinimumSearchResolution, GeognosisPingInterval)
VALUES (2, 'Searches', 'Constraints', 'ConstraintSearch&', 'TOID', 5.0, 60000);
