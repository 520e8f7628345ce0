Option Strict On
Option Explicit On

''' <summary>
''' Every member of a Module is Shared, so code anywhere in the SRUpload namespace can use these
''' names without the module name. Const values are copied into the using code when it compiles.
''' </summary>
Module modConstants

    ' Application name and description
    Public Const STR_APP_NAME As String = "SIMS DBS Upload Utility"
    Public Const STR_APP_DESC As String = "Utility used to upload the SIMS records from the Service Technician Workbench into DBS."

    ' Constants
    Public Const STR_BELLATEC = "Bellatec"
    Public Const STR_LOG_FOLDER = "Logs"
    Public Const COLON_SPACE As String = ": "
    Public Const CULTURE_NAME_ENGLISH As String = "en-US"

    ''' <summary>
    ''' Equals the number of HC_ headings at the end of this module. There are 3 file headings
    ''' (name, size, modified), 14 report headings, 5 more, and the 2 closing ones, which makes 24.
    ''' Adding or removing a heading without changing this value makes the two disagree.
    ''' </summary>
    Public Const TOTAL_HEADER_COLUMNS As Integer = 24

    Public Const DBS_UPLOAD_NONE As String = "(NONE)"
    Public Const STARTING_CUSTOM_COLUMN As Short = 4

    '   main window position and width
    Public Const WINDOW_DEFAULT_POS_LEFT As Short = 0
    Public Const WINDOW_DEFAULT_POS_TOP As Short = 0
    '   Main windows size
    Public Const WINDOW_DEFAULT_WIDTH As Short = 300
    Public Const WINDOW_DEFAULT_HEIGHT As Short = 300

    ' Workorder field lengths
    Public Const DBS_WORKORDER_LENGTH As Short = 10
    Public Const DBS_SEGMENT_LENGTH As Short = 2
    Public Const DBS_OPERATION_LENGTH As Short = 2
    ''' <summary>
    ''' Employee ids are four characters in every record kind. DBS_EMPLOYEEID_LENGTH,
    ''' SIM_EMPLOYEEID_LENGTH, LBR_EMP_LENGTH and MCM_EMPID_LENGTH are all 4, and WOPMISC0.EPIDNO is
    ''' X(4). Changing one of them alone lets the same id fit one record and not another.
    ''' </summary>
    Public Const DBS_EMPLOYEEID_LENGTH As Short = 4
    Public Const DBS_STNO_LENGTH As Short = 2
    Public Const DBS_SEG_COUNT_LENGTH As Short = 1
    Public Const DBS_SMU_UNIT_LENGTH As Short = 1
    Public Const DBS_SMU_LENGTH As Short = 7

    ' SIMS Upload field lengths
    Public Const SIM_WORKORDER_LENGTH As Short = 10
    ''' <summary>
    ''' Two characters, the AN(2) width noted for the WOSGNO segment columns below.
    ''' </summary>
    Public Const SIM_SEGMENT_LENGTH As Short = 2
    Public Const SIM_EMPLOYEEID_LENGTH As Short = 4
    Public Const SIM_RCD_CODE_LENGTH As Short = 1
    Public Const SIM_DLCMCD_LENGTH As Short = 1
    Public Const SIM_REPORTTYPE_LENGTH As Short = 1
    ''' <summary>
    ''' These match PART_NUMBER_LENGTH (20) and PART_NAME_LENGTH (18). The columns they fill, PANO20
    ''' and DS18, carry those widths in their names, so the four values move together.
    ''' </summary>
    Public Const SIM_PARTNUM_LENGTH As Short = 20
    Public Const SIM_PARTNAME_LENGTH As Short = 18
    Public Const SIM_DESC_CODE_LENGTH As Short = 2
    ''' <summary>
    ''' Twenty characters, the width in the name of the GPAN20 column it fills.
    ''' </summary>
    Public Const SIM_GROUPNO_LENGTH As Short = 20
    Public Const SIM_INOPERABLE_LENGTH As Short = 1
    Public Const SIM_COMMENTS_LENGTH As Short = 20
    Public Const SIM_DATE_LENGTH As Short = 6
    Public Const SIM_PCSSUI_LENGTH As Short = 1

    Public Const SIM_RECORD_MAX As Short = 9

    ' Note field settings
    Public Const NOTES_LENGTH_MAX As Short = 50
    '   DBS Field values
    Public Const NOTES_VAL_BOTH = "B"
    Public Const NOTES_VAL_EXTERNAL = "E"
    Public Const NOTES_VAL_INTERNAL = "I"
    ' Notes records total
    Public Const NOTES_LINES_MAX As Integer = 999

    ' Labor field lengths
    Public Const LBR_OP_LENGTH As Short = 3
    Public Const LBR_CODE_LENGTH As Short = 3
    Public Const LBR_CODE_OT As Short = 1
    Public Const LBR_EMP_LENGTH As Short = 4
    Public Const LBR_BAD_LENGTH As Short = 4
    ''' <summary>
    ''' Nine characters, the N(9) width noted for the EMPBRN branch column.
    ''' </summary>
    Public Const LBR_BRN_LENGTH As Short = 9
    Public Const LBR_AGP_LENGTH As Short = 4
    Public Const LBR_SHF_LENGTH As Short = 1
    Public Const LBR_OTI_LENGTH As Short = 1
    Public Const LBR_CLOCK_LENGTH As Short = 6
    Public Const LBR_CHGI_LENGTH As Short = 1
    Public Const LBR_REVIN_LENGTH As Short = 1
    Public Const LBR_EMPNAME_LENGTH As Short = 40
    ''' <summary>
    ''' The D suffix makes this a Decimal literal, so 99.99 is held exactly and comparisons against
    ''' Decimal man-hours carry no binary rounding.
    ''' </summary>
    Public Const LBR_MAX_MANHOURS As Decimal = 99.99D : '99.99

    ' Misc field lengths
    Public Const MCM_QTY_LENGTH As Short = 4
    ''' <summary>
    ''' Each misc cost length equals the width noted beside its WOPMISC0 column below. The quantity
    ''' is 4 for 9(4), the charge code 3 for CGCD X(3), the vehicle 5 for VHNO X(5), cost center and
    ''' store 2 for X(2), customer 7 for CUNO X(7), sequence 3 for SQNO1 9(3), and PO 20 for PONO
    ''' X(20). Change a length and its column together.
    ''' </summary>
    Public Const MCM_CHRGCODE_LENGTH As Short = 3
    Public Const MCM_COST_LENGTH As Short = 7
    Public Const MCM_VEHICLE_LENGTH As Short = 5
    Public Const MCM_COSTCENTERCODE_LENGTH As Short = 2
    Public Const MCM_STORENUMBER_LENGTH As Short = 2
    Public Const MCM_MISCCUSTOMERCLASS_LENGTH As Short = 2
    Public Const MCM_PRICEORDIND_LENGTH As Short = 1
    Public Const MCM_CUSTNO_LENGTH As Short = 7
    Public Const MCM_EMPID_LENGTH As Short = 4
    Public Const MCM_SQNO_LENGTH As Short = 3
    Public Const MCM_PONO_LENGTH As Short = 20
    Public Const MCM_TRANSCD_LENGTH As Short = 2
    ''' <summary>
    ''' Eight characters, the 9(8) width noted for DOCDT8 and LSMN8.
    ''' </summary>
    Public Const MCM_SRCDOCDT_LENGTH As Short = 8
    Public Const MCM_LASTMNTDT_LENGTH As Short = 8

    'Part Order Lengths
    Public Const PART_ORDERID_LENGTH As Short = 10
    ''' <summary>
    ''' Same widths as SIM_PARTNUM_LENGTH and SIM_PARTNAME_LENGTH, and both sets fill the same
    ''' PANO20 and DS18 column names.
    ''' </summary>
    Public Const PART_NUMBER_LENGTH As Short = 20
    Public Const PART_QTY_LENGTH As Short = 7
    Public Const PART_NAME_LENGTH As Short = 18

    ' Tables
    ' WO Header (Segment) records
    Public Const DB_WO_TABLENAME As String = "WOPHDRS0"
    Public Const DB_WO_WONO As String = "WONO"       '   work order No        Cn
    Public Const DB_WO_STNO As String = "STNO"       '   Service Tech No     AN(2)
    Public Const DB_WO_INVOICED As String = "ACTI"
    Public Const DB_WO_INV_IND As String = "O"
    Public Const DB_WO_EQSN As String = "EQMFSN"        '   Serial Number       Cn
    Public Const DB_WO_EQMFCD As String = "EQMFCD"        '   Equipment MFC       Cn
    Public Const DB_WO_SMU As String = "SVMTHR"       '   SMU                 Cn
    Public Const DB_WO_UNIT As String = "HRMII"       '   Unit                N(1)
    Public Const DB_WO_SMUD8 As String = "SMUDA8"
    Public Const DB_WO_MISCCUSTCLS As String = "MCCC"           '   Misc Customer Class    An(2)
    Public Const DB_WO_CUSTOMERNO As String = "CUNO"           '   Customer number  
    Public Const DB_WO_PORDERNO As String = "CUPONO"  '   Purchase order no
    Public Const DB_WO_NONOTE As String = "NONOTE"  'no notes tag
    Public Const DB_WO_CABTY1 As String = "CABTY1"

    Public Const DB_WO_CUNM As String = "CUNM"
    Public Const DB_WO_PRMDT8 As String = "PRMDT8"
    Public Const DB_WO_CUEQNO As String = "CUEQNO"
    Public Const DB_WO_EQMFMD As String = "EQMFMD"
 
    ' WO segment records
    Public Const DB_SEG_TABLENAME As String = "WOPSEGS0"
    ''' <summary>
    ''' WONO and WOSGNO recur as column names in WOPSEGS0, WOPOPER0, WOPSIMS0, WOPNOTE0, WOPPART0
    ''' and WOPMISC0, each through its own constant. A column renamed in one table needs only that
    ''' table's constant changed, not the others.
    ''' </summary>
    Public Const DB_SEG_WONO As String = "WONO"
    Public Const DB_SEG_SEGNO As String = "WOSGNO"
    Public Const DB_SEG_SIMCOUNT As String = "SMSSUI"        '   SIMS Count          N(2)

    Public Const DB_SEG_JBCD As String = "JBCD"    ' job code
    Public Const DB_SEG_JBCDDS As String = "JBCDDS"    ' job code desc
    Public Const DB_SEG_CPTCD As String = "CPTCD"    ' component code
    Public Const DB_SEG_CPTCDD As String = "CPTCDD"    ' component desc
    Public Const DB_SEG_COSTCENTER As String = "CSCC"    '   Cost Center         An(2)
    Public Const DB_SEG_STORENO As String = "STN1"    '   Store Number        AN(2)
    Public Const DB_SEG_MISCCUSTCLS As String = "MCCC"
    Public Const DB_SEG_MISCRECCOUNT As String = "MCRCCT"
    Public Const DB_SEG_NONOTE As String = "NONOTE"

    ' WO Operation records
    Public Const DB_OP_TABLENAME As String = "WOPOPER0"
    Public Const DB_OP_WONO As String = "WONO"           '    Work Order Number   1-7 to match
    Public Const DB_OP_SEGNO As String = "WOSGNO"          '    Segment Number      8-9 to match
    Public Const DB_OP_OPNO As String = "WOOPNO"           '    Operation
    Public Const DB_OP_JBCD As String = "JBCD"    ' job code
    Public Const DB_OP_JBCDDS As String = "JBCDDS"    ' job code desc
    Public Const DB_OP_CPTCD As String = "CPTCD"    ' component code
    Public Const DB_OP_CPTCDD As String = "CPTCDD"    ' component desc

    Public Const DB_OP_MISCRECCOUNT As String = "MCRCCT"
    Public Const DB_OP_NONOTE As String = "NONOTE"


    Public Const DB_OP_COSTCENTER As String = "CSCC"      '   Cost Center         An(2)
    Public Const DB_OP_STORENO As String = "STN1"      '   Store Number        Cn

    ' Labor Employee tables used to match name to employee id
    Public Const DB_EMP_MASTER_TABLENAME As String = "WOLEMPF0"
    ''' <summary>
    ''' The master table names the employee id EPIDNO, while WOPLEMP0 below names it EMPID. Matching
    ''' an id across the two tables needs both constants, not one shared name.
    ''' </summary>
    Public Const DB_EMPM_EID As String = "EPIDNO" ' employee id
    Public Const DB_EMP_TABLENAME As String = "WOPLEMP0"
    Public Const DB_EMP_EID As String = "EMPID" ' employee id
    Public Const DB_EMP_NAME As String = "EMPNM"     '   employee Name       Cn
    Public Const DB_EMP_BADGE As String = "EMPBAD"    '   Badge Number        N(3)
    Public Const DB_EMP_BRANCH As String = "EMPBRN"    '   Branch ID           N(9)
    Public Const DB_EMP_APG As String = "EMPAGP"    '   APG                 Cn

    ' SIMS Upload grouping indicator
    Public Const DB_GRP_TABLENAME As String = "SHPCMPC0"
    Public Const DB_GRP_SIMSIND As String = "SIMWCI"

    ' Sims Detail records
    Public Const DB_SIM_TABLENAME As String = "WOPSIMS0"
    Public Const DB_SIM_WONO As String = "WONO"       '   Work Order No       
    Public Const DB_SIM_SEGNO As String = "WOSGNO"       '   Segment No          AN(2)
    Public Const DB_SIM_RECCD As String = "RCDCD"        '   Record Code         N(1)
    Public Const DB_SIM_DLCMCD As String = "DLCMCD"      '   DLR Comp Code       
    ''' <summary>
    ''' EPIDNO, the same column name DB_EMPM_EID uses in WOLEMPF0 and DB_MSC_EPIDNO uses in
    ''' WOPMISC0.
    ''' </summary>
    Public Const DB_SIM_EMPID As String = "EPIDNO"
    Public Const DB_SIM_HOURS As String = "PIPDHR"
    Public Const DB_SIM_MILES As String = "PIPDMI"
    Public Const DB_SIM_DATE As String = "DOCDT8"
    Public Const DB_SIM_RPTYP As String = "RPTYP"
    Public Const DB_SIM_PARTNO As String = "PANO20"
    Public Const DB_SIM_PARTNAME As String = "DS18"
    Public Const DB_SIM_QTY As String = "QTY4"
    Public Const DB_SIM_DESCCODE As String = "PPDC"
    Public Const DB_SIM_GROUP As String = "GPAN20"
    Public Const DB_SIM_INOPER As String = "IOPI"
    Public Const DB_SIM_COMMENT As String = "CMNT"
    Public Const DB_SIM_MAINTDATE As String = "LSMN8"
    Public Const DB_SIM_PCSSUI As String = "PCSSUI"

    ' Notes Detail records
    Public Const DB_NOTES_TABLENAME As String = "WOPNOTE0"
    Public Const DB_NOTES_WONO As String = "WONO"       '   Work Order No       
    Public Const DB_NOTES_SEG As String = "WOSGNO"       '   Segment No          AN(2)
    Public Const DB_NOTES_OPNO As String = "WOOPNO"       '   Operation No
    Public Const DB_NOTES_NOTENO As String = "NTLNO1"       '   Note line No
    Public Const DB_NOTES_NOTE As String = "NTDA"         '   Note text
    Public Const DB_NOTES_MASTRI As String = "MASTRI"
    Public Const DB_NOTES_SOURCE As String = "SOURCI"

    ' SMU validation (must match WorkOrderClass)
    Public Const DB_SMU_WONO As String = "WONO"    ' WO number from WorkOrder table
    Public Const DB_SMU_DEFFILE As String = "EMPEQPD0"      ' serial number definition file
    Public Const DB_SMU_DEFSN As String = "EQMFS2"        ' defn serial number
    Public Const DB_SMU_PMPFILE As String = "PMPESMC0"      '   pump serial number table
    Public Const DB_SMU_USGUNIT As String = "USGCDE"      '   usage unit
    ''' <summary>
    ''' EQMFSN, the same column name DB_WO_EQSN gives in WOPHDRS0.
    ''' </summary>
    Public Const DB_SMU_EQSN As String = "EQMFSN"        ' work order serial number

    ' Labor records
    Public Const DB_LBR_TABLENAME As String = "WOPLAPR0"
    Public Const DB_LBR_WO As String = "LABWO"     '   work order
    Public Const DB_LBR_SEG As String = "LABSEG"    '   segment
    Public Const DB_LBR_OP As String = "LABOP"     '   Operation
    Public Const DB_LBR_CC As String = "LABCC"     ' cost center
    Public Const DB_LBR_SEQ As String = "LABSEQ"    '   sequence
    Public Const DB_LBR_EMP As String = "LABEMP"    '   employee number
    Public Const DB_LBR_BADGE As String = "LABBAD"    '   Badge #
    Public Const DB_LBR_BRANCH As String = "LABBRN"    '   Branch number
    Public Const DB_LBR_AGP As String = "LABAGP"    '  APG
    Public Const DB_LBR_SHIFT As String = "LABSHF"    ' shift
    Public Const DB_LBR_OTI As String = "LABOTI"    ' OT indicator
    Public Const DB_LBR_DATE As String = "LABDA8" ' date
    Public Const DB_LBR_START As String = "LABST"     ' start time
    Public Const DB_LBR_STOP As String = "LABSTP"    ' stop time
    Public Const DB_LBR_ELAPSET As String = "LABELT"   ' elapsed time
    Public Const DB_LBR_RSTART As String = "LABRS"  ' rounded start
    Public Const DB_LBR_RSTOP As String = "LABRSP"  ' rounded stop
    Public Const DB_LBR_CLOCK As String = "LABCLK" '  clock time (manhours)
    Public Const DB_LBR_CHARGE As String = "LBCHGI"   ' charge
    ''' <summary>
    ''' EMPNM, the same column name as DB_EMP_NAME in WOPLEMP0.
    ''' </summary>
    Public Const DB_LBR_NAME As String = "EMPNM"    ' employee name
    Public Const DB_LBR_EMPRNR As String = "EMPRNR"

    ' Store/Location table for Labor Approvals
    Public Const DB_STR_TABLENAME As String = "WOPSTPR0"
    Public Const DB_STR_STNO As String = "STNO"     '  store number
    Public Const DB_STR_APPROVAL As String = "LBRAPV"    '   approval required

    ' Labor code table (must match WOLabElmnt)
    Public Const DB_LCD_TABLENAME As String = "WOPLSL10"
    Public Const DB_LCD_CD As String = "CGCD"

    ' Parts Table
    Public Const DB_PRT_TABLENAME As String = "WOPPART0"
    Public Const DB_PRT_WONO As String = "WONO"
    Public Const DB_PRT_WOSGNO As String = "WOSGNO"
    Public Const DB_PRT_PANO20 As String = "PANO20"
    Public Const DB_PRT_DS18 As String = "DS18"
    Public Const DB_PRT_RFDCNO As String = "RFDCNO"
    Public Const DB_PRT_ORQY As String = "ORQY"

    ' Misc Cost Table
    Public Const DB_MSC_TABLENAME As String = "WOPMISC0"
    Public Const DB_MSC_WONO As String = "WONO"                  '   work order         9(7)
    Public Const DB_MSC_WOSGNO As String = "WOSGNO"                '   segment no         9(2)
    Public Const DB_MSC_WOOPNO As String = "WOOPNO"                '   Oper No            9(3)
    Public Const DB_MSC_CGCD As String = "CGCD"                  '   labor code         X(3)
    Public Const DB_MSC_SQNO1 As String = "SQNO1"                 '   Seq No             9(3)
    Public Const DB_MSC_UNCS As String = "UNCS"                  '   No of Services     9(4)
    Public Const DB_MSC_CUNO As String = "CUNO"                  '   customer number    x(7)
    Public Const DB_MSC_EPIDNO As String = "EPIDNO"                '   employee ID        X(4)
    Public Const DB_MSC_QTY5 As String = "QTY5"                  '   gty                9(4)
    Public Const DB_MSC_PONO As String = "PONO"                  '   customer P.O No    X(20)
    Public Const DB_MSC_VHNO As String = "VHNO"                  '   Vehicle no         X(5)
    Public Const DB_MSC_CSCC As String = "CSCC"                  '   cost center        x(2)
    Public Const DB_MSC_STN1 As String = "STN1"                 '   store no           x(2)
    Public Const DB_MSC_TRXCD As String = "TRXCD"                 '   Tran code          9(2)
    Public Const DB_MSC_DOCDT8 As String = "DOCDT8"                '   source doc date    9(8)
    Public Const DB_MSC_LSMN8 As String = "LSMN8"                 '   last mantain dt    9(8)
    Public Const DB_MSC_PROVI As String = "PROVI"                 '   Provided or ordered

    ' Misc Cost Labor Code Table
    Public Const DB_MST_TABLENAME As String = "WOPMSL20"
    Public Const DB_MST_CGCD As String = "CGCD"                 '   labor code
    Public Const DB_MST_CSCC As String = "CSCC"
    Public Const DB_MST_STN1 As String = "STN1"
    Public Const DB_MST_MCCC As String = "MCCC"
    Public Const DB_MST_CSCCOR As String = "CSCCOR"
    Public Const DB_MST_STN1OR As String = "STN1OR"
    Public Const DB_MST_MCCCOR As String = "MCCCOR"

    ''' <summary>
    ''' Kept as a String rather than a number. Its two characters fill MCM_TRANSCD_LENGTH (2) and
    ''' the 9(2) width of TRXCD exactly.
    ''' </summary>
    Public Const DB_MSC_TRANSACTIONVALUE As String = "74"                 ' transaction code

    ' Dealer Storage Location
    Public Const DB_DLR_TABLENAME As String = "WOPSTDL0"
    Public Const DB_DLR_STNO As String = "STNO"
    Public Const DB_DLR_WPDLR As String = "WPDLR"
    Public Const DB_DLR_WPSTNO As String = "WPSTNO"


    ' XML output file constants
    Public Const SR_XML_STWREPORT As String = "STWSERVICEREPORT" : ' / element for the report in the XML file
    Public Const SR_XML_HEADER As String = "REPHEADER" : ' header element tag
    Public Const SR_XML_WONO As String = "WORKORDER" : ' work order number
    Public Const SR_XML_SVCDATE As String = "SERVICEDATE" : ' Service Date
    Public Const SR_XML_CUSTOMER As String = "CUSTOMER" : ' customer name (complimentary)
    Public Const SR_XML_CUSTEQUIPNUM As String = "CUSTEQUIPNUM" : ' customer equipment number (fleet #)
    Public Const SR_XML_EMPID As String = "EMPLOYEEID" : ' technician id
    Public Const SR_XML_SMU As String = "SMU" : ' (complimentary)
    Public Const SR_XML_SMUUNIT As String = "SMUUNIT"
    Public Const SR_XML_DEALERCODE As String = "DEALERCODE" : ' dealer code
    Public Const SR_XML_SERIALNUMBER As String = "SERIALNUMBER" : ' equipment serial number
    Public Const SR_XML_INDATE As String = "INDATE" : ' in date, into the shop
    Public Const SR_XML_OUTDATE As String = "OUTDATE" : ' out date, out of the shop
    Public Const SR_XML_PROMISEDATE As String = "PROMISEDATE"
    Public Const SR_XML_MANUFACTURER As String = "MANUFACTURER"
    Public Const SR_XML_MODEL As String = "MODEL"
    Public Const SR_XML_EQUIPMENTLOCATION As String = "EQUIPMENTLOCATION"
    Public Const SR_XML_INSTRUCTIONS As String = "INSTRUCTIONS"
    Public Const SR_XML_VIN As String = "VIN" : ' vehicle identification number
    Public Const SR_XML_CABTYPE As String = "CABTYPE" : ' cab type
    Public Const SR_XML_VEHICLECONFIG As String = "VEHICLECONFIG" : ' vehicle configuraiton

    ' Segment element
    Public Const SR_XML_SEGMENTS As String = "SEGMENTS" : ' segments element
    Public Const SR_XML_SEGMENT As String = "SEGMENT" : ' / element for a segment in the XML file
    Public Const SR_XML_SEGNUM As String = "SEGMENTNO"
    Public Const SR_XML_SEGDESC As String = "SEGMENTDESC"
    Public Const SR_XML_SEGMENTINFO As String = "SEGMENTINFO" : ' / element for segment information
    Public Const SR_XML_JOBCODE As String = "JOBCODE" : ' / job code Category of complaint
    Public Const SR_XML_JOBDESC As String = "JOBDESC" : ' / job code desc      Category of complaint
    Public Const SR_XML_COMPONENTCODE As String = "COMPONENTCODE" : ' / component code Problem/Area
    Public Const SR_XML_COMPONENTDESC As String = "COMPONENTDESC" : ' / component desc Problem/Area
    Public Const SR_XML_INSTRUCTION As String = "INSTRUCTION"
    Public Const SR_XML_OPERATIONS As String = "OPERATIONS"

    ' Operation element
    Public Const SR_XML_OPERATION As String = "OPERATION" : ' / element for an operation in the XML file
    Public Const SR_XML_OPNUM As String = "OPERATIONNO" : ' work order operation number String
    Public Const SR_XML_OPDESC As String = "OPERATIONDESC"
    Public Const SR_XML_OPERATIONINFO As String = "OPERATIONINFO" : ' sub element to OPERATION
    Public Const SR_XML_BACKGROUND As String = "REPAIRBKG" : ' Description
    Public Const SR_XML_COMPLAINT As String = "CUSTOMERCOMPLAINT" : ' Complaint
    Public Const SR_XML_CAUSE As String = "FAILURECAUSE" : ' Cause
    Public Const SR_XML_DAMAGE As String = "DAMAGE" : ' damage
    Public Const SR_XML_REPAIR As String = "COMMENTS" : ' instruction/comments

    ' Sims records
    Public Const SR_XML_SIMSRECS As String = "PARTFAILED" : ' sims sub-element of the operation
    Public Const SR_XML_SIMREC As String = "PARTFAILEDREC" : ' element for one sims record

    ''' <summary>
    ''' Same strings as SR_XML_SIMSRECS and SR_XML_SIMREC, so both pairs name the same elements.
    ''' Changing one constant without its twin makes code using the two names look for different
    ''' elements.
    ''' </summary>
    Public Const SR_XML_PARTFAILED As String = "PARTFAILED" : ' sims sub-element of the operation
    Public Const SR_XML_PARTFAILEDREC As String = "PARTFAILEDREC" : ' element for one sims record

    Public Const SR_XML_PARTNO As String = "PARTNUMBER" : ' sims field: 
    Public Const SR_XML_PARTNAME As String = "PARTNAME" : ' sims field: one of INTAKE, AIR, EXHAUST, etc
    Public Const SR_XML_QUANTITY As String = "QTY" : ' sims field:
    Public Const SR_XML_PRIMARY As String = "PRIMARY" : ' sims field
    Public Const SR_XML_SECONDARY As String = "SECONDARY" : ' sims field
    Public Const SR_XML_GROUPNO As String = "GROUPNUMBER" : ' sims field:
    Public Const SR_XML_GROUPNAME As String = "GROUPNAME" : ' sims field:
    Public Const SR_XML_INOPER As String = "PRODUCTINOPERABLE" : ' sims " Yes" or "No"
    Public Const SR_XML_COMMENT As String = "PARTFAILURECOMMENTS" : ' sims comment field

    ' Labor Records
    Public Const SR_XML_LBRRECS As String = "LABORDETAILS" '   labor sub-elements of the oper
    Public Const SR_XML_LBRREC As String = "LABORDETAILSREC" '   element for 1 labor record

    ''' <summary>
    ''' The tag EMPLOYEEID also appears as SR_XML_EMPID, SR_XML_MISCEMPLOYEEID and
    ''' SR_XML_MLGEMPLOYEEID, and DATE repeats in the same way. A lookup by tag name alone, without
    ''' the enclosing record element, matches every one of them.
    ''' </summary>
    Public Const SR_XML_LBREMP As String = "EMPLOYEEID" : ' labor field Employee ID
    Public Const SR_XML_LBRDATE As String = "DATE" : ' labor field Date (YYYYMMDD)
    Public Const SR_XML_LBROT As String = "OVERTIMEINDICATOR" : ' labor field Overtime indication

    Public Const SR_XML_LBRCODE As String = "LABORCODE" : ' labor field Labor code (trans cd fld)
    Public Const SR_XML_LBRSTART As String = "STARTTIME" : ' labor field Start time
    Public Const SR_XML_LBREND As String = "ENDTIME" : ' labor field End Time
    Public Const SR_XML_LBRHOURS As String = "MANHOURS" : ' labor field manhours
    Public Const SR_XML_LBRSHIFT As String = "SHIFT" : ' labor field shift (blank = day shift)"4" = night shift

    ' Misc Cost Records
    Public Const SR_XML_MISCCOSTSRECS As String = "MISCCOST"
    Public Const SR_XML_MISCCOSTSREC As String = "MISCCOSTSREC"
    Public Const SR_XML_MISCEMPLOYEEID As String = "EMPLOYEEID" ' employee id
    Public Const SR_XML_MISCDATE As String = "DATE"
    Public Const SR_XML_MISCCHARGECODE As String = "CHARGECODE"
    Public Const SR_XML_MISCQTY As String = "QTY"
    Public Const SR_XML_MISCDESCRIPTION As String = "DESCRIPTION"
    Public Const SR_XML_MISCCOST As String = "COST"
    Public Const SR_XML_MISCCOMMENTS As String = "COMMENTS"

    ' Mileage Records
    Public Const SR_XML_MLGRECS As String = "MILEAGE"
    Public Const SR_XML_MLGREC As String = "MILEAGEREC"
    Public Const SR_XML_MLGEMPLOYEEID As String = "EMPLOYEEID"
    Public Const SR_XML_MLGDATE As String = "DATE"
    Public Const SR_XML_MLGCHARGECODE As String = "CHARGECODE"
    ''' <summary>
    ''' The mileage distance sits in an element named QTY, the same tag as SR_XML_MISCQTY. The
    ''' constant name and the tag differ on purpose to the reader only, not to the XML.
    ''' </summary>
    Public Const SR_XML_MLGDISTANCE As String = "QTY"
    Public Const SR_XML_MLGVEHICLE As String = "VEHICLE"

    Public Const SR_XML_PARTORDERRECS As String = "PARTORDERRECS"
    Public Const SR_XML_PARTORDERREC As String = "PARTORDERREC"
    Public Const SR_XML_PARTREC As String = "PART"
    Public Const SR_XML_PARTORDERID As String = "ORDERID"
    ''' <summary>
    ''' SEGMENT and OPERATION here are the same tags as SR_XML_SEGMENT and SR_XML_OPERATION. A
    ''' search from the document root without the PARTORDERREC parent finds both kinds.
    ''' </summary>
    Public Const SR_XML_PARTSEGMENT As String = "SEGMENT"
    Public Const SR_XML_PARTADDNOTES As String = "ADDNOTES"
    Public Const SR_XML_PARTOPERATION As String = "OPERATION"
    Public Const SR_XML_PARTPARTNO As String = "PARTNUMBER"
    Public Const SR_XML_PARTPARTNAME As String = "NAME"
    Public Const SR_XML_PARTQTY As String = "QUANTITY"
    Public Const SR_XML_PARTSMCS As String = "SMCS"
    Public Const SR_XML_PARTGROUPID As String = "GROUPID"
    Public Const SR_XML_PARTGROUPNAME As String = "GROUPNAME"
    Public Const SR_XML_PARTNOTE As String = "NOTE"

    ''' <summary>
    ''' Same tag as SR_XML_BACKGROUND. The two constants must keep one value or they refer to
    ''' different elements.
    ''' </summary>
    Public Const SR_XML_REPAIRBKG As String = "REPAIRBKG" ' repair back ground
    Public Const SR_XML_WORKORDERCLOSING As String = "WORKORDERCLOSING"

    Public Const SR_XML_ISJOBCOMPLETED As String = "JOBCOMPLETED"
    Public Const SR_XML_ISTHEREADDITIONALSERVICE As String = "ADDITIONALSERVICE"
    Public Const SR_XML_DIGITALIMAGES As String = "DIGITALIMAGES"

    ''' <summary>
    ''' Lower case, unlike every other tag here. XML names are case-sensitive, so VERSION would not
    ''' match.
    ''' </summary>
    Public Const SR_XML_VERSION As String = "version"
    Public Const SR_XML_UPLOADIND As String = "DBSUPLOADED"


    ' ************************************************************************************************
    ' Configuration file key XML Names
    ' ************************************************************************************************
    Public Const CF_XML_UPLOADUTILITY As String = "UPLOADUTILITY"

    Public Const CF_XML_SETTINGS As String = "SETTINGS"
    ''' <summary>
    ''' CF_XML_DISPLAYNODETAG below spells out UPLOADUTILITY and DISPLAY again as a literal path
    ''' from the document root. Renaming either element here needs that path changed too.
    ''' </summary>
    Public Const CF_XML_DISPLAY As String = "DISPLAY"
    Public Const CF_XML_DEBUG As String = "DEBUG"
    Public Const CF_XML_DSN As String = "DSN"

    Public Const CF_XML_HEIGHT As String = "HEIGHT"
    Public Const CF_XML_WIDTH As String = "WIDTH"
    Public Const CF_XML_POSLEFT As String = "POSLEFT"
    Public Const CF_XML_POSTOP As String = "POSTOP"

    Public Const CF_XML_MOVELOCATION As String = "MOVELOCATION"
    Public Const CF_XML_MOVEREPORT As String = "MOVEREPORT"

    Public Const CF_XML_LABOR As String = "LABOR"
    Public Const CF_XML_NOTES As String = "NOTES"
    Public Const CF_XML_NOTESAPPLY As String = "NOTESAPPLY"
    Public Const CF_XML_SMU As String = "SMU"

    Public Const CF_XML_USERID As String = "USERID"
    Public Const CF_XML_UPLOADMILEAGE As String = "UPLOADMILEAGE"
    Public Const CF_XML_UPLOADMISC As String = "UPLOADMISC"
    Public Const CF_XML_UPLOADSIMS As String = "UPLOADSIMS"

    Public Const CF_XML_DISPLAYID As String = "ID"
    Public Const CF_XML_VISIBLE As String = "VISIBLE"
    Public Const CF_XML_DISPLAYORDER As String = "ORDER"
    ''' <summary>
    ''' Same tag as CF_XML_WIDTH. The window width and a display column's width share one name, told
    ''' apart only by the element that encloses them.
    ''' </summary>
    Public Const CF_XML_DISPLAYWIDTH As String = "WIDTH"
    Public Const CF_XML_DISPLAYNAME As String = "NAME"
    Public Const CF_XML_ENABLEDEFAULTREPORTLOCATION As String = "ENABLEDEFAULTREPORTLOCATION"
    Public Const CF_XML_DEFAULTREPORTLOCATION As String = "DEFAULTREPORTLOCATION"
    Public Const CF_XML_STICKYPATH As String = "STICKYPATH"
    Public Const CF_XML_WINDOWSTATE As String = "WINDOWSTATE"
    Public Const CF_XML_FOLDERLISTWIDTH As String = "FOLDERLISTWIDTH"
    Public Const CF_XML_UPLOADSTATS As String = "UPLOADSTATS"
    Public Const CF_XML_CURRENTUICULTURE As String = "CURRENTUICULTURE"
    Public Const CF_XML_ENABLE_DEFAULT_DOWNLOAD_lOCATION As String = "ENABLEDEFAULTDOWNLOADLOCATION"
    Public Const CF_XML_DEFAULT_DOWNLOAD_LOCATION As String = "DEFAULTDOWNLOADLOCATION"
    '   Node tagname to display column information
    Public Const CF_XML_DISPLAYNODETAG As String = "/UPLOADUTILITY/DISPLAY"

    '   Tells the configuration settings to indent
    Public Const CF_XML_INDENTATION As Integer = 4
    ''' <summary>
    ''' With CF_XML_INDENTATION at 4, each nesting level adds four of these spaces. An element two
    ''' levels under UPLOADUTILITY starts 8 spaces in.
    ''' </summary>
    Public Const CF_XML_INDENT_CHAR As String = " "


    ' **************************************************************************************
    '   Spread column headings
    Public HC_NAME As String = "Name"
    ''' <summary>
    ''' Like HC_NAME above and every heading below, these are Public fields, not Const. Any code can
    ''' assign new text at run time, and every later reader sees the change.
    ''' </summary>
    Public HC_SIZE As String = "Size"
    Public HC_MODIFIED As String = "Modified"

    Public HC_WORKORDER As String = "Work Order"
    Public HC_EMPLOYEEID As String = "Employee ID"
    Public HC_CUSTOMER As String = "Customer"
    Public HC_DEALERCODE As String = "Dealer Code"
    Public HC_MANUFACTURER As String = "Manufacturer"
    Public HC_SERVICEDATE As String = "Service Date"
    Public HC_MODEL As String = "Model"
    Public HC_CUSTOMEREQNO As String = "Customer Equipment No"
    Public HC_SERIALNO As String = "Serial Number"
    Public HC_SMU As String = "SMU Value"
    Public HC_EQUIPMENTLOC As String = "Equipment Location"
    Public HC_INDATE As String = "In Date"
    Public HC_PROMISEDATE As String = "Promise Date"
    Public HC_OUTDATE As String = "Out Date"

    Public HC_INSTRUCTIONS As String = "Instructions"
    Public HC_VIN As String = "VIN"
    Public HC_CABTYPE As String = "Cab Type"
    Public HC_VEHICLECONFIG As String = "Vehicle Config"
    Public HC_SMUUNIT As String = "SMU Unit"

    ''' <summary>
    ''' With these two, the count of HC_ headings from HC_NAME reaches 24, the value of
    ''' TOTAL_HEADER_COLUMNS.
    ''' </summary>
    Public HC_ISJOBCOMPLETED As String = "Is Job Completed" 
    Public HC_ISTHEREADDITIONALSERVICE As String = "Is There Additional Service" 

End Module
