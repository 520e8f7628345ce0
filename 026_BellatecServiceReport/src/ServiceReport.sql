-- Service Report database (was the Access file ServiceReport.mdb): the 18 tables the business objects read
-- and write. DataAccess creates the database from this script when the file is missing.
CREATE TABLE IF NOT EXISTS WorkOrder (ID INTEGER PRIMARY KEY AUTOINCREMENT, SessionID INT, DealerCode TEXT, WorkOrder TEXT,
  ServiceDate DATETIME, EmployeeID TEXT, Customer TEXT, EquipmentNo TEXT, Model TEXT, SerialNumber TEXT, SMU TEXT, SMUUnit TEXT,
  Manufacturer TEXT, EquipmentLocation TEXT, Instructions TEXT, InDate DATETIME, OutDate DATETIME, PromiseDate DATETIME,
  InDateIsSet BIT, OutDateIsSet BIT, PromiseDateIsSet BIT);
CREATE TABLE IF NOT EXISTS Truck (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, VIN TEXT, CabType TEXT, VehicleConfig TEXT,
  DeliveryDate DATETIME, Manufacturer TEXT, Model TEXT, DeliveryDateIsSet BIT);
CREATE TABLE IF NOT EXISTS WorkorderClosing (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, JobCompleted TEXT, PartsRestocked TEXT,
  RemanReturned TEXT, WarantyPartsReturned TEXT, ToolsReturned TEXT, SIMSUpdated TEXT);
CREATE TABLE IF NOT EXISTS AdditionalOpportunities (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, AdditionalServiceReqd TEXT,
  CustRequestForQuote TEXT, CustRequestPSSRToContact TEXT, Comments TEXT);
CREATE TABLE IF NOT EXISTS Segment (WOID INT, SegmentNo TEXT, SegmentDesc TEXT, OperationNo TEXT, OperationDesc TEXT,
  PRIMARY KEY (WOID, SegmentNo, OperationNo));
CREATE TABLE IF NOT EXISTS SegmentInfo (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT, JobCode TEXT,
  JobDesc TEXT, ComponentCode TEXT, ComponentDesc TEXT, WOStartDate DATETIME, WOEndDate DATETIME, Instruction TEXT);
CREATE TABLE IF NOT EXISTS RepairBackground (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT,
  CustomerComplaint TEXT, CauseOfFailure TEXT, ResultantDamage TEXT, RepairProcessComments TEXT);
CREATE TABLE IF NOT EXISTS Labor (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT, EmployeeID TEXT,
  LaborDate DATETIME, OvertimeIndicator TEXT, LaborCode TEXT, StartTime DATETIME, EndTime DATETIME, Shift TEXT, ManHours DOUBLE);
CREATE TABLE IF NOT EXISTS MiscCosts (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT, EmployeeID TEXT,
  ExpenseDate DATETIME, ChargeCode TEXT, Quantity DOUBLE, Description TEXT, Cost CURRENCY, Comments TEXT);
CREATE TABLE IF NOT EXISTS Mileage (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT, EmployeeID TEXT,
  Vehicle TEXT, ExpenseDate DATETIME, ChargeCode TEXT, Quantity DOUBLE);
CREATE TABLE IF NOT EXISTS PartCausingFailure (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, SegmentNo TEXT, OperationNo TEXT,
  PartNumber TEXT, PartName TEXT, Quantity INT, PrimaryReason TEXT, SecondaryReason TEXT, GroupNumber TEXT, GroupName TEXT, SMCS TEXT,
  PartFailureComments TEXT, ProductInoperable TEXT, CAT BIT);
CREATE TABLE IF NOT EXISTS PartsOrdered (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, OrderID TEXT, SegmentNo TEXT, OperationNo TEXT,
  WOCustomerNo TEXT, Operation TEXT, AdditionalNotes TEXT);
CREATE TABLE IF NOT EXISTS PartOrderItems (ID INTEGER PRIMARY KEY AUTOINCREMENT, PartOrderID INT, PartNo TEXT, Qty INT, SMCS TEXT,
  PartName TEXT, PartNote TEXT, PartType TEXT, GroupName TEXT, GroupNumber TEXT);
CREATE TABLE IF NOT EXISTS DigitalImages (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, ImgTitle TEXT, ImgComments TEXT,
  ImgTimestamp DATETIME, ImgData BLOB, ImgType TEXT, ImgFilePath TEXT);
CREATE TABLE IF NOT EXISTS Attachments (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, Filename TEXT, FileSize INT, ModifiedTime DATETIME,
  Description TEXT, Title TEXT, AttachmentOID INT);
CREATE TABLE IF NOT EXISTS AttachmentObjects (ID INTEGER PRIMARY KEY AUTOINCREMENT, BinObject BLOB);
CREATE TABLE IF NOT EXISTS ApplicationData (ID INTEGER PRIMARY KEY AUTOINCREMENT, WOID INT, Application TEXT, ReportName TEXT,
  CreateTime DATETIME, AttachmentOID INT, ApplicationID TEXT, ReportType TEXT);
CREATE TABLE IF NOT EXISTS ApplicationDataObjects (ID INTEGER PRIMARY KEY AUTOINCREMENT, BinObject BLOB);
