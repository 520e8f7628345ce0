using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.IO;
using System.Collections;
using System.Resources;
using Microsoft.Win32;

namespace SellaDor
{
    public partial class WizSecondStep : UserControl
    {

        /// <summary>
        /// Negative so AddDays moves back: with To on the 10th, From starts on the 3rd.
        /// </summary>
        private const int ONEWEEK               = -7;//FromDateRangePicker (upto Today) is initially filled with one week old date 
        /// <summary>
        /// Image slots double as TreeNode image indices: 0 module, 1 info, 2 exclamation.
        /// Reordering the array changes the icons shown in the tree.
        /// </summary>
        private const int SIZEOFIMAGEARRAY      = 3;
        private const int SUCCESS               = 0;
        private const int FAILURE               = -1;

        const int INVALID_INDEX = -1;

        const string OIPLOGFILESREGISTRYPATH    = @"SOFTWARE\Offboard Information Products\Component Logger";
        const string OIPLOGFILESREGISTRYKEY     = "Path";


        const string RESOURCE_DLL_NAME          = "SellaDor.resources";
        const string WIZARDSTRINGS              = "SellaDor.Resources";
        const string LOGFILEEXTENSION           = "*.olf";
        const string ONESPACE                   = " ";


        //IMAGES STRINGS FROM RESOURCE FILE
        const string ECMIMAGE                   = "RC_IMG_ECM";
        const string INFOIMAGE                  = "RC_IMG_INFO";
        const string EXCLAMATIONIMAGE           = "RC_IMG_EXCLAMATION";
        //------END IMAGES STRINGS FROM RESOURCE FILE


        //ECM TREE STRINGS FROM RESOURCE FILES
        const string NOECMFOUND                         = "RC_NO_ECM_FOUND";
        const string LOGFILECONTAINSCRITICALERROR       = "RC_LOG_FILE_CONTAINS_CRITICAL_ERROR";
        const string TEXT1                              = "RC_TEXT1";
        const string TEXT2                              = "RC_TEXT2";
        const string FROM                               = "RC_FROM";
        const string TO                                 = "RC_TO";
        const string ECMFOUNDINLOGFILE                  = "RC_ECM_FOUND_IN_LOG_FILE";
        const string LOGFILE                            = "RC_LOG_FILE";
        const string NOLOGFILESFOUNDINSPECIFIEDDATERANGE = "RC_NO_LOG_FILES_FOUND_IN_SPECIFIED_DATE_RANGE";
        //-----END ECM TREE STRINGS FROM RESOURCE FILES


        //LOG FILE INFO STRING FROM RESOURCE FILE        
        const string CREATIONDATE           = "RC_CREATION_DATE";
        const string CREATIONTIME           = "RC_CREATION_TIME";
        const string LOGFILEINFO            = "RC_LOG_FILE_INFO";
        //------END LOG FILE INFO STRINGS FROM RESOURCE FILE    

       
        //ECM INFO PANEL FROM RESOURCE FILE
        const string ECMSERIALNUM           = "RC_ECM_SERIAL_NUM";
        const string ENGINESERIALNUM        = "RC_ENGINE_SERIAL_NUM";
        const string PRODUCTID              = "RC_PRODUCT_ID";
        const string SOFTWARE_GROUP_PART_NUMBER  = "RC_SOFTWARE_GROUP_PART_NUM";
        const string PERSONALITY_MODULE_PART_NUMBER = "RC_PERSONALITY_MODULE_PART_NUM";
        const string UNAVAILABLE                 = "RC_UNAVAILABLE";
        //-------END ECM INFO PANEL FROM RESOURCE FILE
       
        //ECM INFORMATION GROUP BOX TEXT FROM RESOURCE FILE
        const string ECM_INFORMATION            = "RC_ECM_INFORMATION";
       //----------

       System.Resources.ResourceManager m_RM;


        //PRIVATE VARIABLES
        private string             m_BRIDEMEXLogFilesPath;
        private Image[]            m_ResourceImages;
        private ImageList          m_ImageList=null;
        private int                m_ListBoxIndex;
        private string             m_ECMSerialNumber;
        private string             m_ProductID;
        private string             m_SoftwareGroupPartNum;
        private string             m_PersonalityModulePartNum;
        private string             m_EngineSerialNum;
        private string             m_Unavailable;
        //------------------



