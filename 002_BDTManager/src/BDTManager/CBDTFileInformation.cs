/*
 * Dialog for entering or editing a BDT file as hex text together with a block ID, and for checking
 * that the bytes parse under the definition registered for that ID. If the constructor receives a
 * parser, Load fills both text boxes from it. Otherwise every edit reruns CheckValidation, which
 * enables OK only when parsing succeeds. Clicking OK converts both fields again, and the caller
 * reads the result through BDTFile, BlockID and Parser.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using UnversionedData.BDT;
using UnversionedData.Functions;

namespace BDTManager
{
    public partial class CBDTFileInformation : Form
    {
        #region Fields
        private List<Byte> m_BDTFile;

        private Dictionary<UInt32, CBDTFile> m_BDTDefinitions;

        /// <summary>
        /// Stays null until a block ID parses on OK, and BlockID then reports 0x00.
        /// </summary>
        private UInt32? m_BlockID = null;

        private CBDTFileParser m_Parser;
        #endregion

        #region Constructor
        public CBDTFileInformation(Dictionary<UInt32, CBDTFile> BDTDefinitions, CBDTFileParser Parser)
        {
            m_BDTDefinitions = BDTDefinitions;
            m_Parser = Parser;

            InitializeComponent();
        }
        #endregion

        #region Properties
        public List<Byte> BDTFile
        {
            get { return m_BDTFile; }
        }

        public UInt32 BlockID
        {
            get
            {
                if (m_BlockID.HasValue)
                {
                    return m_BlockID.Value;
                }

                return 0x00;
            }
        }

        public CBDTFileParser Parser
        {
            get { return m_Parser; }
        }
        #endregion

        #region Events
        private void btnOK_Click(object sender, EventArgs e)
        {
            // If the block ID text does not parse here, m_BlockID keeps its earlier value.
            m_BDTFile = HelperFunctions.HexStringToByteList(txtBDTFile.Text);

            UInt32 Value;
            if (Common.CConversions.TryStringToUInt32(txtBlockID.Text, out Value))
            {
                m_BlockID = Value;
            }
        }

        private void CBDTFileInformation_Load(object sender, EventArgs e)
        {
            if (m_Parser != null)
            {
                // Setting these text boxes raises their TextChanged handlers, so CheckValidation
                // runs during Load; the line after them then sets OK enabled whatever it decided.
                txtBDTFile.Text = HelperFunctions.ByteListToHexString(m_Parser.GetBDTFile());
                // X2 pads to at least two hex digits: 10 gives "0x0A" and 0x1F3 gives "0x1F3".
                txtBlockID.Text = "0x" + m_Parser.BlockID.ToString("X2");
                btnOK.Enabled = true;
            }
            else
            {
                CheckValidation();
            }
        }

        private void txtBDTFile_TextChanged(object sender, EventArgs e)
        {
            CheckValidation();
        }

        private void txtBlockID_TextChanged(object sender, EventArgs e)
        {
            CheckValidation();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Runs a chain of checks: hex text to bytes, block ID to definition, a TryParse of the
        /// bytes, and the parsed BlockID must equal the entered one. Each failure writes its
        /// message to txtIndex, and m_Parser is replaced only when every step succeeds.
        /// </summary>
        private void CheckValidation()
        {
            Boolean Valid = false;
            if (txtBDTFile.Text.Trim().Length > 0)
            {
                try
                {
                    // m_BDTFile is overwritten here even if a later step fails.
                    m_BDTFile = HelperFunctions.HexStringToByteList(txtBDTFile.Text);

                    UInt32 Value;
                    if (Common.CConversions.TryStringToUInt32(txtBlockID.Text, out Value))
                    {
                        CBDTFile BDTFile;
                        if (m_BDTDefinitions.TryGetValue(Value, out BDTFile))
                        {
                            CBDTFileParser Parser;
                            if (BDTFile.TryParse(m_BDTFile, out Parser))
                            {
                                if (Parser.BlockID == Value)
                                {
                                    txtIndex.Text = Parser.RecordID.ToString("X2");
                                    m_Parser = Parser;
                                    Valid = true;
                                }
                                else
                                {
                                    txtIndex.Text = "File failed validation...";
                                }
                            }
                            else
                            {
                                txtIndex.Text = "File failed validation...";
                            }
                        }
                        else
                        {
                            txtIndex.Text = "Block ID not found...";
                        }
                    }
                    else
                    {
                        txtIndex.Text = "Enter a block ID...";
                    }
                }
                catch (FormatException)
                {

                }
            }
            else
            {
                txtIndex.Text = "Enter a BDT file...";
            }

            btnOK.Enabled = Valid;
        }
        #endregion
    }
}
