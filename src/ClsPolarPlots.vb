' Draws one of three charts into a single PictureBox, chosen by PlotType: a colour-filled polar
' map of level against frequency and angle with contour lines and a crosshair cursor (0), a
' half-circle polar trace of one frequency's levels against angle (1), and a colour legend with
' frequency-response, power and DI curves (2). The Paint handler picks the drawing routines for
' the current type. Each routine reads the shared system_ arrays and the cursor indices and maps
' values to pixels through the scale and translation fields. The data area starts XTrans_ pixels
' from the left and 10 pixels from the top and spans width_ by height_. Set PlotType before width
' and height, because initialize changes the ranges without recomputing the scales.
Imports System.Math
Imports System.Drawing.Drawing2D
Public Class ClsPolarPlots

    Public WithEvents pbPlot As PictureBox
    ''' <summary>
    ''' Clip rectangle for the map and the legend; only the Resize handler sets it, so it keeps the
    ''' empty default until a Resize event has been raised.
    ''' </summary>
    Private Bounds As Rectangle
    Public PlotGraphics As Graphics
    ''' <summary>
    ''' Set by a non-right button press inside the map's data area and cleared on any release;
    ''' MouseMove moves the cursor only while it is True.
    ''' </summary>
    Public Mouse_down As Boolean ' flag to indicate if mouse button is down to move cusor
    '----------------------------Variables-------------------------------------------------------------------------------------
    Private PlotType_ As Integer ' 0-polar map, 1-polar plot, 2- Windows map
    ''' <summary>
    ''' Decade exponents for the frequency axis (a decade d is labelled 2*10^d); the polar plot
    ''' reuses XMin_ as the level at its centre and XMax_ as the level at its outer ring.
    ''' </summary>
    Private XMax_ As Integer = 4 ' used by Polar plot
    Private XMin_ As Integer = 1 ' used by Polar plot
    Private YMax_ As Single = ScaleTop 'used for all plots <screen>
    Private YMin_ As Single = ScaleBot 'used for all plots <screen>
    ''' <summary>
    ''' Pixels per decade on the frequency axis; only the width setter recomputes it.
    ''' </summary>
    Private Xscale_ As Double = 2.0 'pixels/Unit x 
    ''' <summary>
    ''' Negative because screen y grows downward, so larger values are drawn higher; the YMax, YMin
    ''' and height setters recompute it.
    ''' </summary>
    Private YScale_ As Single = 1.0 'pixels/Unit  y  for all Plots<screen>
    Private XTrans_ As Single = 30.0 'translation <screen>
    ''' <summary>
    ''' Pixel row of the zero value on the map's angle axis, and the centre row of the polar plot.
    ''' </summary>
    Private YTrans_ As Single = 0.0  'translation <screen>
    Private width_ As Single = 100.0 'width in pixels of the data part of Plot <screen>
    Private height_ As Single = 100.0 'height in pixels of the data part of Plot <screen>
    Private YTicks_ As Integer = 18 ' Number of Ticks on y axis <screen>

    '--------------------------------------------------------------------------------------------------------------------------
    Public Property PlotType() As Integer
        Get
            PlotType = PlotType_
        End Get
        Set(ByVal value As Integer)
            PlotType_ = value
            ' initialize sets fields directly and recomputes neither Xscale_ nor YScale_, so width
            ' and height must be set again after this to use the new ranges.
            initialize()
        End Set
    End Property
    Public ReadOnly Property XMax() As Integer
        Get
            XMax = XMax_
        End Get
    End Property
    Public ReadOnly Property XMin() As Integer
        Get
            XMin = XMin_
        End Get
    End Property
    Public Property YMax() As Single
        Get
            YMax = YMax_
        End Get
        Set(ByVal Value As Single)
            YMax_ = Value
            ' For example, height_ 360 with YMax_ 90 and YMin_ -90 gives -2 pixels per unit; if
            ' YMax_ equals YMin_, the Single division yields an infinity or NaN rather than an
            ' exception.
            YScale_ = -height_ / (YMax_ - YMin_)
        End Set
    End Property
    Public Property YMin() As Single
        Get
            YMin = YMin_
        End Get
        Set(ByVal Value As Single)
            YMin_ = Value
            YScale_ = -height_ / (YMax_ - YMin_)
        End Set
    End Property
    Public ReadOnly Property XScale() As Double
        Get
            XScale = Xscale_
        End Get
    End Property
    Public ReadOnly Property YScale() As Single
        Get
            YScale = YScale_
        End Get
    End Property
    Public ReadOnly Property XTrans() As Single
        Get
            XTrans = XTrans_
        End Get
    End Property
    Public Property YTrans() As Single
        Get
            YTrans = YTrans_
        End Get
        Set(ByVal Value As Single)
            YTrans_ = Value
        End Set
    End Property
    Public Property width() As Single
        Get
            width = width_
        End Get
        Set(ByVal Value As Single)
            width_ = Value
            ' XMax_ - XMin_ is an Integer count of decades; width_ 300 over decades 1 to 4 gives
            ' 100 pixels per decade.
            Xscale_ = width_ / (XMax_ - XMin_)
        End Set
    End Property
    Public Property height() As Single
        Get
            height = height_
        End Get
        Set(ByVal Value As Single)
            height_ = Value
            YScale_ = -height_ / (YMax_ - YMin_)
        End Set
    End Property
    Public Property Yticks() As Integer
        Get
            Yticks = YTicks_
        End Get
        Set(ByVal Value As Integer)
            YTicks_ = Value
        End Set
    End Property

    ''' <summary>
    ''' Adjusts only the fields each plot type needs; any other type value leaves everything
    ''' unchanged.
    ''' </summary>
    Public Sub initialize()
        Select Case PlotType_
            Case 2
                YTicks_ = 7
            Case 0  'Polar Map
                ' The map's vertical axis is angle, from -90° to 90°.
                YMin_ = -90.0
                YMax_ = 90.0
            Case 1
                ' Math.Round rounds halves to even before the Integer conversion.
                XMin_ = Round(ScaleBot)
                XMax_ = Round(ScaleTop)
            Case Else
        End Select
    End Sub

    Private Sub pbPlot_Paint(ByVal sender As Object, ByVal plot_ As System.Windows.Forms.PaintEventArgs) Handles pbPlot.Paint
        ' Nothing is drawn until the data set exists, whatever the plot type.
        If system_.PlotDataSet Is Nothing Then Exit Sub
        Dim i As Integer
        Dim rec As RectangleF
        Dim points(1) As PointF
        Dim colors(1) As Color
        Dim Grad_Brush As LinearGradientBrush
        Select Case PlotType_
            Case 2 'Draw Table
                ' The legend is built from vertical gradient bands stacked from y = 10 downward:
                ' two half-height bands, then one full band for each pair of adjacent ColorLevels,
                ' then a closing full band.
                plot_.Graphics.Clip = New Region(Bounds)
                plot_.Graphics.DrawRectangle(PenThickBlack, Bounds)
                rec.Width = width_
                ' Half a band's height, so the N+1 full-height bands fill height_; for example
                ' height_ 280 and six colour levels give 20-pixel half bands.
                rec.Height = Round(height_ / (NumColorLevels + 1) / 2.0)
                rec.X = XTrans_
                rec.Y = 10
                points(0).X = rec.X
                points(1).X = points(0).X
                points(1).Y = rec.Y
                ' points(0) is the bottom of the band and points(1) the top, so colors(0) is
                ' painted at the bottom.
                points(0).Y = rec.Y + rec.Height
                colors(0) = ucPolarMap.GetColor(3)
                colors(1) = ucPolarMap.GetColor(6)
                Grad_Brush = New LinearGradientBrush(points(0), points(1), colors(0), colors(1))
                plot_.Graphics.FillRectangle(Grad_Brush, rec)  'fill data using brush
                Grad_Brush.Dispose()
                rec.Y = rec.Y + rec.Height
                points(1).Y = rec.Y
                points(0).Y = rec.Y + rec.Height
                colors(0) = ucPolarMap.GetColor(0) 'set color for grad rect
                colors(1) = ucPolarMap.GetColor(3) 'set color for grad rect
                Grad_Brush = New LinearGradientBrush(points(0), points(1), colors(0), colors(1))
                plot_.Graphics.FillRectangle(Grad_Brush, rec)  'fill data
                Grad_Brush.Dispose()
                ' Starts the next band at the bottom of the band just drawn.
                points(1).Y = points(0).Y
                rec.Height = 2 * rec.Height
                For i = 0 To NumColorLevels - 2
                    rec.Y = points(1).Y
                    colors(0) = ucPolarMap.GetColor(ColorLevels(i)) 'set color for grad rect
                    colors(1) = ucPolarMap.GetColor(ColorLevels(i + 1)) 'set color for grad rect
                    ' Here points(0) is the band's top-left corner, so in these bands the first
                    ' colour is at the top, the reverse of the two half bands.
                    points(0) = rec.Location
                    points(1).Y = rec.Bottom
                    Grad_Brush = New LinearGradientBrush(points(0), points(1), colors(0), colors(1))
                    plot_.Graphics.FillRectangle(Grad_Brush, rec)  'fill data
                    Grad_Brush.Dispose()
                Next
                rec.Y = points(1).Y
                points(0) = rec.Location
                points(1).Y = rec.Bottom
                colors(0) = ucPolarMap.GetColor(-30)
                colors(1) = ucPolarMap.GetColor(-36)
                Grad_Brush = New LinearGradientBrush(points(0), points(1), colors(0), colors(1))
                plot_.Graphics.FillRectangle(Grad_Brush, rec)  'fill data
                Grad_Brush.Dispose()
                ' The curves are drawn after the bands so they lie on top of the legend.
                DrawXAxis(plot_.Graphics)
                DrawYAxisFreq(plot_.Graphics)
                DrawFreqResp(plot_.Graphics)
                DrawDI(plot_.Graphics)
            Case 0 'Draw Map
                plot_.Graphics.Clip = New Region(Bounds)
                FillPolarMap(plot_.Graphics)
                DrawXAxis(plot_.Graphics)
                DrawYAxisMap(plot_.Graphics)
                ' Xloc and Yloc are the cursor position in pixels; the vertical cursor line spans
                ' from 30 pixels above the bottom edge up to y = 10.
                plot_.Graphics.DrawLine(pen_cursor, Xloc, pbPlot.Height - 30, Xloc, 10)
                plot_.Graphics.DrawLine(pen_cursor, XTrans_, Yloc, pbPlot.Width - 10, Yloc)
            Case 1
                draw_circle_angle(plot_.Graphics)
                draw_radial_angle(plot_.Graphics)
                Draw_polar(plot_.Graphics)
            Case Else
        End Select
    End Sub
    '----------------------------------------------------------------------------------
    'Draw Horizontal Axis's - 
    ''' <summary>
    ''' Draws the horizontal axis used in polar map, polar plot, and angle vs freq
    ''' </summary>
    ''' <param name="plot_">
    ''' Graphics
    ''' </param>
    ''' <remarks> uses PlotType to determine how to label axis, </remarks>
    Public Sub DrawXAxis(ByVal plot_ As Graphics)
        Dim pts(1) As Point
        Dim value As Single
        Dim label As String
        Dim decade As Integer
        Dim textSize As Size
        Dim j As Integer
        Dim XLoc As Single

        With plot_
            ' Runs from XMin_ to XMax_ inclusive, so the axis has one labelled line more than it
            ' has decades.
            For decade = XMin_ To XMax_
                XLoc = (decade - XMin_) * Xscale_ + XTrans_
                .DrawLine(penThinBlack, XLoc, height_ + 10 + 5, XLoc, 10)
                ' For example, decade 2 gives 200 and is labelled "200.0", and decade 3 gives 2000
                ' and is labelled "2.0 k".
                value = 2.0 * 10.0 ^ decade
                If value > 1000.0 Then
                    label = Format(value / 1000, "##.0") & " k"
                Else
                    label = Format(value, "##.0")
                End If
                textSize = TextRenderer.MeasureText(label, font_)
                ' Centres the label under the grid line; the Single result is converted to the
                ' Integer Point coordinate.
                pts(0).X = XLoc - textSize.Width / 2
                pts(0).Y = height_ + 10 + 10
                TextRenderer.DrawText(plot_, label, font_, pts(0), Color.Black)
                ' j/2 times the decade's start value gives 3, 4 … 10 times 10^decade, so for
                ' decade 1 the dotted lines fall at 30 to 100 Hz, at log10(j/2) of a decade.
                For j = 3 To 10
                    XLoc = (decade - XMin_ + Log10(j / 2.0)) * Xscale_ + 30
                    .DrawLine(PenThinDotGray, XLoc, height_ + 10, XLoc, 10)
                Next
            Next
            label = "Frequency (Hz)"
            pts(0).X = width_ / 5
            pts(0).Y = height_ + 10 + 10
            TextRenderer.DrawText(plot_, label, font_, pts(0), Color.Black)
        End With
    End Sub

    Public Sub DrawYAxisMap(ByVal plot_ As Graphics)
        Dim pts As Point
        Dim i As Integer
        Dim text As String
        Dim increment As Single
        Dim value As Single
        Dim YLoc As Single
        Dim textSize As Size

        With plot_
            ' For example, the -90° to 90° range with 18 ticks gives a 10° step.
            increment = (YMax_ - YMin_) / YTicks_ 'delta between y values
            For i = 0 To YTicks_
                ' Centres the ticks on zero, so i = 0 gives YMin_ only when the range is
                ' symmetric; with an odd tick count, YTicks_/2 is fractional and the ticks fall on
                ' half steps.
                value = (i - YTicks_ / 2) * increment
                YLoc = value * YScale_ + YTrans_
                ' Every third tick gets a solid, labelled line; with a 10° step these are -90°,
                ' -60° … 90°.
                If i Mod 3 = 0 Then
                    .DrawLine(penThinBlack, 25, YLoc, width_ + 30, YLoc)
                    text = Format(value, "#0") & "°"
                    textSize = TextRenderer.MeasureText(text, font_)
                    pts.X = XTrans_ - textSize.Width - 5
                    pts.Y = YLoc - textSize.Height / 2
                    TextRenderer.DrawText(plot_, text, font_, pts, Color.Black)
                Else
                    .DrawLine(PenThinDotGray, 25, YLoc, width_ + 30, YLoc)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Divides the data area into one cell per pair of adjacent frequency points and adjacent angle
    ''' samples. Each cell gets a gradient fill from its four corner values and, for each LineLevels
    ''' level, at most one contour segment. An exception anywhere stops the rest of the map and
    ''' shows a message.
    ''' </summary>
    Public Sub FillPolarMap(ByVal Plot_ As Graphics)
        Dim rec As RectangleF
        Dim i, j As Integer
        Dim points(1) As PointF
        Dim data(3) As Double
        Dim colors(1) As Color
        Dim Grad_Brush As LinearGradientBrush
        Dim level As Double
        Dim linepen As New Pen(Color.Black)
        Try
            With system_
                rec.Width = width_ / (.NumLogPts - 1)
                ' Row height is height_ / (2*(NumInterpAngles-1)), so the 2*NumInterpAngles-1 rows
                ' run slightly past height_; the clip region trims the overflow.
                rec.Height = height_ / (.NumInterpAngles - 1) / 2.0
                For i = 0 To .NumLogPts - 2
                    For j = 0 To 2 * .NumInterpAngles - 2
                        rec.X = i * rec.Width + XTrans_
                        ' Higher angle indices are drawn higher, with the last row at the top of
                        ' the data area.
                        rec.Y = (2 * .NumInterpAngles - j - 2) * rec.Height + 10
                        ' Corner order matches find_grad and get_line: 0 bottom-left, 1
                        ' bottom-right, 2 top-right, 3 top-left.
                        data(0) = .PlotDataSet(i, j) + ucPolarMap.ScaleDb
                        data(1) = .PlotDataSet(i + 1, j) + ucPolarMap.ScaleDb
                        data(2) = .PlotDataSet(i + 1, j + 1) + ucPolarMap.ScaleDb
                        data(3) = .PlotDataSet(i, j + 1) + ucPolarMap.ScaleDb
                        find_grad(data, rec, points, colors)
                        Grad_Brush = New LinearGradientBrush(points(0), points(1), colors(0), colors(1))
                        Plot_.FillRectangle(Grad_Brush, rec)  'fill data
                        Grad_Brush.Dispose()
                        For Each level In LineLevels
                            ' Subtracting the level turns each contour into the zero crossing that
                            ' get_line searches for.
                            data(0) = .PlotDataSet(i, j) - level + ucPolarMap.ScaleDb
                            data(1) = .PlotDataSet(i + 1, j) - level + ucPolarMap.ScaleDb
                            data(2) = .PlotDataSet(i + 1, j + 1) - level + ucPolarMap.ScaleDb
                            data(3) = .PlotDataSet(i, j + 1) - level + ucPolarMap.ScaleDb
                            If get_line(rec, data, points) Then
                                ' Using disposes each pen after its single line is drawn.
                                Using LevelPen As Pen = ucPolarMap.GetLineType(level)
                                    Plot_.DrawLine(LevelPen, points(0), points(1))
                                End Using
                            End If
                        Next
                    Next
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.Message, , "Fill Data Error")
        End Try
        linepen.Dispose()
    End Sub

    ''' <summary>
    ''' Picks a vertical gradient for one cell: the colour of the lowest corner at one end of the
    ''' vertical edge that holds the highest corner, and the colour of the highest corner at that
    ''' corner. colors is passed ByVal, but it is an array, so its element writes still reach the
    ''' caller.
    ''' </summary>
    Public Sub find_grad(ByRef Data_() As Double, ByRef rec_ As RectangleF, ByRef pts() As PointF, ByVal colors() As Color)
        Dim i, max_i, min_i As Integer
        Dim max, min As Double
        Dim rects(3) As PointF
        ' The starting bounds mean a corner at or below -60 can never become max and one at or
        ' above 10 can never become min; both indices then stay at their default of 0.
        max = -60.0
        min = 10.0
        Try
            For i = 0 To 3
                If Data_(i) > max Then
                    max_i = i
                    max = Data_(i)
                End If
                If Data_(i) < min Then
                    min_i = i
                    min = Data_(i)
                End If
            Next
            rects(0).X = rec_.Left
            rects(0).Y = rec_.Bottom
            rects(1).X = rec_.Right
            rects(1).Y = rec_.Bottom
            rects(2).X = rec_.Right
            rects(2).Y = rec_.Top
            rects(3).X = rec_.Left
            rects(3).Y = rec_.Top
            ' Covers a flat cell: four equal values of -20 leave both indices at 0, so the cell
            ' gets one solid colour. The brush still gets two different corners.
            If min_i = max_i Then
                pts(0) = rects(0)
                pts(1) = rects(2)
                colors(0) = ucPolarMap.GetColor(min)
                colors(1) = colors(0)
                Exit Sub
            End If
            ' The gradient always runs along the left or right edge, from the opposite vertical
            ' end to the maximum corner; a maximum at corner 2 (top-right) puts the minimum colour
            ' at bottom-right.
            Select Case max_i
                Case 0
                    pts(0) = rects(3)
                    pts(1) = rects(0)
                Case 1
                    pts(0) = rects(2)
                    pts(1) = rects(1)
                Case 2
                    pts(0) = rects(1)
                    pts(1) = rects(2)
                Case 3
                    pts(0) = rects(0)
                    pts(1) = rects(3)
            End Select
            colors(0) = ucPolarMap.GetColor(min)
            colors(1) = ucPolarMap.GetColor(max)
        Catch
            MsgBox("oops - can't sort out min max")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the contour segment through one cell where the corner values cross zero, found by
    ''' linear interpolation along the edges whose end values have opposite signs. Edges are checked
    ''' in the order bottom, right, top, left, and the first two found are joined, so a cell with
    ''' all four edges crossing gets only one segment. A corner exactly zero gives a product of 0,
    ''' not a sign change; for example, four zero corners pass the sign tests but end with False.
    ''' </summary>
    Public Function get_line(ByRef rec_ As RectangleF, ByRef data_() As Double, ByRef pts() As PointF) As Boolean
        get_line = False
        ' A cell whose corners are all on one side of zero has no contour.
        If (data_(0) > 0 And data_(1) > 0 And data_(2) > 0 And data_(3) > 0) Then Exit Function
        If (data_(0) < 0 And data_(1) < 0 And data_(2) < 0 And data_(3) < 0) Then Exit Function
        get_line = True
        Dim t1, t2, t3, t4 As Single
        ' Each negative product marks an edge that changes sign: t1 bottom, t2 right, t3 top
        ' (corners 3 to 2), t4 left (corners 0 to 3).
        t1 = data_(0) * data_(1)
        t2 = data_(1) * data_(2)
        t3 = data_(2) * data_(3)
        t4 = data_(3) * data_(0)
        If t1 < 0 Then
            ' Moves right from the left corner by -d0/(d1-d0) of the width; d0 = -2 and d1 = 2
            ' give 0.5, the midpoint.
            pts(0).X = rec_.Left - (data_(0) / (data_(1) - data_(0))) * rec_.Width
            pts(0).Y = rec_.Bottom
            If t2 < 0 Then
                pts(1).X = rec_.Right
                ' Adding a negative fraction moves up from the bottom; d1 = -1 and d2 = 3 put the
                ' crossing a quarter of the height above the bottom.
                pts(1).Y = rec_.Bottom + (data_(1) / (data_(2) - data_(1))) * rec_.Height
            Else
                If t3 < 0 Then
                    pts(1).X = rec_.Left - (data_(3) / (data_(2) - data_(3))) * rec_.Width
                    pts(1).Y = rec_.Top
                Else
                    If t4 < 0 Then
                        pts(1).X = rec_.Left
                        pts(1).Y = rec_.Bottom + (data_(0) / (data_(3) - data_(0))) * rec_.Height
                    Else
                        get_line = False 'should not happen 
                    End If
                End If
            End If
            Exit Function
        End If
        If t2 < 0 Then
            pts(0).X = rec_.Right
            pts(0).Y = rec_.Bottom + (data_(1) / (data_(2) - data_(1))) * rec_.Height
            If t3 < 0 Then
                pts(1).X = rec_.Left - (data_(3) / (data_(2) - data_(3))) * rec_.Width
                pts(1).Y = rec_.Top
            Else
                If t4 < 0 Then
                    pts(1).X = rec_.Left
                    pts(1).Y = rec_.Bottom + (data_(0) / (data_(3) - data_(0))) * rec_.Height
                Else
                    get_line = False 'should not happen 
                End If
            End If
            Exit Function
        End If
        If t3 < 0 Then
            pts(0).X = rec_.Left - (data_(3) / (data_(2) - data_(3))) * rec_.Width
            pts(0).Y = rec_.Top
            pts(1).X = rec_.Left
            pts(1).Y = rec_.Bottom + (data_(0) / (data_(3) - data_(0))) * rec_.Height
        Else
            get_line = False
        End If
    End Function

    ''' <summary>
    ''' Draws one level line per tick, with the absolute level labelled on the left and the offset
    ''' from the lowest tick on the right. Each line uses the pen GetLineType returns for that
    ''' level, as the map's contours do for theirs.
    ''' </summary>
    Public Sub DrawYAxisFreq(ByVal plot_ As Graphics)
        Dim pts As Point
        Dim i As Integer
        Dim text As String
        Dim increment As Single
        Dim YLoc As Single

        increment = (YMax_ - YMin_) / YTicks_

        For i = 0 To YTicks_
            ' Tick YTicks_-1 lands exactly on YTrans_, and each lower i is one increment further
            ' down (YScale_ is negative); tick YTicks_ sits one increment above YTrans_.
            YLoc = (i - YTicks_ + 1) * increment * YScale_ + YTrans_
            Using LevelPen As Pen = ucPolarMap.GetLineType(CInt(ScaleBot + i * increment))
                plot_.DrawLine(LevelPen, XTrans_ - 5, YLoc, width_ + 30 + 5, YLoc)
            End Using
            text = Format(ScaleBot + i * increment, "#0")
            Dim textSize As Size = TextRenderer.MeasureText(text, font_)
            pts.X = XTrans_ - textSize.Width - 5
            pts.Y = YLoc - textSize.Height / 2
            TextRenderer.DrawText(plot_, text, font_, pts, Color.Black)
            text = Format(i * increment, "#0")
            textSize = TextRenderer.MeasureText(text, font_)
            pts.X = XTrans_ + width_ + 30 / 9
            pts.Y = YLoc - textSize.Height / 2
            TextRenderer.DrawText(plot_, text, font_, pts, Color.Black)
        Next
    End Sub

    Public Sub Draw_polar(ByVal plot_ As Graphics)
        Dim angle As Single
        Dim i As Integer
        Dim XPt, YPt As Single
        Dim length As Single
        Dim db As Double
        Dim xa As Single
        Dim ya As Single

        Try
            ' The trace starts at the centre column XTrans_.
            xa = XTrans_
            ' Index 0 is the +90° point straight above the centre, as draw_radial_angle labels it;
            ' the trace starts there and joins each later angle with a straight segment.
            db = system_.PlotDataSet(Cursor_freq, 0)
            ' Levels below ScaleBot are raised to it, so the trace never falls inside the plot's
            ' floor.
            If db < ScaleBot Then db = ScaleBot
            ' This is the radius formula below evaluated at -90°, which puts the first point
            ' straight above the centre.
            ya = YTrans_ + (db - XMin_) * YScale_ / 2.0
            ' Reads angle indices 1 through 2*NumInterpAngles, so the data set's angle dimension
            ' must reach that index.
            For i = 1 To 2 * system_.NumInterpAngles
                db = system_.PlotDataSet(Cursor_freq, i)
                ' Index i is drawn at (i - N) * 90 / N screen degrees, as the cursor is (screen y
                ' grows downward); with N = 18, i = 0 points up to the 90° label, i = 18 along 0°
                ' and i = 36 down to -90°, a 5° step.
                angle = (i - system_.NumInterpAngles) * 90.0 / system_.NumInterpAngles
                If db < ScaleBot Then db = ScaleBot
                ' YScale_ is negative, so the radius grows with db and is zero at db = XMin_. For
                ' example, YScale_ -7 and db 20 above XMin_ give 70 pixels. This matches the ring
                ' labels only when YMax_ - YMin_ equals XMax_ - XMin_.
                length = (XMin_ - db) * YScale_ / 2.0
                XPt = length * Cos(angle * DEGREE_TO_RADIAN) + XTrans_
                YPt = length * Sin(angle * DEGREE_TO_RADIAN) + YTrans_
                plot_.DrawLine(PenThickBlack, xa, ya, XPt, YPt)
                xa = XPt
                ya = YPt

            Next
            ' The cursor spoke uses the same index-to-angle mapping as the trace, running from one
            ' sixteenth of height_ out to 1.02 times the outer radius.
            angle = (Cursor_angle - system_.NumInterpAngles) * 90.0 / system_.NumInterpAngles
            xa = Cos(angle * DEGREE_TO_RADIAN) * height_ / 2
            ya = Sin(angle * DEGREE_TO_RADIAN) * height_ / 2
            XPt = 1.02 * xa + XTrans_
            YPt = 1.02 * ya + YTrans_
            xa = xa / 8 + XTrans_
            ya = ya / 8 + YTrans_
            plot_.DrawLine(PenCursorPolarMap, xa, ya, XPt, YPt)

            ' Marks the traced value at the cursor angle with a 6-pixel circle.
            db = system_.PlotDataSet(Cursor_freq, Cursor_angle)
            If db < ScaleBot Then db = ScaleBot
            length = (XMin_ - db) * YScale_ / 2.0
            xa = length * Cos(angle * DEGREE_TO_RADIAN) + XTrans_
            ya = length * Sin(angle * DEGREE_TO_RADIAN) + YTrans_
            plot_.DrawEllipse(Pens.Black, xa - 3, ya - 3, 6, 6)
        Catch
            MsgBox("Opps should not be here!!", , ToString)
        End Try
    End Sub

    Public Sub DrawFreqResp(ByVal plot_ As Graphics)
        ' Inside this method, width is the local pixel spacing between frequency points, not the
        ' width property.
        Dim pts(system_.NumLogPts - 1) As PointF
        Dim index As Integer
        Dim db As Double
        Dim xPt, width, yPt As Single

        Try
            width = width_ / (system_.NumLogPts - 1)
            For index = 0 To system_.NumLogPts - 1
                pts(index).X = (XTrans_) + index * width
                db = system_.PlotDataSet(index, Cursor_angle) + ucPolarMap.ScaleDb
                ' A value equal to YMax_ is drawn at y = 10 and one equal to YMin_ at y = 10 +
                ' height_.
                pts(index).Y = 10.0 + (db - YMax_) * YScale_
            Next
            ' DrawCurve draws a smooth spline through the points rather than straight segments.
            plot_.DrawCurve(PenThickBlack, pts)

            'draw cursor
            db = system_.PlotDataSet(Cursor_freq, Cursor_angle) + ucPolarMap.ScaleDb
            ' The cursor column uses the same point spacing as the curve.
            xPt = width_ * Cursor_freq / (system_.NumLogPts - 1) + 30
            plot_.DrawLine(PenCursorPolarMap, xPt, 10.0F, xPt, height_ + 10)
            yPt = 10.0 + (db - YMax_) * YScale_
            plot_.DrawEllipse(Pens.Black, xPt - 3, yPt - 3, 6, 6)
        Catch ex As Exception
            MsgBox("draw_freq_resp error in Polar "" " & ex.Message & " "" ")
        End Try
    End Sub

    ''' <summary>
    ''' Draws seven concentric half rings to the right of the centre, evenly spaced out to half of
    ''' height_. Each ring is labelled at its top with the level it represents.
    ''' </summary>
    Public Sub draw_circle_angle(ByVal plot_ As Graphics)
        Dim j, radius, ringStep As Integer
        Dim text As String
        Dim diameter As Single
        Dim startangle As Integer = 91
        Dim sweepangle As Integer = -182
        Dim pts As Point
        ' CInt rounds, so the outer ring's radius, 7*ringStep, can differ from height_/2 by a few
        ' pixels; height_ 280 gives 20-pixel steps.
        ringStep = CInt(height_ / 2.0 / 7.0)
        For j = 1 To 7
            radius = j * ringStep
            diameter = 2 * radius
            ' GDI+ measures angles clockwise from the +x axis, so starting at 91° and sweeping
            ' -182° draws the right half of the circle with 1° of overlap at each end.
            plot_.DrawArc(penThinBlack, XTrans_ - radius, YTrans_ - radius, diameter, diameter, startangle, sweepangle)
            ' Ring j represents j sevenths of the way from XMin_ to XMax_; -40 to 0 gives about
            ' -34.3 for the first ring, shown as "-34".
            text = Format(XMin_ + j * (XMax_ - XMin_) / 7.0, "#0")
            Dim textSize As Size = TextRenderer.MeasureText(text, font_)
            ' Right-aligns each label at x = 30.
            pts.X = 30 - textSize.Width
            pts.Y = YTrans_ - radius - textSize.Height / 2
            TextRenderer.DrawText(plot_, text, font_, pts, Color.Black)
        Next
    End Sub
    Public Sub draw_radial_angle(ByVal plot_ As Graphics)
        Dim angle As Single
        Dim SpokePen As Pen
        Dim pts As Point
        Dim xPt, yPt As Integer
        Dim XInner, YInner As Single
        Dim text As String
        Dim increment As Single = 15.0
        Dim spoke, YOffset As Integer
        Dim textSize As Size

        For spoke = 0 To 12
            ' Thirteen spokes at 15° steps from -90° (up) to 90° (down).
            angle = (spoke - 6) * increment
            ' Labels are negated because screen y grows downward, so the upward spoke reads 90.
            text = Format(-angle, "##0")
            YOffset = Round(Sin(angle * DEGREE_TO_RADIAN) * height_ / 2)
            xPt = Round(Cos(angle * DEGREE_TO_RADIAN) * height_ / 2)
            ' Spokes start at one eighth of the outer radius and end at 1.05 times it, so the
            ' centre stays clear.
            YInner = YOffset / 8 + YTrans_
            XInner = xPt / 8 + XTrans_
            yPt = Round(1.05 * YOffset + YTrans_)
            xPt = Round(1.05 * xPt + XTrans_)
            textSize = TextRenderer.MeasureText(text, font_)
            ' Every third spoke (every 45°) is solid and labelled; the rest are dotted.
            If spoke Mod 3 = 0 Then
                SpokePen = penThinBlack
                pts.X = xPt
                ' Labels on the upper half sit above the spoke's end and labels on the lower half
                ' sit below it, keeping text off the arcs.
                If angle <= 0.0 Then
                    pts.Y = yPt - textSize.Height
                Else
                    pts.Y = yPt
                End If
                TextRenderer.DrawText(plot_, text, font_, pts, Color.Black)
            Else
                SpokePen = PenThinDotGray
            End If
            plot_.DrawLine(SpokePen, XInner, YInner, xPt, yPt)
        Next
    End Sub
    Private Sub DrawDI(ByVal plot_ As Graphics)
        Dim PwrOffset As Single = 12
        Dim DIOffset As Single = 42
        Dim PtsDI(system_.NumLogPts - 1) As PointF
        Dim PtsPwr(system_.NumLogPts - 1) As PointF
        Dim i As Integer
        Try
            ' Equals width_/(NumLogPts-1) only while Xscale_ still matches the current width_ and
            ' decade range.
            Dim width As Single = (XMax_ - XMin_) * Xscale_ / (system_.NumLogPts - 1)
            For i = 0 To system_.NumLogPts - 1
                PtsDI(i).X = (XTrans_) + i * width
                PtsPwr(i).X = (XTrans_) + i * width
                ' DI and power reuse the response's YScale_ but are shifted by the fixed DIOffset
                ' and PwrOffset instead of YMax_.
                PtsDI(i).Y = 10.0 + (system_.PlotDataDI(i, Cursor_angle) - DIOffset) * YScale_
                PtsPwr(i).Y = 10.0 + (system_.PlotDataPwr(i) - PwrOffset) * YScale_
            Next
            ' Power is drawn before DI, so the white DI curve lies over the red power curve where
            ' they cross.
            plot_.DrawCurve(PenThickRed, PtsPwr)
            plot_.DrawCurve(PenThickWhite, PtsDI)

            'draw cursor
            Dim DI As Double = system_.PlotDataDI(Cursor_freq, Cursor_angle)
            Dim xPt As Single = width_ * Cursor_freq / (system_.NumLogPts - 1) + 30
            ' For example, DI 36 with YScale_ -7 gives y = 10 + (-6)(-7) = 52.
            Dim yPt As Single = 10.0 + (DI - DIOffset) * YScale_
            plot_.DrawEllipse(Pens.White, xPt - 3, yPt - 3, 6, 6)
        Catch
            MsgBox("draw_DI - oops, should not be here!")
        End Try
    End Sub

    Private Sub pbPlot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPlot.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The dialog is modal, so the map is refreshed only after it closes.
            diaPolarOptions.ShowDialog()
            PolarMap_.Refresh()
        Else
            ' The cursor moves only on the polar map and only for presses strictly inside the data
            ' area.
            If PlotType_ <> 0 Or e.X <= XTrans_ Or e.X >= width_ + XTrans_ Or e.Y >= height_ + 10 Or e.Y <= 10 Then Exit Sub
            PolarMap_.move_cursor(e.X, e.Y)
            pbPlot.Focus()
            Mouse_down = True
        End If
    End Sub

    Private Sub pbPlot_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPlot.MouseMove
        ' The bounds here are inclusive, unlike the press test, and there is no plot-type check
        ' because Mouse_down is set only on the map.
        If Mouse_down = False Or e.X < XTrans_ _
           Or e.X > XTrans_ + width_ _
           Or e.Y < 10 _
           Or e.Y > 10 + height_ Then Exit Sub
        PolarMap_.move_cursor(e.X, e.Y)
    End Sub

    Private Sub pbPlot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPlot.MouseUp
        Mouse_down = False
    End Sub

    Private Sub pbPlot_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbPlot.Resize
        ' Keeps the clip rectangle equal to the current client area.
        Bounds = pbPlot.ClientRectangle
    End Sub
End Class
