Namespace DelegateProxies
Friend Class ProxyBinder
  Friend Delegate Sub ObjectCallback(ByVal o As Object)
  Friend Shared ManifestModuleRef As System.Reflection.Module
  Friend Shared Sub BindProxies(typemdt As Integer)
    ' typemdt is a row number; adding &H2000000 makes it a TypeDef metadata token.
    Dim t As System.Type = ManifestModuleRef.ResolveType(&H2000000 + typemdt)
    Dim mi As Reflection.MethodInfo
    For Each fld As Reflection.FieldInfo In t.GetFields()
      ' Field token &H04000005 plus &H6000000 gives &H0A000005: the same row in another table.
      mi = ManifestModuleRef.ResolveMethod(fld.MetadataToken + &H6000000)
      fld.SetValue(Nothing, System.Delegate.CreateDelegate(t, mi))
    Next
  End Sub
  Public Sub New()
    RuntimeSupport.Bootstrapper.Initialize()
  End Sub
  Shared Sub New()
    RuntimeSupport.Bootstrapper.Initialize()
    ' Set here, so BindProxies never finds it unset.
    ManifestModuleRef = GetType(ProxyBinder).Assembly.ManifestModule
  End Sub
End Class
End Namespace
