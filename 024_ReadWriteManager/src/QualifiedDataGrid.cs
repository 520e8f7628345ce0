/*
 * Shows the given qualified data entries in an editable grid and, when Ok is clicked, turns the
 * edited rows back into new qualified data objects. The constructor copies each entry into a row
 * object held in a binding list that the grid edits directly. QualifiedData stays null until the
 * Ok handler runs, so a cancelled dialog yields null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common.Static.Managers;

namespace ReadWriteManager
{
    public partial class QualifiedDataGrid : Form
    {
        /// <summary>
        /// Row object the grid binds to. The parameterless constructor lets the binding list create
        /// blank rows when the user adds one.
        /// </summary>
        public class CQualifiedDataRow
        {
            private QualifiedDataType m_DataType;
            private string m_QualifiedData;

            public CQualifiedDataRow(IQualifiedDataV1 Data)
            {
                m_DataType = Data.DataType;
                // Data is shown and edited as text, so it is converted to a string here.
                m_QualifiedData = Data.Data.ToString();
            }

            public CQualifiedDataRow()
            {
                //Left Blank Intentionally
            }

            public QualifiedDataType DataType
            {
                get { return m_DataType; }
                set { m_DataType = value; }
            }

            public string QualifiedData
            {
                get { return m_QualifiedData; }
                set { m_QualifiedData = value; }
            }
        }

        private List<IQualifiedDataV1> m_QualifiedData;

        private BindingList<CQualifiedDataRow> m_TableData = new BindingList<CQualifiedDataRow>();

        public QualifiedDataGrid(List<IQualifiedDataV1> QualifiedData)
        {
            InitializeComponent();

            foreach (IQualifiedDataV1 data in QualifiedData)
            {
                m_TableData.Add(new CQualifiedDataRow(data));
            }

            // The type column's drop-down lists every QualifiedDataType value.
            dgvQualifiedDataType.DataSource = Enum.GetValues(typeof(QualifiedDataType));
            dgvQualifiedData.DataSource = m_TableData;
        }

        /// <summary>
        /// Gets the QualifiedData collection selected and entered
        /// </summary>
        public List<IQualifiedDataV1> QualifiedData
        {
            get { return m_QualifiedData; }
        }

        private void btnOkay_Click(object sender, EventArgs e)
        {
            // Rebuilt on each click, so a later Ok replaces the earlier result rather than adding
            // to it.
            m_QualifiedData = new List<IQualifiedDataV1>(m_TableData.Count);

            foreach (CQualifiedDataRow qualifiedData in m_TableData)
            {
                // Each row becomes a new object made by the factory from its text and type, in
                // grid order.
                m_QualifiedData.Add(Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IQualifiedDataV1, string, QualifiedDataType>(qualifiedData.QualifiedData, qualifiedData.DataType));
            }
        }

        private void dgvQualifiedData_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            CQualifiedDataRow newRow = m_TableData[e.Row.Index];

            // A newly added row starts with type None and data "00".
            newRow.DataType = QualifiedDataType.None;
            newRow.QualifiedData = "00";
        }
    }
}
