/*
 * Holds the fixed strings the report code works with: file names for generated pages, the log,
 * stylesheets and images; the names of the data tables; and the column names of each table.
 * DBTABLES lists the table names, and most of the other classes are named after one of its fields
 * (for example T_LABOR), so a table's name and its columns can be read from the matching pair. The
 * T_SIS_ classes have no field of the same name in DBTABLES and list upper-case names for the
 * parts data. Every class holds only const strings, needs no instance and keeps no state. Only
 * T_WORKORDER has an access modifier, internal, and a class in a namespace without a modifier is
 * internal too, so all of them have the same access.
 */
namespace Bellatec.ServiceReport.Constants
{
	/// <summary>
	/// File names and base names that the report reads or writes; the image entries carry no
	/// extension.
	/// </summary>
	class FILE_NAME
	{
		public const string APPDATA_HTML = "AppData.html";
		public const string SERVICE_REP_LOG = "ServiceReport.log";
		public const string CONVERT_2006B_XSL = "Convert2006B.xsl";
		public const string CONVERT_2004A_XSL = "Convert2004A.xsl";
		/// <summary>
		/// CONVERT_2003B_XSL, CONVERT_2003A_XSL and CONVERT_2002B_XSL all hold "Convert2003.xsl",
		/// so those three resolve to one stylesheet, while 2006B and 2004A each name their own;
		/// giving one of the three a separate file means editing only that constant.
		/// </summary>
		public const string CONVERT_2003B_XSL = "Convert2003.xsl";
		public const string CONVERT_2003A_XSL = "Convert2003.xsl";
		public const string CONVERT_2002B_XSL = "Convert2003.xsl";
		public const string TEMPRPT_XML = "TempRpt.xml";
		public const string ATTACHMENT_HTML = "Attachment.html";
		/// <summary>
		/// The six image names are base names without an extension, and each image kind has a
		/// preview name formed by adding "Preview" to its base.
		/// </summary>
		public const string ET_IMAGE_BASENAME = "ETImage";
		public const string ET_IMAGE_PREVIEW_BASENAME = "ETImagePreview";
		public const string DT_IMAGE_BASENAME = "DTImage";
		public const string DT_IMAGE_PREVIEW_BASENAME = "DTImagePreview";
		public const string ATTACH_IMAGE_BASENAME = "AttachImage";
		public const string ATTACH_IMAGE_PREVIEW_BASENAME = "AttachImagePreview";
	}

	/// <summary>
	/// Table names. Inside this class a bare name such as T_LABOR means the constant declared here,
	/// not the column class of the same name, because C# finds the member before the type in the
	/// namespace; qualify the class with the namespace if it is needed here.
	/// </summary>
	class DBTABLES
	{
		public const string T_ADD_OPPS = "AdditionalOpportunities";
		public const string T_DIGITAL_IMAGES = "DigitalImages";
		public const string T_LABOR = "Labor";
		public const string T_MISCCOSTS = "MiscCosts";
		public const string T_MILEAGE = "Mileage";
		public const string T_PCF = "PartCausingFailure";
		public const string T_PART_ORDER = "PartsOrdered";
		public const string T_PART_ORDER_ITEMS = "PartOrderItems";
		public const string T_REPAIR_BKG = "RepairBackground";
		public const string T_SEGMENT_INFO = "SegmentInfo";
		public const string T_SEGMENT = "Segment";
		public const string T_WORKORDER = "WorkOrder";
		public const string T_WO_CLOSING = "WorkorderClosing";
		public const string T_TRUCK = "Truck";
		public const string T_ATTACHMENTS = "Attachments";
		public const string T_ATTACHMENTOBJECTS = "AttachmentObjects";
		public const string T_APPLICATIONDATA = "ApplicationData";
		public const string T_APPLICATIONDATAOBJECTS= "ApplicationDataObjects";

		//Language XML
		public const string T_LANGUAGE = "Language";

