using System;
using System.Collections.Generic;
using WindowsInstaller;

namespace Bellatec.MasterInstaller.MSI
{
    /// <summary>Product states as Windows Installer reports them.</summary>
    public enum InstallState { Unknown = -1, Default = 5 }

    /// <summary>Windows Installer's product queries (msi.dll).</summary>
    public static class Installer
    {
        public static InstallState QueryProductState(string productCode)
        {
            return (InstallState)Msi.MsiQueryProductState(productCode);
        }

        public static string GetProductInfo(string productCode, string property)
        {
            string value = Msi.MsiGetProductInfo(productCode, property);
            if (value == null)
                throw new ArgumentException("Unknown product or property: " + productCode + " " + property);
            return value;
        }
    }

    /// <summary>An installer package opened for queries.</summary>
    public class Database
    {
        public enum OpenMode { ReadOnly }

        private readonly List<string[]> tables;

        public Database(string path, OpenMode mode)
        {
            tables = Msi.MsiOpenDatabase(path);
        }

        public View OpenView(string query)
        {
            return new View(tables, query);
        }
    }

    public class View
    {
        private readonly List<string[]> tables;
        private readonly string query;
        private List<string[]> rows;
        private int next;

        internal View(List<string[]> tables, string query)
        {
            this.tables = tables;
            this.query = query;
        }

        public void Execute()
        {
            rows = Msi.MsiDatabaseOpenView(tables, query);
            next = 0;
        }

        /// <summary>The next row, or null after the last.</summary>
        public Record Fetch()
        {
            return next < rows.Count ? new Record(rows[next++]) : null;
        }

        public void Close()
        {
            rows = null;
        }
    }

    public class Record
    {
        private readonly string[] fields;

        internal Record(string[] fields)
        {
            this.fields = fields;
        }

        /// <summary>Fields are numbered from 1.</summary>
        public string GetString(int field)
        {
            return field >= 1 && field <= fields.Length ? fields[field - 1] : "";
        }
    }
}
