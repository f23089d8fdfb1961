' The editor's pictures are not among the sources: each stands here as an empty 16x16 image (the
' print preview's icon as the system's application icon), so
' the toolbars, image lists and menus keep their places. cdfxmodel is the CDF-X file template that
' the CDFX export fills (My/cdfxmodel.xml, embedded).
Namespace My.Resources
    ''' <summary>
    ''' Supplies the editor's images and the CDF-X template as Friend properties. Each property
    ''' builds a new object on every read, so nothing is cached and two reads never return the same
    ''' instance.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Returns a new 16x16 Bitmap in the default 32-bit ARGB format. Its pixels start fully
        ''' transparent, so drawing it leaves the background showing through.
        ''' </summary>
        Private Function Blank() As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(16, 16)
        End Function
        ''' <summary>
        ''' Like every Bitmap property in this module, this getter calls Blank. The caller owns the
        ''' returned image and may change it without affecting any other user.
        ''' </summary>
        Friend ReadOnly Property BreakPoint_delete As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property CompareCheck3_BB As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property CompareCheck3_ING As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property CompareCheck3_disabled As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property Exmark As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property I16c_semafororosso16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property NewCardHS1 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property Table_Selection_Coloumn As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' The leading underscore is needed because a Visual Basic identifier cannot begin with a
        ''' digit.
        ''' </summary>
        Friend ReadOnly Property _3d_gr As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property allinea_basso As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property allinea_dx As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property back_16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' The image is 16x16 whatever the name's suffix says. The same holds for the other
        ''' properties whose names end in 48, 32 or 28, so any layout sized from these images gets
        ''' 16 pixels.
        ''' </summary>
        Friend ReadOnly Property bilancia_display_01_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_display_ing_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_factory_01_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_factory_ing_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_index_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_no_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property bilancia_order_48 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property breakpoint As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property breakpoint_aggiungi As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property breakpoint_aggiungi_n As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property disable As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' Returns the same kind of image as every other Bitmap property here; this name gets no
        ''' special handling.
        ''' </summary>
        Friend ReadOnly Property emptyimage As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property export_icon_16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property find_1196_16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property gear_16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property graph As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property graph3d As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property green_check_32 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property info As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property linearizzazione As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property memory_164_32 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property meno As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property orangelock As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property piu As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property print_printer_32x32 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' The only property that is not a Bitmap. The Icon constructor that takes a size picks the
        ''' image in the system application icon closest to 16x16. Unlike reading
        ''' SystemIcons.Application directly, it makes a separate Icon on each read.
        ''' </summary>
        Friend ReadOnly Property printpreview As System.Drawing.Icon
            Get
                Return New System.Drawing.Icon(System.Drawing.SystemIcons.Application, 16, 16)
            End Get
        End Property
        Friend ReadOnly Property prompt_28 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property record As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property reload As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property semaforogiallo16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property semafororosso16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property semaforoverde16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        Friend ReadOnly Property spreadsheet_16x16 As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' This is the last Bitmap property. Every one from BreakPoint_delete to undo behaves
        ''' identically and differs only in name.
        ''' </summary>
        Friend ReadOnly Property undo As System.Drawing.Bitmap
            Get
                Return Blank()
            End Get
        End Property
        ''' <summary>
        ''' The template is read from the assembly manifest each time this property is read. A
        ''' caller that needs it repeatedly should keep the returned string.
        ''' </summary>
        Friend ReadOnly Property cdfxmodel As String
            Get
                ' The manifest name must be exactly "cdfxmodel.xml". When no resource has that
                ' name, the stream is Nothing and the StreamReader constructor throws
                ' ArgumentNullException, which reaches the caller.
                Using reader As New System.IO.StreamReader(GetType(Resources).Assembly.GetManifestResourceStream("cdfxmodel.xml"))
                    ' Returning inside Using still disposes the reader, and the resource stream
                    ' with it, before the text is handed back.
                    Return reader.ReadToEnd()
                End Using
            End Get
        End Property
    End Module
End Namespace
