Imports System.Reflection
Imports System.Runtime.CompilerServices

' My.Application.Info reads these: the product names the folder of the batch results, the title
' heads the About box.
<Assembly: AssemblyTitle("ECT Memory Interface")>
<Assembly: AssemblyProduct("ZenteVex")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: InternalsVisibleTo("VbTests")>
