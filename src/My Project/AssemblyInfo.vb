Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("NORLEBEX")>
<Assembly: AssemblyDescription("Denuncia Gestione Separata")>
<Assembly: AssemblyProduct("NORLEBEX")>
<Assembly: ComVisible(False)>

' GetAppVersion reads Major.Minor.Revision: 06.00.01, the newest step of AggiornamentiArchvio.UpdateDB.
<Assembly: AssemblyVersion("6.0.0.1")>
<Assembly: AssemblyFileVersion("6.0.0.1")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("NORLEBEX.Tests")>
