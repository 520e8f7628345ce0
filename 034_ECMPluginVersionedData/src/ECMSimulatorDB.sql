-- ECM simulator database (ECMSimulatorDB.ocd). CEDbSimulatorDatabase.Open builds the database from
-- this script when <ProgramDirectory>/Trainer/Data/ECMSimulatorDB.ocd is missing.
-- Datalink numbers in rows are the database numbers of CEDbSimulatorDatabase.GetDatabaseDatalink:
-- 0 any datalink, 1 J1939, 2 ATA (J1708), 3 CDL, 4 VDIAG. Language 0 is English.
-- PIDTag is a signed 32-bit number: J1939 PIDs above 0x7FFFFFFF are stored negative (0xFFFFFFF2 is -14).
-- PID values are hex text, most significant byte first. Booleans are Y or N.
-- Plugins.PluginPath is the plug-in assembly file name, relative to the execution path of the program
-- (the plug-in DLL lies beside the program); PluginName is the full name of its CPluginViewV1 class.

CREATE TABLE VersionInformation (V1 dword, V2 dword, TimeStamp qword);
INSERT INTO VersionInformation VALUES (1, 3, 202401010000);

CREATE TABLE RuntimeSelectQueries (Name Char(255), SQL LongVarChar);
INSERT INTO RuntimeSelectQueries VALUES ('ECMTagAttrs', 'SELECT ECMTag, FeatureNode, ItemNode FROM ECMTagAttributes WHERE Datalink = {0} AND ECMTag = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('ItemBitmapAttrs', 'SELECT ItemTag, ItemID, PIDTag, CustomString FROM ItemAttributes WHERE Datalink = {0} AND ECMTag = {1} AND ItemType = 1');
INSERT INTO RuntimeSelectQueries VALUES ('ItemStringAttrs', 'SELECT ItemTag, ItemID, PIDTag, CustomString FROM ItemAttributes WHERE Datalink = {0} AND ECMTag = {1} AND ItemType = 3');
INSERT INTO RuntimeSelectQueries VALUES ('ItemFloatAttrs', 'SELECT ItemTag, ItemID, PIDTag, CustomString FROM ItemAttributes WHERE Datalink = {0} AND ECMTag = {1} AND ItemType = 2');
INSERT INTO RuntimeSelectQueries VALUES ('PIDsWithNoItems', 'SELECT DISTINCT PIDTag FROM PIDAttributes WHERE PIDTag NOT IN (SELECT PIDTag FROM ItemAttributes)');
INSERT INTO RuntimeSelectQueries VALUES ('Plugins', 'SELECT PluginID, PluginName, PluginDescription, PluginPath, Priority, Required FROM Plugins ORDER BY Priority');
INSERT INTO RuntimeSelectQueries VALUES ('Features', 'SELECT FeatureTag, FeatureID FROM Features WHERE Datalink = {0} AND FeatureNode = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('FeatureGroupItems', 'SELECT FeatureTag, FeatureID, StepNumber, ItemTag, ECMType, OrderTag FROM FeatureGroupItems WHERE Datalink = {0} ORDER BY FeatureTag, FeatureID, StepNumber, OrderTag');
INSERT INTO RuntimeSelectQueries VALUES ('FeatureAttrs', 'SELECT FeatureTag, FeatureID, CalDiagID, NumCalSteps FROM FeatureAttributes WHERE Datalink = {0}');
INSERT INTO RuntimeSelectQueries VALUES ('PGNInfo', 'SELECT PGNTag, DataSize FROM PGNInfo');
INSERT INTO RuntimeSelectQueries VALUES ('ParameterInfo', 'SELECT PIDTag, PGNTag, DataStartBit, DataBitLength, SegmentNumber, ParameterNumber FROM ParameterInfo');
INSERT INTO RuntimeSelectQueries VALUES ('UnitFactors', 'SELECT UnitIndex, MultiplicationFactor, UnitOffset FROM UnitFactors');
INSERT INTO RuntimeSelectQueries VALUES ('CalSteps', 'SELECT StepID, ECMTag, CalID, CalType, LastSteps, RepeatSteps, CalName, ToolID, SpecialCal FROM CalSteps');
INSERT INTO RuntimeSelectQueries VALUES ('DiagnosticCodeExceptions', 'SELECT AftermarketID, CID, FMI, Description FROM DiagnosticCodeExceptions WHERE Datalink = {0} AND Language = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('MIDDescriptions', 'SELECT MID, MIDDescription FROM MIDDescriptions WHERE Datalink = {0} AND Language = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('ScaleFactors', 'SELECT ScaleIndex, MultiplicationFactor FROM ScaleFactors');
INSERT INTO RuntimeSelectQueries VALUES ('FMIDescriptions', 'SELECT AftermarketID, FMI, FMIDescription FROM FMIDescriptions WHERE Language = {0}');
INSERT INTO RuntimeSelectQueries VALUES ('CIDDescriptions', 'SELECT AftermarketID, CID, CIDDescription FROM CIDDescriptions WHERE Datalink = {0} AND Language = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('SPNDescriptions', 'SELECT AftermarketID, SPN, SPNDescription FROM SPNDescriptions');
INSERT INTO RuntimeSelectQueries VALUES ('PIDGeneralPrivateAttrs', 'SELECT PIDTag, MaxDataLength, Signed, Metric, UpdateRate, ReadSecurityLevel, WriteSecurityLevel, UnitIndex, ScaleIndex, TattleTale, Encryption, WriteMinValue, WriteMaxValue, GraphMinValue, GraphMaxValue, DefaultGraphMinValue, DefaultGraphMaxValue, FaultIDFlag, Override, DataOffset, LSBFirst FROM PIDAttributes WHERE Datalink = {0} AND ECMTag = {1} AND PIDTag = {2}');
INSERT INTO RuntimeSelectQueries VALUES ('PIDDescriptions', 'SELECT PIDTag, Description FROM PIDDescriptions WHERE Datalink = {0} AND Language = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('Applications', 'SELECT ApplicationID, Name, Description FROM Applications WHERE ProgramType = {0} AND Language = {1} ORDER BY ApplicationID');
INSERT INTO RuntimeSelectQueries VALUES ('ApplicationECMs', 'SELECT ECMTag, Datalink, SimulationNode FROM ApplicationECMs WHERE ApplicationID = {0} ORDER BY ECMTag');
INSERT INTO RuntimeSelectQueries VALUES ('DiagnosticCodes', 'SELECT DiagCodeID, CID, FMI, Status, Count, First, Last, SecLvl, RTCFirst, RTCLast, ActivationTime, HistogramData FROM DiagnosticCodes WHERE Datalink = {0} AND DiagCodeID = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('ApplicationDiagnosticCodes', 'SELECT DiagCodeID FROM ApplicationDiagnosticCodes WHERE ApplicationID = {0} AND ECMTag = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('PIDValues', 'SELECT PIDTag, ECMTag, Value FROM PIDValues WHERE Datalink = {0} AND ECMTag = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('ECMDataSimulations', 'SELECT SimulationNode, ParentNode, Include, DefinitionID, FunctionID, Arguments FROM ECMDataSimulations ORDER BY SimulationNode, DefinitionID');
INSERT INTO RuntimeSelectQueries VALUES ('BDTDefinitions', 'SELECT BDTID, Definition FROM BDTDefinitions');
INSERT INTO RuntimeSelectQueries VALUES ('BDTFiles', 'SELECT BlockID, Index, File FROM BDTFiles WHERE ApplicationID = {0} AND ECMTag = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('QualifiedData', 'SELECT PIDTag, DataType, Value FROM QualifiedData WHERE Datalink = {0} AND ECMTag = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('Items', 'SELECT ItemTag, ItemID FROM Items WHERE Datalink = {0} AND ItemNode = {1}');
INSERT INTO RuntimeSelectQueries VALUES ('TestCommands', 'SELECT FeatureTag, FeatureID, StepNumber, State, Commands FROM TestCommands WHERE Datalink = {0} AND ApplicationID = {1} AND ECMTag = {2}');

-- Plug-ins, in message order (lowest Priority first). Required Y: loaded for every ECM.
CREATE TABLE Plugins (PluginID Char(38), PluginName Char(255), PluginDescription Char(255), PluginPath Char(255), Priority integer, Required Char(1));
INSERT INTO Plugins VALUES ('AE9F1FFA-FFEC-4971-93DA-C8A7DE2D3C06', 'BDTManager.CBDTPluginManager', 'Block data transfer', 'BDTManager.dll', 1, 'Y');
INSERT INTO Plugins VALUES ('31E9C1D1-5845-4E48-9CE4-9C3149D94DAD', 'CalibrationManager.CalibrationPluginManager', 'Calibrations and tests', 'CalibrationManager.dll', 2, 'Y');
INSERT INTO Plugins VALUES ('A007B722-FFF8-4817-B128-4A21AC1CAF3D', 'DiagnosticCodesManager.CDiagnosticCodesPlugin', 'Diagnostic codes', 'DiagnosticCodesManager.dll', 3, 'Y');
INSERT INTO Plugins VALUES ('5E36E382-0162-4006-A65D-87D1E0F01B52', 'FlashManager.CFlashPluginManager', 'Flash programming', 'FlashManager.dll', 4, 'Y');
INSERT INTO Plugins VALUES ('2B6E8F96-B111-4E57-89BF-934EF26BF6E7', 'ReadWriteManager.ReadWritePluginManager', 'PID reads and writes', 'ReadWriteManager.dll', 10, 'Y');

-- The trainer application: one simulated ECM on each of CDL, ATA and J1939.
CREATE TABLE Applications (ApplicationID integer, ProgramType integer, Language integer, Name Char(255), Description LongVarChar);
INSERT INTO Applications VALUES (1, 1, 0, 'Engine Trainer', 'One engine ECM on each of the CDL, ATA and J1939 data links');

CREATE TABLE ApplicationECMs (ApplicationID integer, ECMTag numeric(15, 0), Datalink Byte, SimulationNode integer);
INSERT INTO ApplicationECMs VALUES (1, 1001, 3, 1);
INSERT INTO ApplicationECMs VALUES (1, 1002, 2, 2);
INSERT INTO ApplicationECMs VALUES (1, 1003, 1, 3);

CREATE TABLE ECMTagAttributes (Datalink Byte, ECMTag numeric(15, 0), FeatureNode smallint, ItemNode smallint);
INSERT INTO ECMTagAttributes VALUES (3, 1001, 1, 1);
INSERT INTO ECMTagAttributes VALUES (2, 1002, 2, 2);
INSERT INTO ECMTagAttributes VALUES (1, 1003, 3, 3);

-- Scale and unit factors (raw x scale; metric = English x factor + offset).
CREATE TABLE ScaleFactors (ScaleIndex integer, MultiplicationFactor double);
INSERT INTO ScaleFactors VALUES (1, 1.0);
INSERT INTO ScaleFactors VALUES (2, 0.25);
INSERT INTO ScaleFactors VALUES (3, 0.125);
CREATE TABLE UnitFactors (UnitIndex integer, MultiplicationFactor double, UnitOffset double);
INSERT INTO UnitFactors VALUES (0, 1.0, 0.0);
INSERT INTO UnitFactors VALUES (1, 6.894757, 0.0);

CREATE TABLE PIDAttributes (Datalink Byte, ECMTag numeric(15, 0), PIDTag integer, MaxDataLength smallint, Signed Char(1), Metric Char(1),
  UpdateRate smallint, ReadSecurityLevel smallint, WriteSecurityLevel smallint, UnitIndex smallint, ScaleIndex smallint, TattleTale Char(1),
  Encryption Char(1), WriteMinValue integer, WriteMaxValue integer, GraphMinValue integer, GraphMaxValue integer, DefaultGraphMinValue integer,
  DefaultGraphMaxValue integer, FaultIDFlag Char(1), Override Char(1), DataOffset integer, LSBFirst Char(1));
INSERT INTO PIDAttributes VALUES (3, 0, 0x11, 1, 'N', 'Y', 0, 0, 2, 0, 1, 'N', 'N', 0, 255, 0, 255, 0, 255, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0x59, 2, 'N', 'Y', 0, 0, 0, 0, 1, 'N', 'N', 0, 65535, 0, 65535, 0, 65535, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF540, 2, 'N', 'N', 0, 0, 0, 1, 1, 'N', 'N', 0, 4000, 0, 4000, 0, 4000, 'N', 'Y', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF541, 2, 'N', 'N', 0, 0, 0, 1, 1, 'N', 'N', 0, 4000, 0, 4000, 0, 4000, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF542, 2, 'N', 'Y', 0, 0, 0, 0, 1, 'N', 'N', 0, 1000, 0, 1000, 0, 1000, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF80E, 2, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF80F, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF811, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF814, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0xF850, 4, 'N', 'Y', 0, 0, 1, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xBE, 2, 'N', 'Y', 0, 0, 0, 0, 2, 'N', 'N', 0, 16383, 0, 3000, 0, 3000, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xFAA2, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xFAA3, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xFB11, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xFB50, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (1, 0, 0xBE, 2, 'N', 'Y', 0, 0, 0, 0, 3, 'N', 'N', 0, 65535, 0, 3000, 0, 3000, 'N', 'N', 0, 'Y');
INSERT INTO PIDAttributes VALUES (1, 0, 0xF016, 7, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (1, 0, -14, 12, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (1, 0, -11, 10, 'N', 'Y', 0, 0, 3, 0, 1, 'N', 'N', 0, 0, 0, 0, 0, 0, 'N', 'N', 0, 'N');

CREATE TABLE PIDDescriptions (Datalink Byte, Language integer, PIDTag integer, Description Char(255));
INSERT INTO PIDDescriptions VALUES (3, 0, 0x11, 'Timing Calibration');
INSERT INTO PIDDescriptions VALUES (3, 0, 0x59, 'Total Tattletale');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF540, 'Desired Injection Actuation Pressure');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF541, 'Injection Actuation Pressure');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF542, 'Injection Actuation Pressure Driver Current');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF80E, 'Software File ID');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF80F, 'Flash Programmer Serial Number');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF811, 'ECM Serial Number');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF814, 'Software Part Number');
INSERT INTO PIDDescriptions VALUES (3, 0, 0xF850, 'Real Time Clock');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xBE, 'Engine Speed');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFAA2, 'Internal Part Number');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFAA3, 'Flash Programmer Serial Number');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFB11, 'File Part Number');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFB50, 'ECM Serial Number');
INSERT INTO PIDDescriptions VALUES (1, 0, 0xBE, 'Engine Speed');
INSERT INTO PIDDescriptions VALUES (1, 0, 0xF016, 'Device ID');
INSERT INTO PIDDescriptions VALUES (1, 0, -14, 'ECM Serial Number');
INSERT INTO PIDDescriptions VALUES (1, 0, -11, 'ECM Part Number');

