/*
 * Holds the values that describe one PID row as plain get/set properties, with no validation and
 * no conversion between them.
 */
using System;

namespace ReadWriteManager {
    /// <summary>
    /// Class that stores an instance of a PID row.
    /// </summary>
    public class CPIDRow {
        #region Member Variables
        private String m_PGNTag;
        private String m_PID;
        private String m_Description;
        /// <summary>
        /// The raw and display forms are separate strings; setting one does not update the other,
        /// so callers must keep them in step.
        /// </summary>
        private String m_ByteValue;
        private String m_Value;
        /// <summary>
        /// Bit length is stored as given, with no range check.
        /// </summary>
        private int m_DataBitLength;
        /// <summary>
        /// The attribute object is held by reference exactly as assigned.
        /// </summary>
        private ECMPlugin.Views.Interfaces.IPIDAttributeV1 m_PIDAttribute;
        /// <summary>
        /// The three scaling values are only stored here; nothing in this class applies them to
        /// ByteValue or Value.
        /// </summary>
        private double m_ScaleMultiplier;
        private double m_UnitScaling;
        private double m_UnitOffset;
        #endregion

        #region Public Methods
        public String PGNTag {
            get { return m_PGNTag; }
            set { m_PGNTag = value; }
        }
        public String PID {
            get { return m_PID; }
            set { m_PID = value; }
        }
        public String Description {
            get { return m_Description; }
            set { m_Description = value; }
        }
        public String ByteValue {
            get { return m_ByteValue; }
            set { m_ByteValue = value; }
        }
        public String Value {
            get { return m_Value; }
            set { m_Value = value; }
        }
        public int DataBitLength {
            get { return m_DataBitLength; }
            set { m_DataBitLength = value; }
        }
        public ECMPlugin.Views.Interfaces.IPIDAttributeV1 PIDAttribute {
            get { return m_PIDAttribute; }
            set { m_PIDAttribute = value; }
        }
        public double ScaleMultiplier {
            get { return m_ScaleMultiplier; }
            set { m_ScaleMultiplier = value; }
        }
        public double UnitScaling {
            get { return m_UnitScaling; }
            set { m_UnitScaling = value; }
        }
        public double UnitOffset {
            get { return m_UnitOffset; }
            set { m_UnitOffset = value; }
        }
        #endregion
    }
}
