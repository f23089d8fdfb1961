Imports System

Namespace My.Resources

    '''<summary>
    '''  The strongly-typed resources of IxdeLio. Only the command-line help text is shipped
    '''  (Resources.resx); the pictures are not among the sources, so each of them reads as Nothing.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property commandlinehelp() As String
            Get
                Return ResourceManager.GetString("commandlinehelp")
            End Get
        End Property

        Friend ReadOnly Property ASAM_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ASAM_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CopyHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CopyHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MoveNextHS1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MoveNextHS1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MovePreviousHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MovePreviousHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExclamationMark() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExclamationMark"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Filter16() As System.Drawing.Bitmap
            Get
                ' The device list scales this picture at start: a blank one stands in for it.
                Return If(CType(ResourceManager.GetObject("Filter16"), System.Drawing.Bitmap), New System.Drawing.Bitmap(16, 16))
            End Get
        End Property

        Friend ReadOnly Property Filter161() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Filter161"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Good() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Good"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Maybe() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Maybe"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MaybeS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MaybeS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Salva2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Salva2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Three() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Three"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Wrong() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Wrong"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aggiunta1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aggiunta1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property asam() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("asam"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property doppiacopia() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("doppiacopia"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property elfhat() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("elfhat"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property export_icon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("export_icon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property export_icon_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("export_icon_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property find_1196_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("find_1196_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gear_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gear_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property glasses() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("glasses"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property glasses_disable() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("glasses_disable"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property home1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("home1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property homeEXC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("homeEXC1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property html() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("html"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property htmlico() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("htmlico"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property line_chart_icon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("line_chart_icon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property line_chart_iconEXC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("line_chart_iconEXC1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property memory() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("memory"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property new_icon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("new_icon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property one() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("one"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property oneEXC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("oneEXC1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property openHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("openHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qoff() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qoff"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scopa() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("scopa"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property threeEXC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("threeEXC1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property translate() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("translate"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property two() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("two"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property twoEXC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("twoEXC1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property unavailable_icon20x20() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("unavailable_icon20x20"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
