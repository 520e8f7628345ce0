using System.Reflection;

// Product version 8.1 reads as "2008A" (Utility/Helper.GenerateDisplayVersion), the report format version.
[assembly: AssemblyTitle("RptServer")]
[assembly: AssemblyProduct("Service Report")]
[assembly: AssemblyCompany("Bellatec")]
[assembly: AssemblyVersion("8.1.0.0")]
[assembly: AssemblyFileVersion("8.1.0.0")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ServiceReport.Tests")]
