Imports System.Reflection
Imports System.Runtime.CompilerServices

' My.Application.Info reads these: the about box and the CDF-X file's creator.
<Assembly: AssemblyTitle("DalmeTra")>
<Assembly: AssemblyProduct("ECT")>
<Assembly: AssemblyVersion("4.10.74.0")>
<Assembly: InternalsVisibleTo("VbTests")>
