/*
 * Holds the identifying fields of one ECM, built from the colon-separated lines of one log block.
 * The constructor sets each field to "Unavailable", then ParseECMProperties overwrites just the
 * fields whose key it recognises and whose value is not empty, so data the log lacks stays
 * "Unavailable". The availability properties test for that marker, and the public setters let
 * callers change most fields after parsing. Keys are matched by exact text, so line order matters
 * only where a later line for the same key, or a later line without a colon, overwrites an earlier
 * one.
 */
#region

using System;
using System.Collections;

#endregion

namespace SellaDor
{
    public class ECM
    {
        #region class variables

        private const int NUM_OF_ECMINFO_PROPERTIES = 7;
        /// <summary>
        /// Marker for a field the log did not supply; the availability properties compare against
        /// it by value, so a parsed or assigned value that is literally "Unavailable" also reads as
        /// not available.
        /// </summary>
        private const string UNAVAILABLE = "Unavailable";
        private string m_Name;
        private string m_UID;
        /// <summary>
        /// Filled by either part-number key, with the last such line winning; the flag below only
        /// records that a Software Group line with a value was seen.
        /// </summary>
        private string m_SoftwareGroupOrPersonalityModulePartNum;
        private string m_EngineSerialNum;
        private string m_DeviceID;
        private string m_EcmSerialNumber;
        private string m_ProductID;
        private string m_EcmAddress;
        private bool m_IsSoftwareGroupPartNumSupported;

        #endregion

        #region constructors

        /// <summary>
        /// ECMProperties is read during construction and not stored, so the caller may clear or
        /// reuse the list afterwards.
        /// </summary>
        public ECM(ArrayList ECMProperties)
        {
            // Defaults must be set before parsing, because ParseECMProperties only assigns fields
            // it finds with a non-empty value.
            m_Name = UNAVAILABLE;
            m_UID = UNAVAILABLE;
            m_SoftwareGroupOrPersonalityModulePartNum = UNAVAILABLE;
            m_EngineSerialNum = UNAVAILABLE;
            m_DeviceID = UNAVAILABLE;
            m_EcmSerialNumber = UNAVAILABLE;
            m_ProductID = UNAVAILABLE;
            m_EcmAddress = UNAVAILABLE;
            m_IsSoftwareGroupPartNumSupported = false;

            ParseECMProperties(ref ECMProperties);
        }

        #endregion

        #region public functions

        /// <summary>
        /// Parses the ECM Properties and assigns them to their corresponding values for the ecm.
        /// ECM Property Order as it appears in the log:
        /// 2 Name
        /// 3 UID
        /// 4 Personality Module Part Number or Software Group Part Number
        /// 5 Engine Serial Number
        /// 6 Device ID
        /// 7 ECM serial number
        /// 8 Product ID
        /// </summary>
        /// <param name="ECMProperties">The parameters that need to be passed in for the 
        /// constructor depends on what data you are pulling from the log file and 
        /// the order in that the data will be ordered when it is passed to the ECM constructor.
        /// </param>
        private void ParseECMProperties(ref ArrayList ECMProperties)
        {
            // index is always 0, so tempArray[index] is the key and tempArray[index + 1] is the
            // value.
            const int index = 0;
            int testIndex = 0;
            const char delimiter = ':';
            string propValue;

            String[] tempArray;

            string tempProp;
            string tempPropValue;

            // Each entry is one log line with its 20-character prefix already removed by
            // BRIDEMEXLogFile.Parse.
            foreach (string prop in ECMProperties)
            {
                // A line with no colon is taken as the ECM name; when a block has several such
                // lines, the last one wins.
                testIndex = prop.IndexOf(delimiter);
                if (testIndex == -1)
                {
                    m_Name = prop;
                }
                else
                {
                    // Split cuts at every colon, so only the text between the first and second
                    // colon is kept; for example "Product ID: A:B" gives key "Product ID" and
                    // value "A".
                    tempArray = prop.Split(delimiter);
                    tempProp = tempArray[index].Trim();
                    tempPropValue = tempArray[index + 1].Trim();

                    //If there is a '[' character in temp, the ECM info is corrupted and
                    //we need to parse out the '[' and all the characters after it.
                    if (tempPropValue.IndexOf('[') != -1)
                    {
                        // Example: " 1234 [bad]" is trimmed to "1234 [bad]", split into "1234 "
                        // and "bad]", and trimmed again to "1234".
                        tempArray = tempPropValue.Split('[');
                        tempPropValue = tempArray[index].Trim();
                    }

                    // An empty value, such as from "Device ID:" or "Device ID: [x]", leaves the
                    // field at "Unavailable".
                    if (tempPropValue.Length > 0)
                    {
                        propValue = tempPropValue;

                        // Keys must match exactly, including case, after trimming; lines with
                        // unrecognised keys are ignored.
                        switch (tempProp)
                        {
                            case "Device ID":
                                m_DeviceID = propValue;
                                break;
                            case "ECM Address":
                                m_EcmAddress = propValue;
                                break;
                            case "ECM UID":
                                m_UID = propValue;
                                break;
                            case "ECM Serial Number":
                                m_EcmSerialNumber = propValue;
                                break;
                            case "Personality Module Part Number":
                                m_SoftwareGroupOrPersonalityModulePartNum = propValue;
                                break;
                            // Also sets the flag, which stays true even if a later Personality
                            // Module line overwrites the shared part number.
                            case "Software Group Part Number":
                                m_SoftwareGroupOrPersonalityModulePartNum = propValue;
                                m_IsSoftwareGroupPartNumSupported = true;
                                break;
                            case "Engine Serial Number":
                                m_EngineSerialNum = propValue;
                                break;
                            case "Product ID":
                                m_ProductID = propValue;
                                break;
                        }
                    }
                }
            }
        }