-- Stored values: ECMTag 0 rows apply to every ECM of the datalink.
CREATE TABLE PIDValues (Datalink Byte, ECMTag numeric(15, 0), PIDTag integer, Value varchar(250));
INSERT INTO PIDValues VALUES (3, 0, 0x59, '0000');
INSERT INTO PIDValues VALUES (3, 1001, 0x11, '20');
INSERT INTO PIDValues VALUES (3, 1001, 0xF540, '0BB8');
INSERT INTO PIDValues VALUES (3, 1001, 0xF541, '0064');
INSERT INTO PIDValues VALUES (3, 1001, 0xF542, '01F4');
INSERT INTO PIDValues VALUES (3, 1001, 0xF80E, '0102');
INSERT INTO PIDValues VALUES (3, 1001, 0xF80F, '50524730303030303031');
INSERT INTO PIDValues VALUES (3, 1001, 0xF811, '43444C30303031303031');
INSERT INTO PIDValues VALUES (3, 1001, 0xF814, '313233343536372D3031');
INSERT INTO PIDValues VALUES (3, 1001, 0xF850, '00000000');
INSERT INTO PIDValues VALUES (2, 1002, 0xBE, '0960');
INSERT INTO PIDValues VALUES (2, 1002, 0xFAA2, '494E5430303030303031');
INSERT INTO PIDValues VALUES (2, 1002, 0xFAA3, '50524730303030303032');
INSERT INTO PIDValues VALUES (2, 1002, 0xFB11, '323334353637382D3031');
INSERT INTO PIDValues VALUES (2, 1002, 0xFB50, '41544130303031303032');
INSERT INTO PIDValues VALUES (1, 1003, 0xBE, 'C012');
INSERT INTO PIDValues VALUES (1, 1003, 0xF016, '000000000003EB');
INSERT INTO PIDValues VALUES (1, 1003, -14, '4A3139333930303031303033');
INSERT INTO PIDValues VALUES (1, 1003, -11, '333435363738392D3031');

