' Holds module-wide references to the editor controls, declared WithEvents so that any Handles
' clauses on these fields follow whichever instance is assigned. Four ArrayContainerControl fields
' serve curves, maps, cuboids and shared axes. The BpControl fields give curves, maps and cuboids
' a Var control each, plus numbered BP controls: BP1 for curves and shared axes, BP1 and BP2 for
' maps, and BP1 to BP3 for cuboids.
Namespace Startup
Partial Module StartupModule
    Public WithEvents ChannelsControlVar As IxdeLio.ChannelsControl
    Public WithEvents VirtualChannelsControlVar As IxdeLio.VirtualChannelsControl
    Public WithEvents TypesControlVar As IxdeLio.TypesControl
    Public WithEvents ScalingsControlVar As IxdeLio.ScalingsControl
    Public WithEvents GroupsControlVar As IxdeLio.GroupsControl
    Public WithEvents IncrementsControlVar As IxdeLio.IncrementsControl
    Public WithEvents LimitsControlVar As IxdeLio.LimitsControl
    Public WithEvents FormulasControlVar As IxdeLio.FormulasControl
    Public WithEvents ValuesControlVar As IxdeLio.Values_Control
    Public WithEvents MemoryControlVar As IxdeLio.Memory_Control
    Public WithEvents InfoControlVar As IxdeLio.InfoControl
    Public WithEvents InterfaceVar As IxdeLio.InterfaceControl

    Public WithEvents Curves_Main_Control_Var As IxdeLio.ArrayContainerControl
    Public WithEvents Maps_Main_Control_Var As IxdeLio.ArrayContainerControl
    Public WithEvents Cuboids_Main_Control_Var As IxdeLio.ArrayContainerControl
    Public WithEvents SharedAxes_Main_Control_Var As IxdeLio.ArrayContainerControl

    Public WithEvents Curves_Var_Control_Var As IxdeLio.BpControl
    Public WithEvents Curves_BP1_Control_Var As IxdeLio.BpControl
    Public WithEvents SharedAxes_BP1_Control_Var As IxdeLio.BpControl
    Public WithEvents Maps_Var_Control_Var As IxdeLio.BpControl
    Public WithEvents Maps_BP1_Control_Var As IxdeLio.BpControl
    Public WithEvents Maps_BP2_Control_Var As IxdeLio.BpControl
    Public WithEvents Cuboids_Var_Control_Var As IxdeLio.BpControl
    Public WithEvents Cuboids_BP1_Control_Var As IxdeLio.BpControl
    Public WithEvents Cuboids_BP2_Control_Var As IxdeLio.BpControl
    Public WithEvents Cuboids_BP3_Control_Var As IxdeLio.BpControl
End Module
End Namespace
