Imports System.Reflection
Imports System.Runtime.CompilerServices

' My.Application.Info reads these: the title heads the message boxes, and the version decides
' whether the disclaimer is shown again.
<Assembly: AssemblyTitle("ECT Main Menu")>
<Assembly: AssemblyProduct("ECT")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: InternalsVisibleTo("VbTests")>
