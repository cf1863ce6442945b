-- The tables FindIT saves its searches to (ServiceConfig.SearchesTable and ConstraintsTable), for
-- PostgreSQL with PostGIS: one row a search, one row a constraint layer found by it.
CREATE TABLE Searches (
    POLYGONID uuid NOT NULL PRIMARY KEY,
    SEARCHTIME timestamp NOT NULL,
    GEOMETRY geometry NOT NULL,
    CONSTRAINTS boolean NOT NULL
);

CREATE TABLE Constraints (
    POLYGONID uuid NOT NULL REFERENCES Searches (POLYGONID),
    CONSTRAINTLAYER text NOT NULL,
    CONSTRAINTIDCOLUMN text
);
