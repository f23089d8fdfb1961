Imports System.Reflection

<Assembly: AssemblyTitle("IxdeLio")>
<Assembly: AssemblyProduct("IxdeLio")>
<Assembly: AssemblyDescription("Device manager")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
