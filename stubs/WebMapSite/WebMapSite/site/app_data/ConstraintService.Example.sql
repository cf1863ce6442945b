-- The example site's FindIT configuration: the map "Constraints" searched on the GeognoSIS
-- stand-in at 127.0.0.1:8091 (its workspace Constraints.json), results saved to the connection
-- numbered 2 in web.config (FindITResults). The report's templates are the plug-in's own, in bin/Templates/
-- (paths from the site's folder, the example host's working folder); 20 attribute rows a page.
INSERT INTO MapSearchConfig (MapName, GeognosisUrl, ConstraintsSwdPath, TableTemplateFile, FrontTemplateFile, BackTemplateFile,
    RowHeightCoefficient, PageHeight, SaveToDB, ShowAttributesDialog, ReturnFirstAttributeOnly, TimeoutMilliseconds)
VALUES ('Constraints', 'http://127.0.0.1:8091/', 'Constraints.json', 'bin/Templates/FindIT.Table.docx', 'bin/Templates/FindIT.FrontPage.docx',
    'bin/Templates/FindIT.BackPage.docx', 0.9, 23, 1, 0, 0, 120000);

INSERT INTO ServiceConfig (ConnectionStringId, SearchesTable, ConstraintsTable, ConstraintSearchEnabledProperty,
    MasterMapPropertyToDisplay, MinimumSearchResolution, GeognosisPingInterval)
VALUES (2, 'Searches', 'Constraints', 'ConstraintSearch&', 'TOID', 5.0, 60000);
