CREATE TABLE SystemSettings (
    Secret3 TEXT NOT NULL,
    Secret4 TEXT NOT NULL
);