		//SIS_PARTSAPPLICATIONDATA database
		//SIS_PARTSFILE database and other database tables
		public const string T_PARTSLIST = "PARTSLIST";
		public const string T_PARTDETAILS = "PARTDETAILS";
		public const string T_PART = "PART";
		public const string T_PARTORDERREC = "PARTORDERREC";
		/// <summary>
		/// The field name and its value differ: the table is named "HEADER", the same text as
		/// T_SIS_PARTORDERREC.TC_HEADER.
		/// </summary>
		public const string T_PARTHEADER = "HEADER";
	}

	class T_PARTSLIST
	{
		public const string TC_REPORT_SEGMENT = "ReportSegment";
		public const string TC_ORDER_ID = "OrderID";
		public const string TC_WORK_ORDER = "WorkOrder";
		public const string TC_SERIAL_NUM = "SerialNumber";
		public const string TC_SEGMENT = "Segment";
		/// <summary>
		/// The value is lower-case "operation", while T_PART_ORDER.TC_OPERATION is "Operation", so
		/// the two constants are not interchangeable wherever names are compared by case.
		/// </summary>
		public const string TC_OPERATION = "operation";
		public const string TC_NOTES = "Notes";
		public const string TC_MODEL = "Model";
	}

	class T_PARTDETAILS
	{
		public const string TC_PART_NAME = "PARTNAME";
		public const string TC_PART_NUMBER = "PARTNUMBER";
		public const string TC_PART_QTY = "PARTQTY";
		public const string TC_PART_SMCS = "PARTSMCS";
		public const string TC_PART_NOTE = "PARTNOTE";
		public const string TC_PART_GRP_NAME = "PARTGROUPNAME";
		public const string TC_PART_GRP_NUM = "PARTGROUPNUMBER";
	}

	/// <summary>
	/// BaseString and NewString are the only two columns listed for the Language table.
	/// </summary>
	class T_LANGUAGE
	{
		public const string TC_BASE_STRING = "BaseString";
		public const string TC_NEW_STRING = "NewString";
	}

	/// <summary>
	/// TC_ID and TC_WOID recur with the same text "ID" and "WOID" in most table classes below, so
	/// every table that has these columns uses one spelling for them; T_WORKORDER has TC_ID but no
	/// WOID column.
	/// </summary>
	class T_ADD_OPPS
	{        
		public const string TC_ID = "ID";        
		public const string TC_WOID = "WOID";        
		public const string TC_ADD_SRVC = "AdditionalServiceReqd";        
		public const string TC_REQ_QUOT = "CustRequestForQuote"; 
		public const string TC_REQ_PSSR = "CustRequestPSSRToContact"; 
		public const string TC_COMMENTS = "Comments";
	}

