// Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine, commercial, not to be had):
// only the members TA.exe calls. A report takes the DataSet the program hands it (SetDataSource) and lays it
// out as plain text, one block per table and its nested child rows; ExportToDisk writes that text to a file.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Text;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class Section
    {
    }

    public class Sections
    {
        private readonly List<Section> items = new List<Section>();
        public Section this[int index] { get { return items[index]; } }
    }

    public class ReportDefinition
    {
        private readonly Sections sections = new Sections();
        public Sections Sections { get { return sections; } }
    }

    public class ReportDocument : Component
    {
        private readonly ReportDefinition definition = new ReportDefinition();
        private DataSet dataSource;

        public virtual string ResourceName { get; set; }

        public ReportDefinition ReportDefinition { get { return definition; } }

        public void SetDataSource(DataSet dataSet)
        {
            dataSource = dataSet;
        }

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            File.WriteAllText(fileName, Render());
        }

        /// <summary>The report as the viewer shows it.</summary>
        internal string Render()
        {
            StringBuilder sb = new StringBuilder();
            if (dataSource == null) return "";
            foreach (DataTable table in dataSource.Tables)
            {
                bool nestedChild = false;
                foreach (DataRelation rel in table.ParentRelations) nestedChild |= rel.Nested;
                if (!nestedChild) RenderRows(sb, table, table.Select(), 0);
            }
            return sb.ToString();
        }

        private static void RenderRows(StringBuilder sb, DataTable table, DataRow[] rows, int depth)
        {
            string indent = new string(' ', depth * 4);
            foreach (DataRow row in rows)
            {
                List<string> cells = new List<string>();
                foreach (DataColumn col in table.Columns)
                    if (col.ColumnMapping != MappingType.Hidden && col.DataType != typeof(byte[]) && row[col].ToString().Trim() != "")
                        cells.Add(col.ColumnName + ": " + row[col].ToString().Replace(Environment.NewLine, " / ").Replace("\n", " / "));
                if (cells.Count > 0) sb.Append(indent).Append(string.Join(" | ", cells.ToArray())).Append(Environment.NewLine);
                foreach (DataRelation rel in table.ChildRelations)
                    if (rel.Nested) RenderRows(sb, rel.ChildTable, row.GetChildRows(rel), depth + 1);
            }
        }
    }

    public class ReportClass : ReportDocument
    {
    }
}
