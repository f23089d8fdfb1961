' The pictures and sounds of the display program (toolbar and status icons, logo, beep) are not among
' the sources: those items are blank 16x16 pictures (the windows' icons are made from them) and no
' sound is there to play. The LEDs of the displays are drawn: a dot
' of their colour, bright when on (_H) and dark when off (_L).
Namespace My.Resources
    ''' <summary>
    ''' All these properties are built together, no later than the first use of any of them, so that
    ''' first access draws about a hundred pictures at once. After that each property returns the
    ''' same Bitmap instance on every read, so a caller that disposes of it or draws on it changes
    ''' it for every other user.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Each Blank() call makes its own bitmap, so no two of these properties share one picture
        ''' even though all look alike.
        ''' </summary>
        Friend ReadOnly Property BreakPoint_delete As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' The Calibrazione variants (lock, log, link) are distinct bitmaps with identical content,
        ''' so code that picks an icon by state gets a different instance per state, but not a
        ''' different look.
        ''' </summary>
        Friend ReadOnly Property Calibrazione As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_Lock As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_Lock_Log As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_Lock_log_link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_Log As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_lock_link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Calibrazione_log_link As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' ClockStill and ClockWorking are separate blank bitmaps, so swapping between them changes
        ''' the image reference but not what is shown.
        ''' </summary>
        Friend ReadOnly Property ClockStill As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ClockWorking As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Lock As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Lock_Link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Lock_Log As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Lock_Log_Link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Log As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Display_Log_Link As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Elimina As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Engine_Off As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Engine_On As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Learn_default As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Learn_off As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Learn_on As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' The stream and icon properties are Nothing, so any caller must test for Nothing before
        ''' playing or showing them.
        ''' </summary>
        Friend ReadOnly Property LoggerStart As System.IO.Stream = Nothing
        Friend ReadOnly Property MsExcel As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Save As System.IO.Stream = Nothing
        Friend ReadOnly Property allinea_basso As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property allinea_dx As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property arrange_layers_stack As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property back_16x16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property blue_light As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property blue_light_hi As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property breakpoint As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property breakpoint_aggiungi As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property breakpoint_aggiungi_n As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property c16c_cronometro16_16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property camera_16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property chiave As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property chronoreload As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property colori As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' crono and fotogrammi are typed as Icon and are Nothing, unlike the blank bitmaps around
        ''' them.
        ''' </summary>
        Friend ReadOnly Property crono As System.Drawing.Icon = Nothing
        Friend ReadOnly Property disable As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' The Q pictures are the command button's states: normal is IndianRed, hovered Salmon,
        ''' pressed Firebrick (with a flat variant) and disabled Silver. All are 32x32, unlike the
        ''' 16x16 blanks.
        ''' </summary>
        Friend ReadOnly Property disabledQ As System.Drawing.Bitmap = CommandButton(System.Drawing.Color.Silver, False)
        Friend ReadOnly Property dynamicchange16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property emptyimage As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property file_export_16x16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property find_1196_16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property follow16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property forogrammi As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property forogrammiATTIVO As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property fotogrammi As System.Drawing.Icon = Nothing
        Friend ReadOnly Property fotogrammi2 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property fotogrammiATTIVO2 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property g3d_gr2 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property gear_16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property graph As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property hoveredQ As System.Drawing.Bitmap = CommandButton(System.Drawing.Color.Salmon, False)
        Friend ReadOnly Property i16c_semafororosso16_161 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property info As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property layers As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property linearizzazione As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property lock As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property lock_R As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property lock_R2 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property lock_open_G2 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property logo_200_2015 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property meno As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property move6 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property normalQ As System.Drawing.Bitmap = CommandButton(System.Drawing.Color.IndianRed, False)
        ''' <summary>
        ''' normalQG is a blank 16x16 bitmap, not a drawn button like the other Q pictures.
        ''' </summary>
        Friend ReadOnly Property normalQG As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property openHS As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property outside As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property page As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property pause_16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property piu As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property pressedQ As System.Drawing.Bitmap = CommandButton(System.Drawing.Color.Firebrick, False)
        ''' <summary>
        ''' pressedQ and pressedQFlat share Firebrick and differ only in the white edge, which the
        ''' flat one omits.
        ''' </summary>
        Friend ReadOnly Property pressedQFlat As System.Drawing.Bitmap = CommandButton(System.Drawing.Color.Firebrick, True)
        Friend ReadOnly Property print_printer_32x32 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property puntino_modifica_W1 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property qoff As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property qon As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property qunknown As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property record As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property reload As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property spreadsheet_16x16 As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property undo As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property Beep As System.IO.Stream = Nothing
        Friend ReadOnly Property ErrorSound As System.IO.Stream = Nothing
        ''' <summary>
        ''' Each colour has an on (_H) and an off (_L) picture built by Led from the same base
        ''' colour, so a pair always matches in hue.
        ''' </summary>
        Friend ReadOnly Property blue_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.DodgerBlue, True)
        Friend ReadOnly Property blue_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.DodgerBlue, False)
        ''' <summary>
        ''' LimeGreen (50, 205, 50) becomes (16, 68, 16) when off.
        ''' </summary>
        Friend ReadOnly Property green_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.LimeGreen, True)
        Friend ReadOnly Property green_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.LimeGreen, False)
        ''' <summary>
        ''' Magenta (255, 0, 255) becomes (85, 0, 85) when off.
        ''' </summary>
        Friend ReadOnly Property magenta_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.Magenta, True)
        Friend ReadOnly Property magenta_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.Magenta, False)
        ''' <summary>
        ''' Orange (255, 165, 0) becomes (85, 55, 0) when off.
        ''' </summary>
        Friend ReadOnly Property orange_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.Orange, True)
        Friend ReadOnly Property orange_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.Orange, False)
        Friend ReadOnly Property red_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.Red, True)
        Friend ReadOnly Property red_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.Red, False)
        ''' <summary>
        ''' Yellow (255, 255, 0) becomes (85, 85, 0) when off, an olive tone.
        ''' </summary>
        Friend ReadOnly Property yellow_led_H As System.Drawing.Bitmap = Led(System.Drawing.Color.Yellow, True)
        Friend ReadOnly Property yellow_led_L As System.Drawing.Bitmap = Led(System.Drawing.Color.Yellow, False)

        ' The command button's pictures are drawn too: a button of its state's colour (its hue is
        ' what the command's hue turns), flat or with a lit edge.
        Private Function CommandButton(ByVal colour As System.Drawing.Color, ByVal flat As Boolean) As System.Drawing.Bitmap
            ' A 32x32 picture whose two-pixel margin around the filled square is never drawn on.
            Dim picture As New System.Drawing.Bitmap(32, 32)
            ' The Graphics and the brush are disposed at End Using; the bitmap is returned
            ' undisposed and is held by the property that stores it.
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture), brush As New System.Drawing.SolidBrush(colour)
                ' Fills pixels 2 through 29 in each direction (starting at 2, with width 28).
                g.FillRectangle(brush, 2, 2, 28, 28)
                ' A 1-pixel pen outlines pixels 3 through 28 (a width of 25 draws 26 pixels), so
                ' the white edge sits one pixel inside the fill, with a ring of fill colour
                ' outside it. Pens.White is a shared system pen and is not disposed here.
                If Not flat Then g.DrawRectangle(System.Drawing.Pens.White, 3, 3, 25, 25)
            End Using
            Return picture
        End Function

        Private Function Blank() As System.Drawing.Bitmap
            ' Nothing draws on it, so it keeps the pixels of a freshly created bitmap.
            Return New System.Drawing.Bitmap(16, 16)
        End Function

        Private Function Led(ByVal colour As System.Drawing.Color, ByVal isOn As Boolean) As System.Drawing.Bitmap
            ' A fresh 16x16 bitmap per call, so each LED property owns its own picture.
            Dim picture As New System.Drawing.Bitmap(16, 16)
            ' Off divides each channel by 3 with integer division and sets alpha to 255:
            ' DodgerBlue (30, 144, 255) becomes (10, 48, 85), and Red (255, 0, 0) becomes (85, 0,
            ' 0).
            Dim shown As System.Drawing.Color = If(isOn, colour, System.Drawing.Color.FromArgb(colour.R \ 3, colour.G \ 3, colour.B \ 3))
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture), brush As New System.Drawing.SolidBrush(shown)
                ' The 12x12 dot spans pixels 2 to 13, leaving a two-pixel margin on each side of
                ' the 16x16 picture where nothing is drawn.
                g.FillEllipse(brush, 2, 2, 12, 12)
            End Using
            ' Returned undisposed, like the picture from CommandButton.
            Return picture
        End Function
    End Module
End Namespace