        public WizSecondStep()
        {
            InitializeComponent();
            //Get the log files path entry from the registry
            RegistryKey regKey  = Registry.LocalMachine;
            // OpenSubKey opens the key read-only, so no write access to HKLM is needed.
            regKey              = regKey.OpenSubKey(OIPLOGFILESREGISTRYPATH);
            // A missing Path value makes GetValue return null and ToString throw. The added
            // separator lets file names be appended directly to build full paths.
            m_BRIDEMEXLogFilesPath   = regKey.GetValue(OIPLOGFILESREGISTRYKEY).ToString() + Path.DirectorySeparatorChar;

            m_RM = new System.Resources.ResourceManager("SellaDor.Properties.Resources", this.GetType().Assembly);
       
            return;
        }

        /// <summary>
        /// Returns full paths of the checked files in list order, and an empty list when nothing is
        /// checked. Checking is separate from selection, which only drives the tree.
        /// </summary>
        public ArrayList GetCheckedLogFiles()
        {
            ArrayList al    = new ArrayList();
            string LogFile;

            foreach(Object logfile in LogFilesChkListBox.CheckedItems)
            {
                LogFile = m_BRIDEMEXLogFilesPath+logfile.ToString(); 
                al.Add(LogFile);
            }

            return al;
        }

        private int LoadBRIDEMEXLogFiles()
        {
            LogFilesChkListBox.Items.Clear();
            // INVALID_INDEX makes the SelectedIndexChanged guard treat the next selection,
            // including index 0 below, as new.
            m_ListBoxIndex = INVALID_INDEX;

            try
            {

                //Load the Log files from the log files folder
                DirectoryInfo di          = new DirectoryInfo(m_BRIDEMEXLogFilesPath);
                // A missing or unreadable folder throws here and is reported by the catch, leaving
                // the list empty.
                FileInfo[] rgInfo         = di.GetFiles(LOGFILEEXTENSION);

                foreach (FileInfo fi in rgInfo)
                {
                    //Filter the log files from the specified Dates
                    if ( fi.LastWriteTime.Date >= FromDatePicker.Value.Date)
                    {
                        if (fi.LastWriteTime.Date <= ToDatePicker.Value.Date)
                        {
                            LogFilesChkListBox.Items.Add(fi.Name);
                        }
                    }
                }


                //Show the ECM tree info only if the logfiles are found in the specified date range                
                if (LogFilesChkListBox.Items.Count > 0)
                {
                    // Setting SelectedIndex raises SelectedIndexChanged, which records 0 in
                    // m_ListBoxIndex so clicking the same row later does not reparse the file.
                    LogFilesChkListBox.SelectedIndex = 0;
                    //Call method to load the ECM Info in the tree portion
                    loadECMInfoInTree(LogFilesChkListBox.SelectedItem.ToString());
                }
                else
                {
                    //Reset the Info if there is no log files in the specified Date range
                    CriticalErrLbl.Visible      = false;
                    // Captions without values, matching the state before any file was read.
                    CreationDateLbl.Text        = m_RM.GetString(CREATIONDATE);
                    CreationTimeLbl.Text        = m_RM.GetString(CREATIONTIME);
                    ECMTree.Nodes.Clear();
                    // Image index 2 is the exclamation image from the list built in Load.
                    TreeNode treeNode       = new TreeNode(m_RM.GetString(NOLOGFILESFOUNDINSPECIFIEDDATERANGE),2,2);
                    treeNode.ForeColor      = Color.Red;
                    ECMTree.Nodes.AddRange(new TreeNode[]{treeNode});                               
                }


            }

            catch (Exception ex)
            {
                // Errors are reported here rather than thrown; callers get FAILURE.
                Program.ShowError(ex);
                return FAILURE;
            }

            return SUCCESS;
        }