-- DataType is the QualifiedDataType number (3 maximum possible value).
CREATE TABLE QualifiedData (Datalink Byte, ECMTag numeric(15, 0), PIDTag integer, DataType integer, Value varchar(250));
INSERT INTO QualifiedData VALUES (3, 1001, 0xF541, 3, '0FA0');

-- Items: the item node of an ECM lists its items; ItemType 1 bitmap, 2 float, 3 string.
CREATE TABLE Items (Datalink Byte, ItemNode smallint, ItemTag integer, ItemID smallint);
INSERT INTO Items VALUES (3, 1, 100, 1);
INSERT INTO Items VALUES (3, 1, 101, 1);
INSERT INTO Items VALUES (2, 2, 200, 1);
INSERT INTO Items VALUES (1, 3, 300, 1);
CREATE TABLE ItemAttributes (Datalink Byte, ECMTag numeric(15, 0), ItemTag integer, ItemID smallint, PIDTag integer, CustomString Char(255), ItemType smallint);
INSERT INTO ItemAttributes VALUES (3, 0, 100, 1, 0xF541, 'Injection Actuation Pressure', 2);
INSERT INTO ItemAttributes VALUES (3, 0, 101, 1, 0xF811, 'ECM Serial Number', 3);
INSERT INTO ItemAttributes VALUES (2, 0, 200, 1, 0xBE, 'Engine Speed', 2);
INSERT INTO ItemAttributes VALUES (1, 0, 300, 1, 0xBE, 'Engine Speed', 2);