        #endregion

        #region properties

        public string DeviceID
        {
            set { m_DeviceID = value; }
            get { return m_DeviceID; }
        }

        /// <summary>
        /// False only while DeviceID equals the marker; assigning "Unavailable" through the setter
        /// makes it false again.
        /// </summary>
        public bool IsDeviceIdAvailable
        {
            get
            {
                if (m_DeviceID == UNAVAILABLE)
                {
                    return false;
                }
                return true;
            }
        }

        public string SerialNumber
        {
            set { m_EcmSerialNumber = value; }
            get { return m_EcmSerialNumber; }
        }

        /// <summary>
        /// Same marker test as IsDeviceIdAvailable, applied to the ECM serial number.
        /// </summary>
        public bool IsSerialNumberAvailable
        {
            get
            {
                if (m_EcmSerialNumber == UNAVAILABLE)
                {
                    return false;
                }
                return true;
            }
        }

        public string SoftwareGroupOrPersonalityModulePartNum
        {
            set { m_SoftwareGroupOrPersonalityModulePartNum = value; }
            get { return m_SoftwareGroupOrPersonalityModulePartNum; }
        }

        public string UID
        {
            set { m_UID = value; }
            get { return m_UID; }
        }

        public string Name
        {
            set { m_Name = value; }
            get { return m_Name; }
        }

        public string EngineSerialNumber
        {
            set { m_EngineSerialNum = value; }
            get { return m_EngineSerialNum; }
        }

        /// <summary>
        /// Same marker test, applied to the engine serial number.
        /// </summary>
        public bool IsEngineSerialNumberAvailable
        {
            get
            {
                if (m_EngineSerialNum == UNAVAILABLE)
                {
                    return false;
                }
                return true;
            }
        }


        public string ProductID
        {
            set { m_ProductID = value; }
            get { return m_ProductID; }
        }

        /// <summary>
        /// Same marker test, applied to the product ID.
        /// </summary>
        public bool IsProductIDAvailable
        {
            get
            {
                if (m_ProductID == UNAVAILABLE)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// True only when a Software Group Part Number line with a non-empty value was parsed; it
        /// has no setter, so the public setters never change it.
        /// </summary>
        public bool IsSoftwareGroupPartNumSupported
        {
            get { return m_IsSoftwareGroupPartNumSupported; }
        }

        /// <summary>
        /// Filled from an "ECM Address" line; unlike most other fields it has no matching
        /// availability property.
        /// </summary>
        public string EcmAddress
        {
            get { return m_EcmAddress; }
            set { m_EcmAddress = value; }
        }

        #endregion
    }
}
