-- FindIT's configuration database (the connection string "ConstraintService"), for SQLite: the
-- column types give the .NET types that ConstraintsDb reads (INT: Int32, INTEGER: Int64,
-- DOUBLE: Double, BOOLEAN: Boolean). MapSearchConfig holds one row a map, ServiceConfig one row.
CREATE TABLE MapSearchConfig (
    MapName TEXT NOT NULL PRIMARY KEY,
    GeognosisUrl TEXT,
    ConstraintsSwdPath TEXT,
    TableTemplateFile TEXT,
    FrontTemplateFile TEXT,
    BackTemplateFile TEXT,
    RowHeightCoefficient DOUBLE NOT NULL,
    PageHeight INT NOT NULL,
    SaveToDB BOOLEAN NOT NULL,
    ShowAttributesDialog BOOLEAN NOT NULL,
    ReturnFirstAttributeOnly BOOLEAN NOT NULL,
    TimeoutMilliseconds INT NOT NULL
);

CREATE TABLE ServiceConfig (
    ConnectionStringId INTEGER NOT NULL,
    SearchesTable TEXT,
    ConstraintsTable TEXT,
    ConstraintSearchEnabledProperty TEXT,
    MasterMapPropertyToDisplay TEXT,
    MinimumSearchResolution DOUBLE NOT NULL,
    GeognosisPingInterval INT NOT NULL
);
