/*
 * Shows a dialog listing BDT files as a grid of hex dumps, with Edit and Delete buttons on each
 * row and a button to add a file. Each add, edit or delete updates the shared BindingList passed
 * in and also writes the change through the plugin database managers via SaveBDTFile. The list and
 * the definitions dictionary are held by reference, so changes are visible to the caller. Rows are
 * matched by the BlockID and RecordID pair rather than by object identity.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Common.Static.Managers;
using UnversionedData.BDT;
using UnversionedData.Functions;
using ECMPlugin.Views.Interfaces;

namespace BDTManager
{
    public partial class BDTRecords : Form
    {

        BindingList<CBDTFileParser> m_BDTFiles;
        Dictionary<uint, CBDTFile> m_BDTDefinitions;

        public BDTRecords(BindingList<CBDTFileParser> BDTFiles, Dictionary<uint, CBDTFile> BDTDefinitions)
        {
            InitializeComponent();

            Assembly assembly = Assembly.GetExecutingAssembly();
            Bitmap DeleteImage = new Bitmap(assembly.GetManifestResourceStream("BDTManager.Resources.Delete.bmp"));
            Bitmap EditImage = new Bitmap(assembly.GetManifestResourceStream("BDTManager.Resources.Edit.bmp"));

            dgvbtnEdit.Image = EditImage;
            dgvbtnDeleteBDT.Image = DeleteImage;

            m_BDTFiles = BDTFiles;
            m_BDTDefinitions = BDTDefinitions;

            dgvBDTFiles.RowTemplate.Height = 30;
            // Replaces the designer's CBDTRecord binding source, so at runtime each row is a
            // CBDTFileParser.
            dgvBDTFiles.DataSource = m_BDTFiles;
        }

        private void SaveBDTFile(CBDTFileParser Parser, bool Delete)
        {
            // Wraps the parser's IDs and bytes in an IBDTFileV1 from the factory, then hands it to
            // the database with the Delete flag, so adding, editing and deleting all go through
            // this path.
            IBDTFileV1 Parser2 = Manager<IObjectFactoryV1, CBDTPluginManager>.ManagedObject.CreateObject<IBDTFileV1, int, int, List<byte>>((int)Parser.BlockID, (int)Parser.RecordID, Parser.GetBDTFile());
            Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject.SetBDTFile(Parser2.BlockID, Parser2.Index, Parser2, Delete);
        }

        private void btnAddBDT_Click(object sender, EventArgs e)
        {
            AddEditParsers(null);
        }

        /// <summary>
        /// A null Parser opens the dialog for a new file, and an existing one opens it for editing.
        /// </summary>
        private void AddEditParsers(CBDTFileParser Parser)
        {
            CBDTFileInformation BDTFormFile = new CBDTFileInformation(m_BDTDefinitions, Parser);

            if (BDTFormFile.ShowDialog(this) == DialogResult.OK)
            {
                int ParserIndex;

                // Lookup is by ID pair, so a result whose BlockID and RecordID match an existing
                // row replaces that row even when adding. An edit that changes the IDs appends a
                // new row.
                if ((ParserIndex = this.GetParserIndex(BDTFormFile.Parser)) > -1)
                {
                    m_BDTFiles[ParserIndex] = BDTFormFile.Parser;
                }
                else
                {
                    m_BDTFiles.Add(BDTFormFile.Parser);
                }

                this.SaveBDTFile(BDTFormFile.Parser, false);
            }
        }

        private void dgvBDTFiles_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == dgvtxtBDTRecord.Index)
            {
                // Row text comes from the parser, not the bound column: for example BlockID 10 and
                // RecordID 3 give "BlockID: 0A      Index: 03" followed by the hex string.
                CBDTFileParser BDTRecord = m_BDTFiles[e.RowIndex] as CBDTFileParser;

                string BDTRecordString = HelperFunctions.ByteListToHexString(BDTRecord.GetBDTFile());

                // Caps the hex text at 1000 characters to keep cells bounded; longer files show
                // only their start.
                if (BDTRecordString.Length > 1000)
                {
                    BDTRecordString = BDTRecordString.Substring(0, 1000);
                }

                string Value = string.Format("BlockID: {0:X2}      Index: {1:X2}\r\n{2}", BDTRecord.BlockID, BDTRecord.RecordID, BDTRecordString);

                e.Value = Value;
                return;
            }
        }

        private void dgvBDTFiles_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Skips header clicks (row index -1) and any index outside the list.
            if (e.RowIndex >= 0 && e.RowIndex < m_BDTFiles.Count)
            {
                if (e.ColumnIndex == dgvbtnEdit.Index)
                {
                    this.AddEditParsers(m_BDTFiles[e.RowIndex]);
                }
                else if (e.ColumnIndex == dgvbtnDeleteBDT.Index)
                {
                    if (MessageBox.Show(this, "Delete BDT File?", "Deletion Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // The delete is saved before RemoveAt because removal shifts the rows and
                        // would lose the parser at this index.
                        SaveBDTFile(m_BDTFiles[e.RowIndex], true);
                        m_BDTFiles.RemoveAt(e.RowIndex);
                    }
                }
            }
        }

        /// <summary>
        /// Linear search returning the first row with the same BlockID and RecordID, or -1 if there
        /// is none; a null Parser throws.
        /// </summary>
        private int GetParserIndex(CBDTFileParser Parser)
        {

            int Index = -1;
            if (Parser == null) { throw new ArgumentNullException("GetParserIndex::CBDTFileParser Parser"); }
            for (int i = 0; i < m_BDTFiles.Count; i++)
            {
                if (m_BDTFiles[i].BlockID == Parser.BlockID && m_BDTFiles[i].RecordID == Parser.RecordID)
                {
                    Index = i;
                    break;
                }
            }

            return Index;
        }
    }

    /// <summary>
    /// A plain property bag that serves only as the designer's binding-source type; BDTRecord stays
    /// null until set.
    /// </summary>
    public class CBDTRecord
    {
        int m_BlockID;
        int m_Index;
        string m_BDTFile;
        string m_BDTRecord;

        public CBDTRecord()
        {
            m_BlockID = 0;
            m_Index = 0;
            m_BDTFile = string.Empty;
        }

        public string BDTRecord
        {
            get
            {
                return m_BDTRecord;
            }
            set
            {
                m_BDTRecord = value;
            }
        }

        public int BlockID
        {
            get
            {
                return m_BlockID;
            }
            set
            {
                m_BlockID = value;
            }
        }

        public int Index
        {
            get
            {
                return m_Index;
            }
            set
            {
                m_Index = value;
            }
        }

        public string BDTFile
        {
            get
            {
                return m_BDTFile;
            }
            set
            {
                m_BDTFile = value;
            }
        }
    }


}
