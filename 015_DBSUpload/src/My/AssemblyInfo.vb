Imports System.Reflection

<Assembly: AssemblyTitle("SIMS DBS Upload Utility")>
<Assembly: AssemblyDescription("Uploads service reports from the Service Technician Workbench into DBS.")>
<Assembly: AssemblyCompany("Bellatec")>
<Assembly: AssemblyProduct("SIMS DBS Upload Utility")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("2009.2.0.0")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DBSUpload.Tests")>