        /// <summary>
        /// Fills captions, the tree image list and the field prefixes, then sets the date range,
        /// which loads the list.
        /// </summary>
        private void WizSecondStep_Load(object sender, EventArgs e)
        {
            try
            {
                //Set Resource related strings for GUI                       
                CriticalErrLbl.Text             = m_RM.GetString(LOGFILECONTAINSCRITICALERROR);
                SelectLogFileLbl.Text           = m_RM.GetString(TEXT1);
                DateRangeGroupBox.Text          = m_RM.GetString(TEXT2);
                ToLbl.Text                      = m_RM.GetString(TO);
                FromLbl.Text                    = m_RM.GetString(FROM);
                LogFileInfoGrpBox.Text          = m_RM.GetString(LOGFILEINFO);
                EcmInfoLbl.Text                 = m_RM.GetString(ECM_INFORMATION);


                //---Create ImageList for the Tree ----Image                

                m_ImageList                     = new ImageList();
                m_ResourceImages                = new Image[SIZEOFIMAGEARRAY];

                m_ResourceImages[0]             = (Image)m_RM.GetObject(ECMIMAGE);
                m_ResourceImages[1]             = (Image)m_RM.GetObject(INFOIMAGE);
                m_ResourceImages[2]             = (Image)m_RM.GetObject(EXCLAMATIONIMAGE);
                m_ImageList.Images.AddRange(m_ResourceImages);
                m_ListBoxIndex                  = 0;
                
                //tag the ImageList to the Treeview
                ECMTree.ImageList               = m_ImageList;    

                //Set GUI Texts
                CreationDateLbl.Text            = m_RM.GetString(CREATIONDATE);
                CreationTimeLbl.Text            = m_RM.GetString(CREATIONTIME);

                //ECM Serial Number object has text + additional space added to be more effecient when setting SerialNumber
                m_ECMSerialNumber               = m_RM.GetString(ECMSERIALNUM) + ONESPACE;
                //Product ID object has text + additional space added to be more effecient when setting test
                m_ProductID                     = m_RM.GetString(PRODUCTID) + ONESPACE;
                //SoftWare GroupPair number object has text + additional space added to be more effecient when setting test
                m_SoftwareGroupPartNum          = m_RM.GetString(SOFTWARE_GROUP_PART_NUMBER) + ONESPACE;
                //Personality Module Part Number object has text + additional space added to be more effecient when setting test
                m_PersonalityModulePartNum      = m_RM.GetString(PERSONALITY_MODULE_PART_NUMBER) + ONESPACE;
                //Engine Serial Number object has text + additional space added to be more effecient when setting test
                m_EngineSerialNum               = m_RM.GetString(ENGINESERIALNUM) + ONESPACE;
                // m_Unavailable object is used to compare serial -number/engine serial number/Product ID/part number to an unavailable string
                m_Unavailable                   = m_RM.GetString(UNAVAILABLE); 


                // Must stay last: the new value raises ValueChanged, which loads the files and
                // tree using the image list, prefixes and captions set above.
                FromDatePicker.Value            = ToDatePicker.Value.AddDays(ONEWEEK);

                }
                catch (Exception ex)
                {
                // Any failure above skips the remaining steps, including the initial list load.
                Program.ShowError(ex);
                }
            return;

        }

        private void FromDatePicker_ValueChanged(object sender, EventArgs e)
        {
            LoadBRIDEMEXLogFiles();
        }

        private void ToDatePicker_ValueChanged(object sender, EventArgs e)
        {
            LoadBRIDEMEXLogFiles();
        }

        private void LogFilesChkListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only a change of row reparses the file; m_ListBoxIndex holds the row last shown in
            // the tree.
            if(LogFilesChkListBox.SelectedIndex != m_ListBoxIndex)
            {
                // loadECMInfoInTree only ever shows the critical-error label, so it is hidden here
                // before each load.
                CriticalErrLbl.Visible          = false;
                //Store the current index for next iteration
                m_ListBoxIndex                   = LogFilesChkListBox.SelectedIndex;
                //Call method to load the ECM Info in the tree portion
                if (LogFilesChkListBox.SelectedItem != null)
                {
                    loadECMInfoInTree(LogFilesChkListBox.SelectedItem.ToString());
                }
            }
        }

        //Method to load the ECM Info in the tree portion

