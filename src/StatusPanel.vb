Partial Friend Class StatusPanel

    Inherits Panel

    Friend Const LineTypeLayer As Integer = 25
    Friend Const LineTypeScale As Integer = 26
    Friend Const LineTypeFrame As Integer = 27
    Friend Const LineTypeRange As Integer = 28

    Friend WithEvents Surface As CanvasPanel

    'Eigen variabelen

    Friend ActiveBackColor As Color = Color.FromArgb(255, 128, 128, 128)

    Friend KnobDragging As Boolean = False

    Friend InactiveBackColor As Color = Color.FromArgb(255, 192, 192, 192) ' Rest
    Friend BlueFillColor As Color = Color.FromArgb(255, 0, 128, 255) ' Gekleurd vak
    Friend GreenFillColor As Color = Color.FromArgb(255, 0, 160, 0)

    Friend MouseX As Integer
    Friend MouseY As Integer

    Friend CurrentValue As Integer

    Friend AllowErase As Boolean
    Friend Label As String

    Friend BarRect As Rectangle ' Bevat alleen de waarderegel

    Friend KnobRect As Rectangle

    Friend BufferBitmap As Bitmap
    Friend BufferGraphics As Graphics

    Friend Sub UpdateLabel()

        Select Case Surface.LineType

            Case 22, 23, 24, LineTypeFrame
                Label = CurrentValue.ToString()

            Case LineTypeLayer
                Label = GameBoard.Values(CurrentValue - 1).ToString()

            Case LineTypeScale

                Dim flSchaal As Single

                ' Het weergave maken van de waarde
                flSchaal = ScaleSettings.Factor * CurrentValue
                If flSchaal < 1 Then
                    flSchaal = 1
                End If
                If flSchaal > 21 Then
                    flSchaal = 21
                End If
                Label = NumberFormat.FormatValue(flSchaal)

            Case LineTypeRange
                Label = TrackTimeline.FormatTime(SegmentPlayer.ToMilliseconds(CurrentValue))

        End Select

    End Sub

    Friend Sub ReleaseSelection()

        If Surface.LineType = 23 Then
            If Not RegionPainter.AutoSwap Then
                ColorPalette.NeedsRedraw = False
            End If
        End If
        If KnobDragging Then 'Wat aan het slepen was deze weer loslaten
            KnobDragging = False
            If Surface.LineType = 23 Then LineEditor.Current.EndDrag()
            If Surface.LineType = LineTypeRange Then RangeEditor.Current.EndDrag(CurrentValue)
        End If

    End Sub

    Friend Sub EndSelection()

        ReleaseSelection()

    End Sub

    Friend Function IsOnBar(ByVal x As Integer, ByVal y As Integer) As Boolean

        Dim hitArea As Rectangle
        hitArea = BarRect
        hitArea.Inflate(3, 5)

        Return hitArea.Contains(x, y)

    End Function


    Friend Sub DrawLine()

        ' De regel tekenen

        Dim iFlags As Integer
        Dim bMuisOver As Boolean
        Dim bVlag84 As Boolean
        Dim bVlag59 As Boolean

        Dim iBreedte As Integer

        Dim kleurVak As Color
        Dim imgKnop As Image

        Dim alignRegel As StringAlignment
        Dim rectTekst As Rectangle

        Dim sizeTekst As SizeF ' For rectangle-calc

        Dim iType As Integer
        Dim iLinks As Integer
        Dim bVlag29 As Boolean

        iType = Surface.LineType
        RefreshFlags()
        ValidateValues()
        bVlag29 = ColorPalette.Options(29)
        bVlag84 = ColorPalette.Options(84)

        Dim align As StringAlignment
        Dim iHoogte As Integer
        Dim bVullen As Boolean
        Dim fontTekst As Font
        Dim iBoven As Integer
        Dim sTekst As String
        Dim kleurAchter As Color
        Dim bVlag58 As Boolean = ColorPalette.Options(58)
        bVlag59 = ColorPalette.Options(59)

        BufferGraphics.Clear(Surface.BackColor)

        If iType = 22 Then
            kleurAchter = ActiveBackColor
            bVullen = True
            kleurVak = BlueFillColor
        End If
        If iType = 23 Then
            If Not bVlag29 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag29 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = GreenFillColor
            End If
        End If
        If iType = 24 Then
            If Not bVlag84 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag84 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = BlueFillColor
            End If
        End If
        If iType = LineTypeLayer Then
            If Not bVlag58 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag58 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = BlueFillColor
            End If
        End If
        If iType = LineTypeScale Then
            If Not bVlag59 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag59 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = BlueFillColor
            End If
        End If
        If iType = LineTypeRange Then
            If Not bVlag29 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag29 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = GreenFillColor
            End If
        End If
        If iType = LineTypeFrame Then
            If Not bVlag84 Then
                kleurAchter = InactiveBackColor
                bVullen = False
            End If
            If bVlag84 Then
                kleurAchter = ActiveBackColor
                bVullen = True
                kleurVak = BlueFillColor
            End If
        End If

        BufferGraphics.FillRectangle(New SolidBrush(kleurAchter), BarRect)
        If bVullen Then
            BufferGraphics.FillRectangle(New SolidBrush(kleurVak), New Rectangle(BarRect.Left, BarRect.Top, KnobRect.Left - BarRect.Left, BarRect.Height))
        End If

        bMuisOver = IsOnKnob(MouseX, MouseY) Or KnobDragging

        If iType = 22 Then
            If Not bMuisOver Then
                imgKnop = Skins.Board.HandlePlain.Image
            End If
            If bMuisOver Then
                imgKnop = Skins.Board.HandlePlainHot.Image
            End If
        End If
        If iType = 23 Then
            If Not bVlag29 Then
                imgKnop = Skins.Board.HandleGreenOff.Image
            End If
            If bVlag29 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleGreen.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleGreenHot.Image
                End If
            End If
        End If
        If iType = 24 Then
            If Not bVlag84 Then
                imgKnop = Skins.Board.HandleBlueOff.Image
            End If
            If bVlag84 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleBlue.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleBlueHot.Image
                End If
            End If
        End If
        If iType = LineTypeLayer Then
            If Not bVlag58 Then
                imgKnop = Skins.Board.HandleBlueOff.Image
            End If
            If bVlag58 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleBlue.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleBlueHot.Image
                End If
            End If
        End If
        If iType = LineTypeScale Then
            If Not bVlag59 Then
                imgKnop = Skins.Board.HandleBlueOff.Image
            End If
            If bVlag59 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleBlue.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleBlueHot.Image
                End If
            End If
        End If
        If iType = LineTypeRange Then
            If Not bVlag29 Then
                imgKnop = Skins.Board.HandleGreenOff.Image
            End If
            If bVlag29 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleGreen.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleGreenHot.Image
                End If
            End If
        End If
        If iType = LineTypeFrame Then
            If Not bVlag84 Then
                imgKnop = Skins.Board.HandleBlueOff.Image
            End If
            If bVlag84 Then
                If Not bMuisOver Then
                    imgKnop = Skins.Board.HandleBlue.Image
                End If
                If bMuisOver Then
                    imgKnop = Skins.Board.HandleBlueHot.Image
                End If
            End If
        End If

        BufferGraphics.DrawImage(imgKnop, KnobRect.Left, KnobRect.Top)

        If iType = 23 AndAlso PlayerState.LineTotal > 0 Then
            sTekst = PlayerState.LineTotal.ToString()
            fontTekst = New Font("Arial", 8.0F, FontStyle.Regular)
            sizeTekst = BufferGraphics.MeasureString(sTekst, fontTekst)
            iBreedte = CInt(sizeTekst.Width)
            iHoogte = CInt(sizeTekst.Height)
            iLinks = BarRect.Right - 1 - iBreedte \ 2
            If iLinks + iBreedte > Surface.Right Then
                iLinks = Surface.Right - iBreedte
            End If
            rectTekst = New Rectangle(iLinks, 21, iBreedte, iHoogte)
            If KnobRect.IntersectsWith(rectTekst) Then
                rectTekst = New Rectangle(iLinks, 23, iBreedte, iHoogte)
            End If
            align = StringAlignment.Far
            alignRegel = StringAlignment.Center
            iFlags = StringFormatFlags.NoWrap
            TextPainter.DrawText(BufferGraphics, sTekst, 1, 8.0F, 0, Color.Black, rectTekst, align, alignRegel, iFlags, 0)
        End If

        If iType = LineTypeRange AndAlso LookupTables.BlockSize > 0 Then
            sTekst = TrackTimeline.FormatTime(SegmentPlayer.ToMilliseconds(RangeEditor.Current.Position)) & " / " & TrackTimeline.FormatTime(SegmentPlayer.ToMilliseconds(LookupTables.BlockSize))
            fontTekst = New Font("Arial", 8.0F, FontStyle.Regular)
            sizeTekst = BufferGraphics.MeasureString(sTekst, fontTekst)
            iBreedte = CInt(sizeTekst.Width)
            iHoogte = CInt(sizeTekst.Height)
            iLinks = BarRect.Right - 1 - iBreedte \ 2
            If iLinks + iBreedte > Surface.Right Then
                iLinks = Surface.Right - iBreedte
            End If
            rectTekst = New Rectangle(iLinks, 21, iBreedte, iHoogte)
            If KnobRect.IntersectsWith(rectTekst) Then
                rectTekst = New Rectangle(iLinks, 23, iBreedte, iHoogte)
            End If
            align = StringAlignment.Far
            alignRegel = StringAlignment.Center
            iFlags = StringFormatFlags.NoWrap
            TextPainter.DrawText(BufferGraphics, sTekst, 1, 8.0F, 0, Color.Black, rectTekst, align, alignRegel, iFlags, 0)
        End If

        If Label <> "" Then
            fontTekst = New Font("Arial", 8.0F, FontStyle.Regular)
            sizeTekst = BufferGraphics.MeasureString(Label, fontTekst)
            iBreedte = CInt(sizeTekst.Width)
            iHoogte = CInt(sizeTekst.Height)
            iLinks = MouseX - iBreedte \ 2 + 2
            If iLinks < BarRect.Left - iBreedte \ 2 Then
                iLinks = BarRect.Left - iBreedte \ 2
            End If
            If iLinks > BarRect.Right - 1 - iBreedte \ 2 Then
                iLinks = BarRect.Right - 1 - iBreedte \ 2
            End If
            If iLinks < Surface.Left Then
                iLinks = Surface.Left
            End If
            If iLinks + iBreedte > Surface.Right Then
                iLinks = Surface.Right - iBreedte
            End If
            iBoven = (BarRect.Top - iHoogte) \ 2
            rectTekst = New Rectangle(iLinks, iBoven, iBreedte, iHoogte)
            If KnobRect.IntersectsWith(rectTekst) Then
                iBoven = (KnobRect.Top - iHoogte) \ 2 - 1
                rectTekst = New Rectangle(iLinks, iBoven, iBreedte, iHoogte)
            End If
            align = StringAlignment.Far
            alignRegel = StringAlignment.Center
            iFlags = StringFormatFlags.NoWrap
            TextPainter.DrawText(BufferGraphics, Label, 1, 8.0F, 0, Color.Black, rectTekst, align, alignRegel, iFlags, 0)
        End If

    End Sub

    Friend Sub ReleaseBuffers()

        If BufferGraphics IsNot Nothing Then
            BufferGraphics.Dispose()
            BufferGraphics = Nothing
            BufferGraphics = Nothing
        End If
        If BufferBitmap IsNot Nothing Then
            BufferBitmap.Dispose()
            BufferBitmap = Nothing
            BufferBitmap = Nothing
        End If

    End Sub


    Friend Sub Surface_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Surface.MouseDown

        If e.Button = MouseButtons.Left Then

            MouseX = e.X
            MouseY = e.Y
            UpdateValue() ' Set new start-values
            UpdateLabel() ' Set new text
            ValidateValues() ' Check Values

            Surface.Invalidate()
            Surface.Update()

            ApplyValue(1)

            If Surface.LineType = 23 Then
                If Not RegionPainter.AutoSwap Then
                    DragState.IsDragging = True
                    ColorPalette.NeedsRedraw = True
                End If
            End If

            If IsOnKnob(MouseX, MouseY) Then ' Begin een rechthoek of een waarde
                KnobDragging = True
                Return
            End If

            ' Start de bewerking
            If IsOnBar(MouseX, MouseY) Then
                Return
            End If
        End If

    End Sub

    Friend Sub UpdateValue()

        Dim iType As Integer

        iType = Surface.LineType
        Select Case iType
            Case 22, 24, LineTypeFrame
                CurrentValue = SliderMath.PositionToValue( _
                MouseX, BarRect.Left, BarRect.Right - 1, 0, 100)
        End Select

        If iType = 23 Then
            CurrentValue = SliderMath.PositionToValue(MouseX, BarRect.Left, BarRect.Right - 1, 1, PlayerState.LineTotal)
        End If
        If iType = LineTypeLayer Then
            CurrentValue = SliderMath.PositionToValue(MouseX, BarRect.Left, BarRect.Right - 1, 1, 19)
        End If

        If iType = LineTypeScale Then
            CurrentValue = SliderMath.PositionToValue(MouseX, BarRect.Left, BarRect.Right - 1, 1, 21)
        End If
        If iType = LineTypeRange Then
            CurrentValue = SliderMath.PositionToValue(MouseX, BarRect.Left, BarRect.Right - 1, 1, LookupTables.BlockSize)
        End If

    End Sub

    Friend Sub Surface_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Surface.Paint
        CreateBuffers() ' Reconstructs the graphics OBJECTS

        DrawLine() ' Teken de lijngroep

        e.Graphics.DrawImage(BufferBitmap, 0, 0)

        ReleaseBuffers()
        Return

    End Sub

    Friend Sub New(ByVal Regeltype As Integer, ByVal ParentRect As Rectangle)
        MyBase.New()

        Surface = New CanvasPanel(Regeltype, False, False)

        With Surface
            .Name = "Panel1"
            .Visible = False

            .Parent = Me
            .BorderStyle = BorderStyle.None
            .Bounds = New Rectangle(New Point(0, 0), ParentRect.Size)
            .TabIndex = 0
            .Visible = True
        End With

        KnobDragging = False

        If Regeltype = 22 Then CurrentValue = SpeedSettings.StartValue
        If Regeltype = 23 Then CurrentValue = LineSettings.StartValue
        If Regeltype = 24 Then CurrentValue = SpeedSettings.StartValue
        If Regeltype = LineTypeLayer Then CurrentValue = GameBoard.LayerStart
        If Regeltype = LineTypeScale Then CurrentValue = GameBoard.ScaleStart
        If Regeltype = LineTypeRange Then CurrentValue = 1
        If Regeltype = LineTypeFrame Then CurrentValue = SpeedSettings.StartValue

        ClearLabel()

    End Sub


    Friend Sub Surface_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Surface.MouseLeave

        Select Case Surface.LineType

            Case 22
            Case 23
                LineEditor.Current.HoverEnd()

            Case 24
                RefreshOverlay.Current.HoverEnd(1)
            Case LineTypeLayer
                RefreshOverlay.Current.HoverEnd(2)
            Case LineTypeScale
                RefreshOverlay.Current.HoverEnd(3)

            Case LineTypeRange
                RangeEditor.Current.HoverEnd(1)
            Case LineTypeFrame
                RangeEditor.Current.HoverEnd(2)
        End Select
        Select Case Surface.LineType

            Case 22
            Case 23
                LineEditor.Current.CursorOff()

            Case 24
                RefreshOverlay.Current.CursorOff(1)
            Case LineTypeLayer
                RefreshOverlay.Current.CursorOff(2)
            Case LineTypeScale
                RefreshOverlay.Current.CursorOff(3)

            Case LineTypeRange
                RangeEditor.Current.CursorOff(1)
            Case LineTypeFrame
                RangeEditor.Current.CursorOff(2)
        End Select

        ClearLabel()
        Surface.Invalidate()
        Surface.Update()
        Return
    End Sub

    Friend Sub CreateBuffers()

        ' Maak het bitmap klaar
        BufferBitmap = New Bitmap(Surface.ClientRectangle.Width, Surface.ClientRectangle.Height, Surface.CreateGraphics)

        BufferGraphics = Graphics.FromImage(BufferBitmap)
        With BufferGraphics

            ' Drawing over, not source-copy: under libgdiplus a source-copy DrawImage clears the whole
            ' buffer around the image. The knob images are opaque, so the picture is the same.
            .CompositingMode = Drawing2D.CompositingMode.SourceOver

            .PageUnit = GraphicsUnit.Display
            .PixelOffsetMode = Drawing2D.PixelOffsetMode.None

        End With

    End Sub


    Friend Sub ApplyValue(ByVal iRichting As Integer)

        Select Case Surface.LineType
            Case 22
                LinePainter.SetValue(1, CurrentValue)

            Case 23
                If iRichting = 1 Then LineEditor.Current.SetStart(CurrentValue)
                If iRichting = 2 Then LineEditor.Current.SetEnd(CurrentValue)

            Case 24
                LinePainter.SetValue(2, CurrentValue)

            Case LineTypeLayer
                LayerSlicer.SetLevel(CurrentValue)

            Case LineTypeScale
                BoardMaintenance.SetZoom(CurrentValue)

            Case LineTypeRange
                If iRichting = 1 Then RangeEditor.Current.SetStart(CurrentValue)
                If iRichting = 2 Then RangeEditor.Current.SetEnd(CurrentValue)

            Case LineTypeFrame
                MediaUtilities.ProcessFrame(False)
                LinePainter.SetValue(3, CurrentValue)

        End Select

    End Sub

    Friend Sub Surface_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Surface.SizeChanged
        Surface.Invalidate()
    End Sub


    Friend Sub Surface_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Surface.MouseMove
        Dim Lverandering As Boolean

        MouseX = e.X
        MouseY = e.Y

        If KnobDragging = False Then
            Lverandering = IsOnBar(MouseX, MouseY) Or IsOnKnob(MouseX, MouseY)

            If Lverandering = True Then
                UpdateValue() ' Set new start-values
                UpdateLabel() ' Set new text

                Surface.Invalidate()
                Surface.Update()
            End If

            If Lverandering = False Then
                If Label <> "" Then
                    ClearLabel()
                    Surface.Invalidate()
                    Surface.Update()
                End If
            End If
        ElseIf KnobDragging = True Then
            UpdateValue() ' Set new start-values
            UpdateLabel() ' Set new text
            ValidateValues() ' Check Values

            Surface.Invalidate()
            Surface.Update()

            ApplyValue(2)
        End If

    End Sub

    Friend Sub ClearLabel()
        Me.Label = ""
        Return
    End Sub

    Friend Sub Surface_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Surface.MouseEnter

        Select Case Surface.LineType

            Case 22
            Case 23
                LineEditor.Current.HoverStart()

            Case 24
                RefreshOverlay.Current.HoverStart(1)
            Case LineTypeLayer
                RefreshOverlay.Current.HoverStart(2)
            Case LineTypeScale
                RefreshOverlay.Current.HoverStart(3)

            Case LineTypeRange
                RangeEditor.Current.HoverStart(1)
            Case LineTypeFrame
                RangeEditor.Current.HoverStart(2)
        End Select
        Select Case Surface.LineType

            Case 22
            Case 23
                LineEditor.Current.CursorOn()

            Case 24
                RefreshOverlay.Current.CursorOn(1)
            Case LineTypeLayer
                RefreshOverlay.Current.CursorOn(2)
            Case LineTypeScale
                RefreshOverlay.Current.CursorOn(3)

            Case LineTypeRange
                RangeEditor.Current.CursorOn(1)
            Case LineTypeFrame
                RangeEditor.Current.CursorOn(2)
        End Select

        Return
    End Sub

    Friend Function IsOnKnob(ByVal x As Integer, ByVal y As Integer) As Boolean

        Dim hitArea As Rectangle
        hitArea = KnobRect
        hitArea.Inflate(0, 2)
        Return hitArea.Contains(x, y)
    End Function


    Friend Sub Surface_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Surface.MouseUp
        ReleaseSelection()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_ERASEBKGND As Integer = &H14
        If m.Msg = WM_ERASEBKGND Then
            If AllowErase = False Then
                Return
            End If
        End If
        MyBase.WndProc(m)
    End Sub
End Class