-- Features: the feature node of an ECM lists its features (CAL: calibrations, TST: tests).
CREATE TABLE Features (Datalink Byte, FeatureNode smallint, FeatureTag Char(255), FeatureID smallint);
INSERT INTO Features VALUES (3, 1, 'CAL:Injection Actuation Pressure', 1);
INSERT INTO Features VALUES (3, 1, 'TST:Cylinder Cutout', 2);
INSERT INTO Features VALUES (2, 2, 'CAL:Injection Actuation Pressure', 1);
INSERT INTO Features VALUES (1, 3, 'CAL:Injection Actuation Pressure', 1);
CREATE TABLE FeatureAttributes (Datalink Byte, FeatureTag Char(255), FeatureID smallint, CalDiagID smallint, NumCalSteps smallint);
INSERT INTO FeatureAttributes VALUES (3, 'CAL:Injection Actuation Pressure', 1, 1, 2);
INSERT INTO FeatureAttributes VALUES (3, 'TST:Cylinder Cutout', 2, 2, 1);
INSERT INTO FeatureAttributes VALUES (2, 'CAL:Injection Actuation Pressure', 1, 1, 2);
INSERT INTO FeatureAttributes VALUES (1, 'CAL:Injection Actuation Pressure', 1, 1, 2);
CREATE TABLE FeatureGroupItems (Datalink Byte, FeatureTag Char(255), FeatureID smallint, StepNumber smallint, ItemTag integer, ECMType smallint, OrderTag smallint);
INSERT INTO FeatureGroupItems VALUES (3, 'CAL:Injection Actuation Pressure', 1, 1, 100, 0, 1);
INSERT INTO FeatureGroupItems VALUES (3, 'CAL:Injection Actuation Pressure', 1, 2, 100, 0, 1);
INSERT INTO FeatureGroupItems VALUES (2, 'CAL:Injection Actuation Pressure', 1, 1, 200, 0, 1);
INSERT INTO FeatureGroupItems VALUES (1, 'CAL:Injection Actuation Pressure', 1, 1, 300, 0, 1);

