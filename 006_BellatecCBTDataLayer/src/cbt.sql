-- cbt.mdb (CBT data, read only) as SQLite: the three tables the data layer reads and sample rows.
CREATE TABLE Datasets (SNPrefix TEXT, DatasetID TEXT, ProdFam TEXT, SNLow INTEGER, SNHigh INTEGER);
CREATE TABLE Codes (DatasetID TEXT, Code TEXT, CodePage TEXT);
CREATE TABLE CBTSettings (Key TEXT, Value TEXT);
INSERT INTO Datasets VALUES ('ABC', 'DS1001', 'ENGINE', 1, 99999);
INSERT INTO Datasets VALUES ('XYZ', 'DS2001', 'TRUCK', 1, 49999);
INSERT INTO Datasets VALUES ('XYZ', 'DS2002', 'TRUCK', 50000, 99999);
INSERT INTO Datasets VALUES ('DEF', 'DS3001', 'LOADER', 1, 99999);
INSERT INTO Codes VALUES ('DS1001', '110-3', 'codes\110-3.html');
INSERT INTO Codes VALUES ('DS3001', '110-3', 'codes\110-3.html');
INSERT INTO CBTSettings VALUES ('PicklistIndex', 'cbt\cbtdata\picklist\index.html');
INSERT INTO CBTSettings VALUES ('PicklistRoot', 'cbt\cbtdata\picklist');
INSERT INTO CBTSettings VALUES ('DVDDatasetRoot', 'cbt\datasets');