	/// <summary>
	/// TC_IMG_DATA and TC_IMG_FILEPATH are separate columns, so an image row has both a data column
	/// and a path column.
	/// </summary>
	class T_DIGITAL_IMAGES
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_IMG_TITLE = "ImgTitle";
		public const string TC_IMG_COMMENTS = "ImgComments";
		public const string TC_IMG_TIMESTAMP = "ImgTimestamp";
		public const string TC_IMG_DATA = "ImgData";
		public const string TC_IMG_TYPE = "ImgType";
		public const string TC_IMG_FILEPATH = "ImgFilePath";
	}

	class T_LABOR
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_LABORDATE = "LaborDate";
		public const string TC_EMPLOYEEID = "EmployeeID";
		public const string TC_OVERTIMEINDICATOR = "OvertimeIndicator";
		public const string TC_LABORCODE = "LaborCode";
		public const string TC_STARTTIME = "StartTime";
		public const string TC_ENDTIME = "EndTime";
		public const string TC_SHIFT = "Shift";
        public const string TC_MANHOURS = "ManHours";
        /// <summary>
        /// OperationNo sits next to SegmentNo here and in T_MISCCOSTS, T_MILEAGE, T_PCF,
        /// T_PART_ORDER, T_REPAIR_BKG, T_SEGMENT_INFO and T_SEGMENT, all with the same text.
        /// </summary>
        public const string TC_OPERATIONNO = "OperationNo";
	}

	class T_MISCCOSTS
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_EMPLOYEEID = "EmployeeID";
		public const string TC_CHARGECODE = "ChargeCode";
		public const string TC_EXPENSEDATE = "ExpenseDate";
		public const string TC_QTY = "Quantity";
		public const string TC_DESC = "Description";
		public const string TC_COST = "Cost";
		/// <summary>
		/// The constant name is singular but its value is "Comments"; T_PCF.TC_COMMENT instead
		/// holds "PartFailureComments", so the same field name maps to different columns in
		/// different classes.
		/// </summary>
		public const string TC_COMMENT = "Comments";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	class T_MILEAGE
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_EMPLOYEEID = "EmployeeID";
		public const string TC_VEHICLE = "Vehicle";
		public const string TC_CHARGECODE = "ChargeCode";
		public const string TC_EXPENSEDATE = "ExpenseDate";
		public const string TC_QTY = "Quantity";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	/// <summary>
	/// Columns of the PartCausingFailure table, which DBTABLES names T_PCF.
	/// </summary>
	class T_PCF
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_PARTNUMBER = "PartNumber";
		public const string TC_PARTNAME = "PartName";
		public const string TC_QTY = "Quantity";
		public const string TC_PRIMARY = "PrimaryReason";
		public const string TC_SECONDARY = "SecondaryReason";
        public const string TC_GROUPNUMBER = "GroupNumber";
        public const string TC_GROUPNAME = "GroupName";
		public const string TC_SMCS = "SMCS";
		public const string TC_COMMENT = "PartFailureComments";
        public const string TC_PROD_INOPERABLE = "ProductInoperable";
        public const string TC_CAT = "CAT";
        /// <summary>
        /// TC_PARTNUMBER_NAME is its own column, "PartNumberName", apart from TC_PARTNUMBER and
        /// TC_PARTNAME.
        /// </summary>
        public const string TC_PARTNUMBER_NAME = "PartNumberName";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	class T_PART_ORDER
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_ORDERID = "OrderID";
		/// <summary>
		/// The field is named TC_WORKORDER but its column is "WOCustomerNo", unlike
		/// T_WORKORDER.TC_WORKORDER and T_SIS_HEADER.TC_WORKORDER, which hold "WorkOrder" and
		/// "WORKORDER".
		/// </summary>
		public const string TC_WORKORDER = "WOCustomerNo";
		public const string TC_OPERATION = "Operation";
		public const string TC_ADD_NOTES = "AdditionalNotes";
		/// <summary>
		/// Uses a TR_ prefix rather than TC_, like the TR_ names in T_SIS_PARTORDERREC, and its
		/// value matches no column listed in the other classes.
		/// </summary>
		public const string TR_PARTS_DETAILS = "PartsAndDetail";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	/// <summary>
	/// Upper-case names for the parts order data; DBTABLES names that table T_PARTORDERREC, not
	/// after this class.
	/// </summary>
	class T_SIS_PARTORDERREC
	{
		public const string TC_HEADER = "HEADER";
		public const string TC_SEGMENT = "SEGMENT";
		public const string TC_REPORTSEGMENT = "REPORTSEGMENT";
		public const string TC_NOTES = "NOTES";
		public const string TC_PARTNUMBER = "PARTNUMBER";
		public const string TC_PARTNAME = "PARTNAME";
		public const string TC_PARTQTY = "PARTQTY";
		public const string TC_PARTSMCS = "PARTSMCS";
		public const string TC_PARTNOTE = "PARTNOTE";
		public const string TC_PARTGROUPNUMBER = "PARTGROUPNUMBER";
		public const string TC_PARTGROUPNAME = "PARTGROUPNAME";
		/// <summary>
		/// Each of these three values joins two upper-case table names with an underscore, such as
		/// PARTSLIST and PARTDETAILS; the middle one keeps a TC_ prefix though its value has the
		/// same form.
		/// </summary>
		public const string TR_PARTSLIST_PARTDETAILS = "PARTSLIST_PARTDETAILS";
		public const string TC_PARTSFILE_PARTSLIST = "PARTSFILE_PARTSLIST";
		public const string TR_PARTORDERREC_PART = "PARTORDERREC_PART";
	}

	/// <summary>
	/// TC_SEG "Segment" and TC_SEGMENT "SEGMENT" differ only in case, so they must not be swapped
	/// where names are compared by case; TC_SEGMENTNO uses the mixed-case form of the other
	/// classes.
	/// </summary>
	class T_SIS_PARTORDER
	{
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_SEG = "Segment";
		public const string TC_SEGMENT = "SEGMENT";
		public const string TC_ADDNOTES = "ADDNOTES";
		public const string TC_NAME = "NAME";
		public const string TC_QUANTITY = "QUANTITY";
		public const string TC_SMCS = "SMCS";
		public const string TC_NOTE = "NOTE";
		public const string TC_GROUPID = "GROUPID";
		public const string TC_GROUPNAME = "GROUPNAME";
	}

	class T_SIS_HEADER
	{
		public const string TC_WORKORDER = "WORKORDER";
	}


	/// <summary>
	/// Item rows carry PartOrderID rather than WOID, and quantity here is "Qty", not "Quantity" or
	/// "QUANTITY" as in the other classes.
	/// </summary>
	class T_PART_ORDER_ITEMS
	{
		public const string TC_ID = "ID";
		public const string TC_PART_ORDER_ID = "PartOrderID";
		public const string TC_PART_NO = "PartNo";
		public const string TC_NAME = "PartName";
		public const string TC_QUANTITY = "Qty";
		public const string TC_TYPE = "PartType";
		public const string TC_SMCS = "SMCS";
		public const string TC_NOTE = "PartNote";
		public const string TC_GRPNAME = "GroupName";
		public const string TC_GRPNUMBER = "GroupNumber";
	}

	class T_REPAIR_BKG
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_COMPLAINT = "CustomerComplaint";
		public const string TC_CAUSE = "CauseOfFailure";
		public const string TC_DAMAGE = "ResultantDamage";
		public const string TC_COMMENTS = "RepairProcessComments";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	/// <summary>
	/// Code and description each have their own column, and JobCodeDesc and ComponentCodeDesc are
	/// further separate columns, so changing one does not touch the others.
	/// </summary>
	class T_SEGMENT_INFO
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_JOBCODE = "JobCode";
		public const string TC_JOBDESC = "JobDesc";
        public const string TC_JOBCODEDESC = "JobCodeDesc";
		public const string TC_COMPONENTCODE = "ComponentCode";
		public const string TC_COMPONENTDESC = "ComponentDesc";
        public const string TC_COMPONENTCODEDESC = "ComponentCodeDesc";
		public const string TC_WOSTARTDATE = "WOStartDate";
		public const string TC_WOENDDATE = "WOEndDate";
        public const string TC_INSTRUCTION = "Instruction";
        public const string TC_OPERATIONNO = "OperationNo";
	}

	class T_SEGMENT
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_SEGMENTNO = "SegmentNo";
		public const string TC_SEGMENTDESC = "SegmentDesc";
        public const string TC_DISPLAYDESC = "SegmentDisplayDesc";
        public const string TC_OPERATIONNO = "OperationNo";
        public const string TC_OPERATIONDESC = "OperationDesc";
	}

	/// <summary>
	/// The TC_WARRANTY value is spelled "WarantyPartsReturned", and a column lookup has to use that
	/// exact text rather than the field name's spelling.
	/// </summary>
	class T_WO_CLOSING
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_JOBCOMPLETED = "JobCompleted";
		public const string TC_PARTSRESTOCK = "PartsRestocked";
		public const string TC_REMAN = "RemanReturned";
		public const string TC_WARRANTY = "WarantyPartsReturned";
		public const string TC_TOOLS = "ToolsReturned";
        public const string TC_SIMS = "SIMSUpdated";
	}

	/// <summary>
	/// InDate, OutDate and PromiseDate each have a companion column named with an IsSet suffix, and
	/// T_TRUCK does the same for DeliveryDate.
	/// </summary>
	internal class T_WORKORDER
	{
		public const string TC_ID = "ID";
		public const string TC_DEALERCODE = "DealerCode";
		public const string TC_WORKORDER = "WorkOrder";
		public const string TC_MANUFACTURER = "Manufacturer";
		public const string TC_SERVICEDATE = "ServiceDate";
		public const string TC_EMPLOYEEID = "EmployeeID";
		public const string TC_MODEL = "Model";
		public const string TC_EQUIPNO = "EquipmentNo";
		public const string TC_CUSTOMER = "Customer";
		public const string TC_SERIALNO = "SerialNumber";
		/// <summary>
		/// SMU and SMUUnit are separate columns, so the unit is stored apart from the value.
		/// </summary>
		public const string TC_SMU = "SMU";
		public const string TC_SMU_UNIT = "SMUUnit";
		public const string TC_EQUIP_LOC = "EquipmentLocation";
		public const string TC_INSTRUCTIONS = "Instructions";
		public const string TC_SESSION_ID = "SessionID";
		public const string TC_INDATE = "InDate";
		public const string TC_OUTDATE = "OutDate";
        public const string TC_PROMISEDATE = "PromiseDate";
        public const string TC_INDATEISSET = "InDateIsSet";
        public const string TC_OUTDATEISSET = "OutDateIsSet";
        public const string TC_PROMISEDATEISSET = "PromiseDateIsSet";
	}

	class T_TRUCK
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_VIN = "VIN";
		public const string TC_CABTYPE = "CabType";
		public const string TC_VEHICLECONFIG = "VehicleConfig";
		public const string TC_DELIVERYDATE = "DeliveryDate";
		public const string TC_MANUFACTURER = "Manufacturer";
		public const string TC_MODEL = "Model";
        public const string TC_DELIVERYDATEISSET = "DeliveryDateIsSet";
	}

	/// <summary>
	/// AttachmentOID appears with the same text here and in T_APPLICATIONDATA.
	/// </summary>
	class T_ATTACHMENTS
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_FILENAME = "Filename";
		public const string TC_SIZE = "FileSize";
		public const string TC_TIMESTAMP = "ModifiedTime";
		public const string TC_DESCRIPTION = "Description";
		public const string TC_ATTACHMENT_OID = "AttachmentOID";
		public const string TC_TITLE = "Title";
	}

	/// <summary>
	/// The objects tables list only an ID and a BinObject column; T_APPLICATIONDATAOBJECTS uses the
	/// same two names.
	/// </summary>
	class T_ATTACHMENTOBJECTS
	{
		public const string TC_ID = "ID";
		public const string TC_OBJECT = "BinObject";
	}

	/// <summary>
	/// ReportType sits under TC_TYPE and ApplicationID under TC_APPID, separate from the
	/// Application column.
	/// </summary>
	class T_APPLICATIONDATA
	{
		public const string TC_ID = "ID";
		public const string TC_WOID = "WOID";
		public const string TC_APPLICATION = "Application";
		public const string TC_REPORTNAME = "ReportName";
		public const string TC_CREATETIME = "CreateTime";
		public const string TC_ATTACHMENT_OID = "AttachmentOID";
		public const string TC_APPID = "ApplicationID";
		public const string TC_TYPE = "ReportType";
	}

	class T_APPLICATIONDATAOBJECTS
	{
		public const string TC_ID = "ID";
		public const string TC_OBJECT = "BinObject";
	}
}
