/*
 * Reads a text log line by line and turns its ECM-information lines into ECM objects held in one
 * ECMList. Parse keys each line by its characters at positions 2 and 3, collects consecutive "02"
 * lines into a block, and passes that block to the ECM constructor when a later "03" line closes
 * it. Lines with code "04" only raise the critical-error flag. Before reading, the file's
 * last-write time is stored as the creation date and time. The ECMList is created once per
 * instance, so calling Parse again adds to the same list, which drops ECMs whose device ID it
 * already holds.
 */
#region

using System;
using System.Collections;
using System.IO;
using System.Text;

#endregion

namespace SellaDor
{
    public class BRIDEMEXLogFile
    {
     
        /// <summary>
        /// Two-character codes compared with positions 2 and 3 of each log line; Parse acts only on
        /// "02", "03" and "04", and lines with any other code are passed over.
        /// </summary>
        private const string MESSAGE_HEADERINFO = "00";
        private const string MESSAGE_DATALINK = "01";
        private const string MESSAGE_ECMINFO = "02";
        private const string MESSAGE_GENERALINFO = "03";
        private const string MESSAGE_CRITICALERRORS = "04";
        private const string MESSAGE_COMETCLIENTINFO = "05";
        private const string MESSAGE_FLASHFILEDATA = "06";
        private const string MESSAGE_CDL = "07";
        private const string MESSAGE_ATA = "08";
        private const string MESSAGE_J1939 = "09";
        private const string MESSAGE_FLASH_STATE_CHANGES = "0A";
        private const string MESSAGE_TIME_TO_FLASH_FILE = "0B";
        private const string MESSAGE_FLASH_TIMEOUT = "0C";
        private const string MESSAGE_COM_INTERFACE_TRAFFIC = "0D";
        private const string MESSAGE_TOOL_USED = "0E";
        private const string MESSAGE_DATABASE = "0F";
        private const string MESSAGE_FLEX_INFO = "10";
        private const string MESSAGE_FLEX_WARNING = "11";
        private const string MESSAGE_FLEX_ERROR = "12";
        private const string MESSAGE_CONNECTION_COMPLETE = "13";
        private const string MESSAGE_DISCONNECT = "14";
        private const string MESSAGE_DEBRAND = "15";
        private const string MESSAGE_COMET_FACTORY_CALLS = "16";
        private const string MESSAGE_START_LOG = "17";
        private const string MESSAGE_PLAIN_TEXT = "18";
        private const string MESSAGE_BRIDEMEX_ERROR = "19";
        private const string MESSAGE_BDT_INFO = "1A";

        private const string SOFTWARE_GROUP_PART_NUMBER = "Software Group Part Number";
        private const string PERSONALITY_MODULE_PART_NUMBER = "Personality Module Part Number";

        /// <summary>
        /// Only stored by the constructor; Parse checks it, and if no file exists there Parse
        /// returns the list unchanged instead of reporting an error.
        /// </summary>
        private string m_FilePath;
        /// <summary>
        /// Set by Parse when any line carries code "04" and never cleared, so it stays true across
        /// later Parse calls.
        /// </summary>
        private bool m_HasCriticalErrors;
        private ECMList m_ECMList;
        /// <summary>
        /// Taken from the file's last-write time, not its creation time; both strings stay null
        /// until Parse finds the file.
        /// </summary>
        private string m_CreationDate;
        private string m_CreationTime;

        #region constructors

        public BRIDEMEXLogFile(string FilePath)
        {
            m_HasCriticalErrors = false;
            m_ECMList = new ECMList();
            m_FilePath = FilePath;
        }

        #endregion

        #region properties

        public bool HasCriticalErrors
        {
            get { return m_HasCriticalErrors; }
        }

        public string CreationTime
        {
            get { return m_CreationTime; }
        }

        public string CreationDate
        {
            get { return m_CreationDate; }
        }

        #endregion

        #region public functions

        /// <summary>
        /// Returns the instance's single ECMList. A block of "02" lines becomes an ECM only when an
        /// "03" line follows it, so a block still open when the file ends is not added. Exceptions
        /// are caught here, and ECMs added before the exception are still returned.
        /// </summary>
        public ECMList Parse()
        {
            string line;
            // True while ecmArray holds "02" lines that have not yet been turned into an ECM.
            bool IsECM = false;
            var ecmArray =
                new ArrayList();

            try
            {
                if (File.Exists(m_FilePath))
                {
                    var fileInfo = new FileInfo(m_FilePath);
                    m_CreationDate = String.Format("{0:D}", fileInfo.LastWriteTime);
                    m_CreationTime = String.Format("{0:T}", fileInfo.LastWriteTime);
                    fileInfo = null;

                    // FileShare.ReadWrite lets the log be read even while another process still
                    // has it open for writing.
                    FileStream fileStream = File.Open(m_FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                    var stm = new StreamReader(fileStream, Encoding.Default);
                    line = stm.ReadLine();

                    while (line != null)
                    {
                        String identifier = "";
                        // Lines of four characters or fewer keep an empty identifier and match no
                        // code; for a line starting "xx02", the identifier is "02".
                        if (line.Length > 4)
                        {
                            identifier = line.Substring(2, 2);
                        }

                        if (identifier.Equals(MESSAGE_ECMINFO))
                        {
                            // Keeps only the text from position 20 on; ECM.ParseECMProperties
                            // later splits that remainder at its colons.
                            line = line.Substring(20, line.Length - 20);
                            ecmArray.Add(line);
                            if (IsECM == false)
                            {
                                IsECM = true;
                            }
                        }
                        else if (identifier.Equals(MESSAGE_GENERALINFO))
                        {
                            if (IsECM != false)
                            {
                                // The ECM constructor reads the lines at once, so the same
                                // ArrayList can be cleared and reused for the next block; ECMList
                                // may still drop this ECM if its device ID was seen before or 15
                                // ECMs are already held.
                                m_ECMList.AddECM(new ECM(ecmArray));
                                ecmArray.Clear();
                                IsECM = false;
                            }
                        }
                        else if (identifier.Equals(MESSAGE_CRITICALERRORS))
                        {
                            // Only sets the flag; the line is not stored and does not close an
                            // open ECM block.
                            m_HasCriticalErrors = true;
                        }
                        line = stm.ReadLine();
                    }
                    stm.Close();
                    stm.Dispose();
                    fileStream.Dispose();
                    stm = null;
                    fileStream = null;
                }
            }

            catch (Exception ex)
            {
                string errorMessage = "Error Message: " + ex.Message + "\n";
                errorMessage = errorMessage + "Error Source: " + ex.Source + "\n";
                errorMessage = errorMessage + "Stack Trace: " + ex.StackTrace;
            }

            return m_ECMList;
        }

        private string ParseECMINFO(string EcmInfo)
        {
            string ECMProp = "";

            ECMProp = EcmInfo.Substring(20, EcmInfo.Length - 20);
            int indexofcolon = ECMProp.IndexOf(':');
            if (indexofcolon != -1)
            {
                ECMProp = ECMProp.Remove(0, indexofcolon + 2);
            }

            int IndexForBracket = ECMProp.IndexOf('[');
            if (IndexForBracket != -1)
            {
                ECMProp = ECMProp.Remove(IndexForBracket, ECMProp.Length - IndexForBracket);
            }
            return ECMProp.Trim();
        }
        #endregion
    }
}
