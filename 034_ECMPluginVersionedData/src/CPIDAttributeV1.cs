using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// This class is the manifestation of all attributes of a given pid.
    /// This object does not contain all of the calibratable items or
    /// the locked items.
    /// </summary>
    [Serializable()]
    public class CPIDAttributeV1 : IPIDAttributeV1
    {
        /// <summary>
        /// This class only stores values. Nothing here checks ranges, such as a minimum being no
        /// greater than its maximum.
        /// </summary>
        private UInt32 m_PIDTag;
        private Int16 m_MaxDataLength;
        private Boolean m_Signed;
        private Boolean m_Metric;
        private Int16 m_UpdateRate;
        private Int16 m_ReadSecurityLevel;
        private Int16 m_WriteSecurityLevel;
        private bool m_TattleTale;
        private bool m_Encryption;
        private Int32 m_WriteMinValue;
        private Int32 m_WriteMaxValue;
        private Int32 m_GraphMinValue;
        private Int32 m_GraphMaxValue;
        private Int32 m_DefaultGraphMinValue;
        private Int32 m_DefaultGraphMaxValue;
        private bool m_Override;
        private bool m_LSBFirst;
        private bool m_FaultIDFlag;
        private Double m_DataOffset;
        private Double m_UnitScaleFactor;
        private Double m_UnitOffset;
        private Double m_ScaleFactor;

        /// <summary>
        /// Constructor.  This constructor creates a classification class that 
        /// describes all attributes of the pid that is not locked or calibratable.
        /// </summary>
        public CPIDAttributeV1(UInt32 PIDTag,
                         Int16 MaxDataLength,
                         Boolean Signed,
                         Boolean Metric,
                         Int16 UpdateRate,
                         Int16 ReadSecurityLevel,
                         Int16 WriteSecurityLevel,
                         bool TattleTale,
                         bool Encryption,
                         Int32 WriteMinValue,
                         Int32 WriteMaxValue,
                         Int32 GraphMinValue,
                         Int32 GraphMaxValue,
                         Int32 DefaultGraphMinValue,
                         Int32 DefaultGraphMaxValue,
                         bool FaultIDFlag,
                         bool Override,
                         bool LSBFirst,
                         Double ScaleFactor,
                         Int32 DataOffset,
                         Double UnitScaleFactor,
                         Double UnitOffset)
        {
            m_PIDTag = PIDTag;
            m_MaxDataLength = MaxDataLength;
            m_Signed = Signed;
            m_Metric = Metric;
            m_UpdateRate = UpdateRate;
            m_ReadSecurityLevel = ReadSecurityLevel;
            m_WriteSecurityLevel = WriteSecurityLevel;
            m_TattleTale = TattleTale;
            m_Encryption = Encryption;

            m_WriteMinValue = WriteMinValue;
            m_WriteMaxValue = WriteMaxValue;
            m_GraphMinValue = GraphMinValue;
            m_GraphMaxValue = GraphMaxValue;
            m_DefaultGraphMinValue = DefaultGraphMinValue;
            m_DefaultGraphMaxValue = DefaultGraphMaxValue;

            m_Override = Override;
            m_LSBFirst = LSBFirst;
            m_FaultIDFlag = FaultIDFlag;
            // DataOffset arrives as an Int32 but is stored and exposed as a Double, so the
            // implicit widening happens here.
            m_DataOffset = DataOffset;
            m_ScaleFactor = ScaleFactor;
            m_UnitScaleFactor = UnitScaleFactor;
            m_UnitOffset = UnitOffset;
        }

        /// <summary>
        /// Accessor method to get and set the pid tag.
        /// </summary>
        public UInt32 PIDTag
        {
            get { return m_PIDTag; }
            set { m_PIDTag = value; }
        }

        /// <summary>
        /// Accessor method to get and set the maximum data length
        /// </summary>
        public Int16 MaxDataLength
        {
            get { return m_MaxDataLength; }
            set { m_MaxDataLength = value; }
        }

        /// <summary>
        /// Accessor method to get and set whether or not the pid is signed
        /// </summary>
        public Boolean Signed
        {
            get { return m_Signed; }
            set { m_Signed = value; }
        }

        /// <summary>
        /// Accessor method to get and set whether or not the pid contains metric data
        /// </summary>
        public Boolean Metric
        {
            get { return m_Metric; }
            set { m_Metric = value; }
        }

        /// <summary>
        /// Accessor method to the get and set the update rate of the pid
        /// </summary>
        public Int16 UpdateRate
        {
            get { return m_UpdateRate; }
            set { m_UpdateRate = value; }
        }

        /// <summary>
        /// Accessor method to get and set the security level for reading the parameter
        /// </summary>
        public Int16 ReadSecurityLevel
        {
            get { return m_ReadSecurityLevel; }
            set { m_ReadSecurityLevel = value; }
        }

        /// <summary>
        /// Accessor method to get and set the security level for writing the parameter
        /// </summary>
        public Int16 WriteSecurityLevel
        {
            get { return m_WriteSecurityLevel; }
            set { m_WriteSecurityLevel = value; }
        }

        /// <summary>
        /// Accessor method to get and set the unit scale factor of the parameter
        /// </summary>
        public Double UnitScaleFactor
        {
            get { return m_UnitScaleFactor; }
            set { m_UnitScaleFactor = value; }
        }

        /// <summary>
        /// Accessor method to get and set the unit offset of the parameter
        /// </summary>
        public Double UnitOffset
        {
            get { return m_UnitOffset; }
            set { m_UnitOffset = value; }
        }

        /// <summary>
        /// Accessor method to get and set the scale factor of the parameter
        /// </summary>
        public Double ScaleFactor
        {
            get { return m_ScaleFactor; }
            set { m_ScaleFactor = value; }
        }

        /// <summary>
        /// Accessor method to get and set the data offset of the parameter
        /// </summary>
        public Double DataOffset
        {
            get { return m_DataOffset; }
            set { m_DataOffset = value; }
        }

        /// <summary>
        /// Accessor method to get and set if the PID is a tattle tale
        /// </summary>
        public bool TattleTale
        {
            get { return m_TattleTale; }
            set { m_TattleTale = value; }
        }

        /// <summary>
        /// Accessor method to get and set if the PID requires encrytion
        /// </summary>
        public bool Encryption
        {
            get { return m_Encryption; }
            set { m_Encryption = value; }
        }

        /// <summary>
        /// Accessor method to get and set the minimum write value.
        /// </summary>
        public Int32 WriteMinValue
        {
            get { return m_WriteMinValue; }
            set { m_WriteMinValue = value; }
        }

        /// <summary>
        /// Accessor method to get and set the maximum write value
        /// </summary>
        public Int32 WriteMaxValue
        {
            get { return m_WriteMaxValue; }
            set { m_WriteMaxValue = value; }
        }

        /// <summary>
        /// Accessor method to get and set the graph min value
        /// </summary>
        public Int32 GraphMinValue
        {
            get { return m_GraphMinValue; }
            set { m_GraphMinValue = value; }
        }

        /// <summary>
        /// Accessor method to get and set the graph max value
        /// </summary>
        public Int32 GraphMaxValue
        {
            get { return m_GraphMaxValue; }
            set { m_GraphMaxValue = value; }
        }

        /// <summary>
        /// Accessor method to get and set the default graph min value
        /// </summary>
        public Int32 DefaultGraphMinValue
        {
            get { return m_DefaultGraphMinValue; }
            set { m_DefaultGraphMinValue = value; }
        }

        /// <summary>
        /// Accessor method to get and set the default graph max value.
        /// </summary>
        public Int32 DefaultGraphMaxValue
        {
            get { return m_DefaultGraphMaxValue; }
            set { m_DefaultGraphMaxValue = value; }
        }
        
        /// <summary>
        /// Accessor method to get and set if the pid values are byte ordered
        /// </summary>
        public bool Override
        {
            get { return m_Override; }
            set { m_Override = value; }
        }

        /// <summary>
        /// Accessor method to get and set if the pid parameter is LSB first
        /// </summary>
        public bool LSBFirst
        {
            get { return m_LSBFirst; }
            set { m_LSBFirst = value; }
        }

        /// <summary>
        /// Accessor method to get and set the faultid flag
        /// </summary>
        public bool FaultIDFlag
        {
            get { return m_FaultIDFlag; }
            set { m_FaultIDFlag = value; }
        }
    }
}
