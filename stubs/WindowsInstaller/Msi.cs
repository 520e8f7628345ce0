// Stand-in for Windows Installer (msi.dll), which Mono does not have. Installed products are
// recorded in InstalledProducts.txt beside this assembly's file (one line each: product code, version,
// name, upgrade code, install folder); an installed product's upgrade code is registered under
// HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes as Windows does.
// A package (.msi) is a small text file of table rows, one row a line, fields split by tabs:
//   Property <name> <value>          e.g. ProductCode, ProductVersion, ProductName, UpgradeCode, INSTALLDIR
//   File <target path> <source file beside the package>   ([INSTALLDIR] and [CommonAppDataFolder] are expanded)
//   InstallExecuteSequence ScheduleReboot                  (the install then returns 3010)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace WindowsInstaller
{
    public static class Msi
    {
        public const int INSTALLSTATE_UNKNOWN = -1, INSTALLSTATE_DEFAULT = 5;
        public const int ERROR_SUCCESS = 0, ERROR_UNKNOWN_PRODUCT = 1605, ERROR_INSTALL_PACKAGE_OPEN_FAILED = 1619,
            ERROR_INSTALL_PACKAGE_INVALID = 1620, ERROR_SUCCESS_REBOOT_REQUIRED = 3010;
        const string UpgradeCodes = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\";

        public static string StorePath
        {
            get { return Path.Combine(Path.GetDirectoryName(new Uri(typeof(Msi).Assembly.CodeBase).LocalPath), "InstalledProducts.txt"); }
        }

        static List<string[]> Products()
        {
            if (!File.Exists(StorePath)) return new List<string[]>();
            return File.ReadAllLines(StorePath).Where(l => l.Length > 0).Select(l => l.Split('\t')).ToList();
        }

        static void Save(List<string[]> products)
        {
            File.WriteAllLines(StorePath, products.Select(p => string.Join("\t", p)).ToArray());
        }

        static string[] Find(string productCode)
        {
            return Products().FirstOrDefault(p => string.Equals(p[0], productCode, StringComparison.OrdinalIgnoreCase));
        }

        public static int MsiQueryProductState(string productCode)
        {
            return Find(productCode) != null ? INSTALLSTATE_DEFAULT : INSTALLSTATE_UNKNOWN;
        }

        /// <summary>Returns null for an unknown product or property.</summary>
        public static string MsiGetProductInfo(string productCode, string property)
        {
            string[] p = Find(productCode);
            if (p == null) return null;
            switch (property)
            {
                case "VersionString": return p[1];
                case "ProductName": return p[2];
                case "InstallLocation": return p[4];
                default: return null;
            }
        }

        /// <summary>Reads a package's tables: each row is its table name followed by its fields.</summary>
        public static List<string[]> MsiOpenDatabase(string packagePath)
        {
            return File.ReadAllLines(packagePath).Where(l => l.Trim().Length > 0).Select(l => l.Split('\t')).ToList();
        }

        /// <summary>Runs "SELECT * FROM Table [WHERE Table.Column = 'value']" (the key column) on a package.</summary>
        public static List<string[]> MsiDatabaseOpenView(List<string[]> database, string query)
        {
            Match m = Regex.Match(query, @"FROM\s+`?(\w+)`?(?:\s+WHERE\s+[\w.`]+\s*=\s*'([^']*)')?", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ArgumentException("Bad query: " + query);
            return database.Where(r => r[0] == m.Groups[1].Value && r.Length > 1 && (!m.Groups[2].Success || r[1] == m.Groups[2].Value))
                           .Select(r => r.Skip(1).ToArray()).ToList();
        }

        static string Property(List<string[]> db, string name)
        {
            var rows = MsiDatabaseOpenView(db, "SELECT * FROM Property WHERE Property = '" + name + "'");
            return rows.Count > 0 && rows[0].Length > 1 ? rows[0][1] : null;
        }

        public static string Packed(string guid)
        {
            string g = guid.Trim('{', '}').Replace("-", "");
            if (g.Length != 32) return "";
            Func<int, int, string> rev = (s, n) => new string(g.Substring(s, n).Reverse().ToArray());
            string packed = rev(0, 8) + rev(8, 4) + rev(12, 4);
            for (int i = 16; i < 32; i += 2) packed += g[i + 1].ToString() + g[i];
            return packed;
        }

        /// <summary>Installs (or reinstalls over) the package's product; properties from the command line win.</summary>
        public static int MsiInstallProduct(string packagePath, IDictionary<string, string> properties, TextWriter log)
        {
            if (!File.Exists(packagePath)) return ERROR_INSTALL_PACKAGE_OPEN_FAILED;
            List<string[]> db = MsiOpenDatabase(packagePath);
            string code = Property(db, "ProductCode"), version = Property(db, "ProductVersion");
            if (code == null || version == null) return ERROR_INSTALL_PACKAGE_INVALID;
            string upgrade = Property(db, "UpgradeCode") ?? "";
            string dir;
            if (!properties.TryGetValue("INSTALLDIR", out dir)) dir = Property(db, "INSTALLDIR") ?? "";

            // A product with the same upgrade code but another product code is the older version:
            // it is removed first (major upgrade).
            foreach (string[] old in Products().Where(p => upgrade.Length > 0 && p[3] == upgrade && p[0] != code).ToList())
            {
                log.WriteLine("RemoveExistingProducts: " + old[0]);
                MsiRemoveProduct(old[0], log);
            }

            foreach (string[] f in MsiDatabaseOpenView(db, "SELECT * FROM File"))
            {
                string target = f[0].Replace("[INSTALLDIR]", dir.TrimEnd('\\', '/') + "/")
                    .Replace("[CommonAppDataFolder]", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/")
                    .Replace('\\', '/');
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(packagePath)), f[1]), target, true);
                log.WriteLine("File: " + target);
            }

            List<string[]> products = Products();
            products.RemoveAll(p => string.Equals(p[0], code, StringComparison.OrdinalIgnoreCase));
            products.Add(new[] { code, version, Property(db, "ProductName") ?? "", upgrade, dir });
            Save(products);
            if (upgrade.Length > 0)
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(UpgradeCodes + Packed(upgrade)))
                    key.SetValue(Packed(code), "");
            log.WriteLine("Product: " + code + " -- Installation completed successfully. Version " + version);

            bool reboot = MsiDatabaseOpenView(db, "SELECT * FROM InstallExecuteSequence WHERE Action = 'ScheduleReboot'").Count > 0;
            return reboot ? ERROR_SUCCESS_REBOOT_REQUIRED : ERROR_SUCCESS;
        }

        public static int MsiRemoveProduct(string productCode, TextWriter log)
        {
            string[] p = Find(productCode);
            if (p == null) return ERROR_UNKNOWN_PRODUCT;
            List<string[]> products = Products();
            products.RemoveAll(q => q[0] == p[0]);
            Save(products);
            if (p[3].Length > 0)
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(UpgradeCodes + Packed(p[3]), true))
                    if (key != null) key.DeleteValue(Packed(p[0]), false);
            log.WriteLine("Product: " + p[0] + " -- Removal completed successfully.");
            return ERROR_SUCCESS;
        }
    }
}
