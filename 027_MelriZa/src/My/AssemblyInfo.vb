Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("VbTests")>