        private int loadECMInfoInTree(String LogFileName)
        {
            try
            {
                ECM ecm;
                //ECM List is a dynamic array containing list of ECM found when parsing an OILF file    
                ECMList ecms;

                //Retrieve the Log file that was selected (clicked) by the user in the chklistbox
                //and put it in the OILF for parsing
                String file     = m_BRIDEMEXLogFilesPath + LogFileName;
                // Parsing happens before the tree and labels are touched, so if it throws they
                // keep showing the previous file.
                BRIDEMEXLogFile oilf = new BRIDEMEXLogFile(file);
                ecms            = new ECMList();
                ecms            = oilf.Parse();

                //Dynamic nodes allocation
                //One Root node for the Number of ECM's Found
                //One Child node for Serial number 
                //Another child node for Product ID
                //Another child node for Engine serial number 
                //Another child node for the software group or personality module part number


                //Update the creation date and time labels
                CreationDateLbl.Text = m_RM.GetString(CREATIONDATE) + ONESPACE + oilf.CreationDate;
                CreationTimeLbl.Text = m_RM.GetString(CREATIONTIME) + ONESPACE + oilf.CreationTime;

                //Initially the Tree is cleared to show the ECM's found in one particular log file (selected)
                ECMTree.Nodes.Clear();

                //Root node that has ECM's found in the log file
                TreeNode rootNode = new TreeNode();
                rootNode.ForeColor       = Color.Red;

                if (oilf.HasCriticalErrors)
                {
                 CriticalErrLbl.Visible     = true;
                 // LogFilesChkListBox.Text is the selected item's text, so the error tooltip names
                 // the file.
                 String strErrorText        = LogFilesChkListBox.Text + ONESPACE + m_RM.GetString(LOGFILECONTAINSCRITICALERROR);
                 errorProvider1.SetError(CriticalErrLbl, strErrorText);                 
                }
               //display only if ECMList has one or more valid Serial numbers
               if(ecms.Count == 0)
               {

                   rootNode.Text = m_RM.GetString(NOECMFOUND);                   
               }
               else
               
               {
                  
                   rootNode.Text        = m_RM.GetString(ECMFOUNDINLOGFILE);

                    //Create as many nodes as there are ecms
                    foreach(ECM serialNumber in ecms)
                    {
                        TreeNode serialNumberNode,productIDNode,EngSerialNumberNode,softWareGrPartNumNode;
                        // Each field the module does not report is shown with the Unavailable text
                        // instead of a value.
                        if (serialNumber.IsSerialNumberAvailable)
                        {
                            serialNumberNode                                               = new TreeNode(m_ECMSerialNumber + serialNumber.SerialNumber,1,1);
                        }
                        else
                        {
                            serialNumberNode                                               = new TreeNode(m_ECMSerialNumber + m_Unavailable, 1, 1);
                        }

                        if (serialNumber.IsProductIDAvailable)
                        {
                            productIDNode                                                  = new TreeNode(m_ProductID + serialNumber.ProductID,1,1);
                        }
                        else
                        {
                            productIDNode                                                  = new TreeNode(m_ProductID + m_Unavailable,1,1);
                        }

                        if (serialNumber.IsEngineSerialNumberAvailable)
                        {
                            EngSerialNumberNode                                            = new TreeNode(m_EngineSerialNum + serialNumber.EngineSerialNumber,1,1); 
                        }
                        else
                        {
                            EngSerialNumberNode                                            = new TreeNode(m_EngineSerialNum + m_Unavailable,1,1);
                        }

                        // The same part number value goes under either caption;
                        // IsSoftwareGroupPartNumSupported only picks which caption.
                        if (serialNumber.IsSoftwareGroupPartNumSupported)
                        {
                            softWareGrPartNumNode                                          = new TreeNode(m_SoftwareGroupPartNum + serialNumber.SoftwareGroupOrPersonalityModulePartNum,1,1);
                        }
                        else
                        {
                            softWareGrPartNumNode                                          = new TreeNode(m_PersonalityModulePartNum + serialNumber.SoftwareGroupOrPersonalityModulePartNum, 1, 1);
                        }

                        ecm                                                                = serialNumber;

                        String ecmName                                                     = ecm.Name;

                        // Children appear in this array's order, not creation order: serial, part
                        // number, engine serial, product ID. Image index 0 is the module image.
                        TreeNode ecmRootTreeNode                                           = new TreeNode(ecmName, 0 ,0 ,new TreeNode[]{serialNumberNode, softWareGrPartNumNode, EngSerialNumberNode ,productIDNode});

                        ecmRootTreeNode.ForeColor                                           = Color.Blue;


                        rootNode.Nodes.Add(ecmRootTreeNode);
                    }
                }
               
                // The root is added in both branches, so after a successful load the tree always
                // holds exactly one top node.
                ECMTree.Nodes.Add(rootNode);

                  // Expanded after adding, so every module and its fields show without clicking.
                  ECMTree.ExpandAll(); 

               return SUCCESS;
            }

            catch (Exception ex)
            {
                Program.ShowError(ex);
                return FAILURE;
            }
        }

        /// <summary>
        /// Includes the trailing separator added in the constructor.
        /// </summary>
        public String BRIDEMEXLogFilePath
        {
            get
            {
                return m_BRIDEMEXLogFilesPath;
            }
        }
    }
}