-- Test command steps: ApplicationID -1 and ECMTag 0 apply to every application and ECM, Datalink 0 to every datalink.
-- Commands: COMMAND n; PAUSE ms; GOTOSTATE state (separated by semicolons).
CREATE TABLE TestCommands (Datalink Byte, ApplicationID integer, ECMTag numeric(15, 0), FeatureTag Char(255), FeatureID smallint, StepNumber integer, State integer, Commands LongVarChar);
INSERT INTO TestCommands VALUES (3, 1, 1001, 'CAL:Injection Actuation Pressure', 1, 1, 0, 'COMMAND 0x0101; PAUSE 100');
INSERT INTO TestCommands VALUES (3, 1, 1001, 'CAL:Injection Actuation Pressure', 1, 2, 0, 'COMMAND 0x0102; GOTOSTATE 300');
INSERT INTO TestCommands VALUES (3, 1, 1001, 'CAL:Injection Actuation Pressure', 1, 1, 300, 'COMMAND 0x0103');
INSERT INTO TestCommands VALUES (0, -1, 0, 'TST:Cylinder Cutout', 2, 1, 0, 'COMMAND 0x0201');
INSERT INTO TestCommands VALUES (2, -1, 0, 'CAL:Injection Actuation Pressure', 1, 1, 0, 'COMMAND 0x0101');
INSERT INTO TestCommands VALUES (1, -1, 0, 'CAL:Injection Actuation Pressure', 1, 1, 0, 'COMMAND 0x0101');

CREATE TABLE CalSteps (StepID integer, ECMTag numeric(15, 0), CalID integer, CalType integer, LastSteps integer, RepeatSteps integer, CalName Char(255), ToolID integer, SpecialCal Char(255));
INSERT INTO CalSteps VALUES (1, 1001, 1, 1, 2, 0, 'Injection Actuation Pressure', 0, '');

-- Simulated values of an ECM: its simulation node and the parents that node names.
-- FunctionID: 1 periodic value set, 2 periodic accumulation, 3 periodic random, 4 value set on read, 5 accumulation on read.
CREATE TABLE ECMDataSimulations (SimulationNode integer, ParentNode integer, Include Char(1), DefinitionID integer, FunctionID integer, Arguments LongVarChar);
INSERT INTO ECMDataSimulations VALUES (1, 1, 'Y', 1, 5, '0xF541, 10, 3000');
INSERT INTO ECMDataSimulations VALUES (2, 2, 'Y', 2, 1, '0xBE, NUMERIC, 600, 1000, 1200, 1000');
INSERT INTO ECMDataSimulations VALUES (3, 3, 'Y', 3, 2, '0xBE, 8, 2400, 1000');

