using System.Reflection;

// Product version 8.1 is written into each report as softwareversion "2008A" (WorkOrder.GenerateApplicationVersion).
[assembly: AssemblyTitle("servicereport")]
[assembly: AssemblyProduct("Service Report")]
[assembly: AssemblyCompany("Bellatec")]
[assembly: AssemblyVersion("8.1.0.0")]
[assembly: AssemblyFileVersion("8.1.0.0")]