-- Diagnostic codes of the application ECMs (Status: CDLATAStatusCodes number, 1 active, 2 logged).
CREATE TABLE DiagnosticCodes (Datalink Byte, DiagCodeID integer, CID integer, FMI integer, Status integer, Count integer, First integer, Last integer,
  SecLvl integer, RTCFirst Char(19), RTCLast Char(19), ActivationTime integer, HistogramData LongVarChar);
INSERT INTO DiagnosticCodes VALUES (3, 1, 190, 3, 1, 1, 5, 6, 0, '', '', 0, '<Histogram/>');
INSERT INTO DiagnosticCodes VALUES (2, 2, 190, 3, 2, 3, 2, 7, 0, '', '', 0, '<Histogram/>');
INSERT INTO DiagnosticCodes VALUES (1, 3, 190, 4, 1, 1, 5, 6, 0, '', '', 0, '<Histogram/>');
CREATE TABLE ApplicationDiagnosticCodes (ApplicationID integer, ECMTag numeric(15, 0), DiagCodeID integer);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1001, 1);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1002, 2);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1003, 3);

CREATE TABLE CIDDescriptions (Datalink Byte, Language integer, AftermarketID smallint, CID integer, CIDDescription Char(255));
INSERT INTO CIDDescriptions VALUES (3, 0, 0, 190, 'Engine Speed Sensor');
INSERT INTO CIDDescriptions VALUES (2, 0, 0, 190, 'Engine Speed Sensor');
INSERT INTO CIDDescriptions VALUES (1, 0, 0, 190, 'Engine Speed Sensor');
CREATE TABLE FMIDescriptions (Language integer, AftermarketID smallint, FMI smallint, FMIDescription Char(255));
INSERT INTO FMIDescriptions VALUES (0, 0, 3, 'Voltage Above Normal');
INSERT INTO FMIDescriptions VALUES (0, 0, 4, 'Voltage Below Normal');
CREATE TABLE MIDDescriptions (Datalink Byte, Language integer, MID smallint, MIDDescription Char(255));
INSERT INTO MIDDescriptions VALUES (2, 0, 128, 'Engine #1');
CREATE TABLE SPNDescriptions (AftermarketID smallint, SPN integer, SPNDescription Char(255));
INSERT INTO SPNDescriptions VALUES (0, 190, 'Engine Speed');
CREATE TABLE DiagnosticCodeExceptions (Datalink Byte, Language integer, AftermarketID smallint, CID integer, FMI smallint, Description Char(255));
INSERT INTO DiagnosticCodeExceptions VALUES (3, 0, 0, 190, 3, 'Engine Speed Sensor Open Circuit');

-- J1939 parameter groups: engine speed (SPN 190) in EEC1 (PGN 61444).
CREATE TABLE PGNInfo (PGNTag integer, DataSize smallint);
INSERT INTO PGNInfo VALUES (61444, 8);
CREATE TABLE ParameterInfo (PIDTag integer, PGNTag integer, DataStartBit smallint, DataBitLength smallint, SegmentNumber smallint, ParameterNumber integer);
INSERT INTO ParameterInfo VALUES (0xBE, 61444, 24, 16, 0, 190);

CREATE TABLE BDTDefinitions (BDTID Char(255), Definition LongVarChar);
CREATE TABLE BDTFiles (ApplicationID integer, ECMTag numeric(15, 0), BlockID integer, Index integer, File LongVarChar);
-- ==== BDTManager: BDT definitions and the BDT files the simulated ECMs serve (begin) ====
-- Data transport file (block 0xCF80): block ID, version, record ID, total length, reserved, file count, then one
-- 13-byte dependency entry (0xCF90, block ID, highest version, reserved) per block ID; the plug-in builds it at start.
INSERT INTO BDTDefinitions VALUES ('DataTransport', '<BDTFile ID="DataTransport" xmlns:bdt="http://www.bdt.example">
<bdt:Data Name="BlockID" ByteSize="2">0xCF80</bdt:Data><bdt:Data Name="Version" ByteSize="2"/><bdt:Data Name="RecordID" ByteSize="4"/>
<bdt:Data Name="Length" ByteSize="2"/><bdt:Data Name="Reserved" ByteSize="2"/><bdt:Data Name="FileCount" ByteSize="1"/>
<bdt:List Index="2" To="@Length/13" IndexVariable="Entry"><bdt:Data Name="Dependency" ByteSize="2">0xCF90</bdt:Data>
<bdt:Data Name="DependentBlockID" ByteSize="2"/><bdt:Data Name="DependentVersion" ByteSize="2"/><bdt:Data Name="DependentReserved" ByteSize="7"/></bdt:List>
</BDTFile>');
-- Trip data (block 0xC100): block ID, version, record ID, data length, data.
INSERT INTO BDTDefinitions VALUES ('TripData', '<BDTFile ID="TripData" xmlns:bdt="http://www.bdt.example">
<bdt:Data Name="BlockID" ByteSize="2">0xC100</bdt:Data><bdt:Data Name="Version" ByteSize="2"/><bdt:Data Name="RecordID" ByteSize="4"/>
<bdt:Data Name="DataLength" ByteSize="2"/><bdt:Data Name="Data" ByteSize="@DataLength"/>
</BDTFile>');
-- Files of application 1: Index is the record ID of the file. The CDL ECM has two trip records (versions 1 and 3).
INSERT INTO BDTFiles VALUES (1, 1001, 0xC100, 1, 'C100000100000001000411223344');
INSERT INTO BDTFiles VALUES (1, 1001, 0xC100, 2, 'C10000030000000200025566');
INSERT INTO BDTFiles VALUES (1, 1002, 0xC100, 1, 'C100000100000001000411223344');
INSERT INTO BDTFiles VALUES (1, 1003, 0xC100, 1, 'C100000100000001000411223344');
-- ==== BDTManager (end) ====

-- ==== ReadWriteManager: rows its PID read/write jobs read (begin) ====
-- Customer passwords (ATA 0xFB45/0xFB46, CDL 0xF829/0xF82A, J1939 0xFFFFFFA8/0xFFFFFFA7), one 8-byte pair per ECM.
INSERT INTO PIDValues VALUES (2, 1002, 0xFB45, '4355535450573031');
INSERT INTO PIDValues VALUES (2, 1002, 0xFB46, '4355535450573032');
INSERT INTO PIDValues VALUES (3, 1001, 0xF829, '4355535450573031');
INSERT INTO PIDValues VALUES (3, 1001, 0xF82A, '4355535450573032');
INSERT INTO PIDValues VALUES (1, 1003, -88, '4355535450573031');
INSERT INTO PIDValues VALUES (1, 1003, -89, '4355535450573032');
-- A customer parameter kept with a tattletale count (ATA 0xFB2C, CDL 0x12), and the ATA total tattletale 0xFB41.
INSERT INTO PIDAttributes VALUES (2, 0, 0xFB2C, 1, 'N', 'Y', 0, 0, 2, 0, 1, 'Y', 'N', 0, 255, 0, 255, 0, 255, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (2, 0, 0xFB41, 2, 'N', 'Y', 0, 0, 0, 0, 1, 'N', 'N', 0, 65535, 0, 65535, 0, 65535, 'N', 'N', 0, 'N');
INSERT INTO PIDAttributes VALUES (3, 0, 0x12, 1, 'N', 'Y', 0, 0, 2, 0, 1, 'Y', 'N', 0, 255, 0, 255, 0, 255, 'N', 'N', 0, 'N');
INSERT INTO PIDValues VALUES (2, 0, 0xFB41, '0000');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFB2C, 'Customer Parameter');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFB41, 'Total Tattletale');
INSERT INTO PIDDescriptions VALUES (3, 0, 0x12, 'Customer Parameter');
-- CDL override: the desired pressure 0xF540 (Override Y) is linked through the custom string of its item to item 100 (0xF541).
INSERT INTO Items VALUES (3, 1, 102, 1);
INSERT INTO ItemAttributes VALUES (3, 0, 102, 1, 0xF540, '100', 2);
-- J1939 parameter groups: engine temperature (PGN 0xFEEE: SPN 110, 174, 175), component identification (PGN 0xFEEB:
-- make, model, serial number as '*'-ended segments), the proprietary key of PID 0xF0A0 (0x02000000 + PID: SPN 110 and 175)
-- and of the flash information PID 0xF003 (composite PID 0xFFFFFFFD, more than 1700 bytes: not split).
INSERT INTO PGNInfo VALUES (0xFEEE, 8);
INSERT INTO PGNInfo VALUES (0xFEEB, 0);
INSERT INTO PGNInfo VALUES (0x0200F0A0, 3);
INSERT INTO PGNInfo VALUES (0x0200F003, 1785);
INSERT INTO ParameterInfo VALUES (110, 0xFEEE, 0, 8, -1, 110);
INSERT INTO ParameterInfo VALUES (174, 0xFEEE, 8, 8, -1, 174);
INSERT INTO ParameterInfo VALUES (175, 0xFEEE, 16, 16, -1, 175);
INSERT INTO ParameterInfo VALUES (586, 0xFEEB, 0, -1, 0, 586);
INSERT INTO ParameterInfo VALUES (587, 0xFEEB, 0, -1, 1, 587);
INSERT INTO ParameterInfo VALUES (588, 0xFEEB, 0, -1, 2, 588);
INSERT INTO ParameterInfo VALUES (110, 0x0200F0A0, 0, 8, -1, 110);
INSERT INTO ParameterInfo VALUES (175, 0x0200F0A0, 8, 16, -1, 175);
INSERT INTO ParameterInfo VALUES (-3, 0x0200F003, 0, -1, -1, 0);
-- J1939 memory access (DM14) to the CDL area: address n is PGN 0x04000000 + n (security level, passwords, J1939-71 time).
INSERT INTO ParameterInfo VALUES (-93, 0x04FFFFA3, 0, 8, -1, 0);
INSERT INTO ParameterInfo VALUES (-90, 0x04FFFFA6, 0, 64, -1, 0);
INSERT INTO ParameterInfo VALUES (-91, 0x04FFFFA5, 0, 64, -1, 0);
INSERT INTO ParameterInfo VALUES (-2843, 0x04FFF4E5, 0, 32, -1, 0);
INSERT INTO PIDValues VALUES (1, 1003, 110, '5A');
INSERT INTO PIDValues VALUES (1, 1003, 174, '46');
INSERT INTO PIDValues VALUES (1, 1003, 175, '2326');
INSERT INTO PIDValues VALUES (1, 1003, 586, '4D414B45');
INSERT INTO PIDValues VALUES (1, 1003, 587, '4D4F44454C');
INSERT INTO PIDValues VALUES (1, 1003, 588, '53455249414C');
INSERT INTO QualifiedData VALUES (1, 1003, 110, 3, '96');
-- ==== ReadWriteManager (end) ====

-- ==== CalibrationManager: rows its calibration sessions read (begin) ====
-- Slider 1 of the ATA calibration (feature group item at step -1) moves item 201, the injection actuation pressure trim 0xFBA0.
INSERT INTO FeatureGroupItems VALUES (2, 'CAL:Injection Actuation Pressure', 1, -1, 201, 0, 1);
INSERT INTO Items VALUES (2, 2, 201, 1);
INSERT INTO ItemAttributes VALUES (2, 0, 201, 1, 0xFBA0, 'Injection Actuation Pressure Trim', 2);
INSERT INTO PIDAttributes VALUES (2, 0, 0xFBA0, 2, 'Y', 'Y', 0, 0, 1, 0, 1, 'N', 'N', -100, 100, -100, 100, -100, 100, 'N', 'N', 0, 'N');
INSERT INTO PIDDescriptions VALUES (2, 0, 0xFBA0, 'Injection Actuation Pressure Trim');
INSERT INTO PIDValues VALUES (2, 1002, 0xFBA0, '0000');
-- ==== CalibrationManager (end) ====

-- ==== DiagnosticCodesManager: more fault codes for its lists, clears and event protocol (begin) ====
-- CDL ECM 1001: a logged code, an active event and a previously active code (Status 11); ATA ECM 1002: an active code.
INSERT INTO DiagnosticCodes VALUES (3, 1301, 91, 8, 2, 2, 3, 9, 0, '', '', 4, '<Histogram/>');
INSERT INTO DiagnosticCodes VALUES (3, 1302, 111, 2, 4, 1, 1, 1, 0, '', '', 0, '<Histogram/>');
INSERT INTO DiagnosticCodes VALUES (3, 1303, 100, 1, 11, 5, 2, 8, 0, '', '', 0, '<Histogram/>');
INSERT INTO DiagnosticCodes VALUES (2, 1304, 91, 8, 1, 2, 3, 9, 0, '', '', 0, '<Histogram/>');
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1001, 1301);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1001, 1302);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1001, 1303);
INSERT INTO ApplicationDiagnosticCodes VALUES (1, 1002, 1304);
INSERT INTO CIDDescriptions VALUES (3, 0, 0, 91, 'Throttle Position Sensor');
INSERT INTO CIDDescriptions VALUES (3, 0, 0, 100, 'Engine Oil Pressure Sensor');
INSERT INTO CIDDescriptions VALUES (3, 0, 0, 111, 'Engine Coolant Level');
INSERT INTO CIDDescriptions VALUES (2, 0, 0, 91, 'Throttle Position Sensor');
INSERT INTO FMIDescriptions VALUES (0, 0, 8, 'Abnormal Frequency');
-- ==== DiagnosticCodesManager (end) ====
