' Builds a measurement display from three ClsPolarPlots picture boxes and a legend box: a wide
' strip across the top, plots(0) below it on the left, plots(1) to its right, and the legend in
' the top-right corner. The constructor must call Initialize before it fills the legend, because
' Initialize is what creates LegendPicBox. The Resize handler then places every box and label from
' the control's size. move_cursor turns a pixel position on plots(0) into a frequency index and an
' angle row, writes readouts from system_ into the legend labels and repaints all three plots. The
' legend's Paint handler draws a colour scale using GetColor and level lines using GetLineType,
' and the shared ColorScheme and ScaleDb settings apply to every instance.
Imports System.Drawing.Drawing2D

Public Class ucPolarMap

    ''' <summary>
    ''' Three plots, each with PlotType equal to its index; plots(0) supplies the grid that
    ''' move_cursor and the layout use, and plots(2) supplies the height of the legend's colour
    ''' scale.
    ''' </summary>
    Private plots(2) As ClsPolarPlots
 
    ''' <summary>
    ''' Pen colours picked by GetLineType: semi-transparent blue (alpha 200), opaque black and
    ''' semi-transparent grey.
    ''' </summary>
    Public Shared GradColors() As Color = {Color.FromArgb(200, 0, 0, 255), _
                                                    Color.FromArgb(255, 0, 0, 0), _
                                                    Color.FromArgb(200, 150, 150, 150)}

    Private WithEvents LegendPicBox As PictureBox


    Private lblFreq As Label
    Private lblAngle As Label
    Private lblValue As Label
    Private lblValueDI As Label
    Private lblValuePwr As Label
    Public lblname As Label
    Private lblDate As Label
    Public WithEvents cmdFileSelect As Button

    Private Shared ScaleDb_ As Double
    ''' <summary>
    ''' Offset added only to the SPL readout in move_cursor; being Shared, one setting covers every
    ''' instance.
    ''' </summary>
    Public Shared Property ScaleDb() As Double
        Get
            ScaleDb = ScaleDb_
        End Get
        Set(ByVal Value As Double)
            ScaleDb_ = Value
        End Set
    End Property


    Private Shared ColorScheme_ As Integer
    ''' <summary>
    ''' Selects the branch in GetColor; only 0 and 1 have ramps, and any other value leaves all
    ''' channels at zero, giving opaque black.
    ''' </summary>
    Public Shared Property ColorScheme() As Integer
        Get
            ColorScheme = ColorScheme_
        End Get
        Set(ByVal Value As Integer)
            ColorScheme_ = Value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Initialize()
        ' These are created after Initialize because they are added to LegendPicBox, which does
        ' not exist until Initialize has run.
        lblFreq = New Label
        lblAngle = New Label
        lblValue = New Label
        lblValueDI = New Label
        lblValuePwr = New Label
        lblname = New Label
        lblDate = New Label
        cmdFileSelect = New Button
        ' Build First Column and Plot Controls
        ' Controls align at top and left
        LegendPicBox.Controls.Add(lblFreq)
        LegendPicBox.Controls.Add(lblAngle)
        LegendPicBox.Controls.Add(lblValue)
        LegendPicBox.Controls.Add(lblValueDI)
        LegendPicBox.Controls.Add(lblValuePwr)
        LegendPicBox.Controls.Add(lblname)
        LegendPicBox.Controls.Add(lblDate)
        LegendPicBox.Controls.Add(cmdFileSelect)
        ' Label to show title of system under measurement
        lblname.Text = "Select System"
        lblname.BringToFront()
    End Sub

    Public Sub Initialize()
        plots(0) = New ClsPolarPlots ' Zero=Levels
        plots(0).PlotType = 0
        plots(1) = New ClsPolarPlots ' One=Di
        plots(1).PlotType = 1
        plots(2) = New ClsPolarPlots ' Two=map
        plots(2).PlotType = 2
        ' Set dashed line or grid
        Dim DashValues(1) As Single
        ' Custom dash values are multiples of the pen width: a dash 0.3 wide and then a gap 1.0
        ' wide, set on the shared grid pen in ModPlotsMap.
        DashValues(0) = 0.3!
        DashValues(1) = 1.0!

        ModPlotsMap.PenThinDotGray.DashStyle = Drawing2D.DashStyle.Custom
        ModPlotsMap.PenThinDotGray.DashPattern = DashValues

        'Add the picture box to the form, set properties, and get the graphics
        With plots(2)
            .pbPlot = New PictureBox
            .pbPlot.BorderStyle = BorderStyle.Fixed3D
            Controls.Add(plots(2).pbPlot)
            ' The Graphics object is taken once, when the box is created, and kept in
            ' PlotGraphics.
            .PlotGraphics = .pbPlot.CreateGraphics
            .pbPlot.BackColor = Color.LightGray
        End With
        'Add the picture box to the form, set properties, and get the graphics
        With plots(0)
            .pbPlot = New PictureBox
            .pbPlot.BorderStyle = BorderStyle.Fixed3D
            Controls.Add(plots(0).pbPlot)
            .PlotGraphics = .pbPlot.CreateGraphics
            .pbPlot.BackColor = Color.LightGray
        End With
        'Add the picture box to the form, set properties, and get the graphics
        With plots(1)
            .pbPlot = New PictureBox
            .pbPlot.BorderStyle = BorderStyle.Fixed3D
            Controls.Add(plots(1).pbPlot)
            .PlotGraphics = .pbPlot.CreateGraphics
            .pbPlot.BackColor = Color.LightGray
        End With
        'Handled outside plot class
        ' LegendPicBox is created after the plots, so it is the last control added.
        LegendPicBox = New PictureBox
        Controls.Add(LegendPicBox)

    End Sub

    Public Sub move_cursor(ByVal x As Single, ByVal y As Single)
        With plots(0)
            ' x is offset by XTrans and scaled so the data width spans NumLogPts - 1 steps; y is
            ' offset by the 10 px top margin and the data height spans 2 * NumInterpAngles rows.
            ' Xloc and Yloc map the indices back to pixels with the fixed 30 px and 10 px margins.
            ' Example: XTrans 30, width 500, NumLogPts 101 and x 280 give Cursor_freq 50 and Xloc
            ' 280.
            Cursor_freq = (x - .XTrans) * (system_.NumLogPts - 1) / .width
            Cursor_angle = 2 * system_.NumInterpAngles * (y - 10) / .height
            Xloc = .width * Cursor_freq / (system_.NumLogPts - 1) + 30
            Yloc = (Cursor_angle / system_.NumInterpAngles / 2 * .height) + 10
        End With

        ' Three decades starting at 20 Hz: index 0 gives 2*10^1 = 20 Hz and index NumLogPts gives
        ' 20000 Hz; index 50 of 100 gives 2*10^2.5, shown as 632 Hz.
        lblFreq.Text = "Freq. = " & Format(2 * 10 ^ ((3 * Cursor_freq) / (system_.NumLogPts) + 1), "####") & " Hz."
        lblFreq.BringToFront()

        ' Row 0 reads 90°, row NumInterpAngles reads 0° and row 2 * NumInterpAngles reads -90°, so
        ' the middle row matches the YTrans that Resize sets for plots(0).
        lblAngle.Text = "Angle = " & Format((system_.NumInterpAngles - Cursor_angle) / system_.NumInterpAngles * 90, "##0") & "°"
        lblAngle.BringToFront()

        ' ScaleDb_ is added to this readout only; the DI and power values below are shown exactly
        ' as system_ returns them.
        lblValue.Text = "SPL (norm) = " & Format(system_.PlotDataSet(Cursor_freq, Cursor_angle) + ScaleDb_, "#0.0") & " dB"
        lblValue.BringToFront()

        lblValueDI.Text = "DI = " & Format(system_.PlotDataDI(Cursor_freq, Cursor_angle), "#0.0") & " dB"
        lblValueDI.BringToFront()

        ' Power depends on the frequency index alone.
        lblValuePwr.Text = "Power = " & Format(system_.PlotDataPwr(Cursor_freq), "#0.0") & " dB"
        lblValuePwr.BringToFront()

        lblname.BringToFront()

        ' Refresh makes each plot box repaint straight away, after the cursor values have changed.
        plots(0).pbPlot.Refresh()
        plots(2).pbPlot.Refresh()
        plots(1).pbPlot.Refresh()
    End Sub

    Private Sub LegendPicBox_Paint(ByVal sender As System.Object, ByVal plot_ As System.Windows.Forms.PaintEventArgs) Handles LegendPicBox.Paint
        Dim textLocation_ As New Point
        Dim ColorsInGradient(1) As Color
        Dim OneColorLevel_ As RectangleF
        Dim LinearGrad(1) As PointF

        Dim i, LevWidth_ As Integer
        Dim Levtext_ As String
        Dim LineLev_ As Double

        Dim pen_ As New Pen(Color.Black)

        Try
            ' The title label is reloaded from modMeasure.FileName on every repaint, so the
            ' "Select System" text lasts only until the legend is first painted.
            lblname.Text = modMeasure.FileName

            'Draw the color scale in the second column on the right
            OneColorLevel_.Width = 40
            ' h is the unit band height: two bands of h, NumColorLevels - 1 bands of 2h and a
            ' final 2h band add up to 2h(NumColorLevels + 1) = plots(2).height, so the column runs
            ' from y 10 to 10 + plots(2).height.
            OneColorLevel_.Height = plots(2).height / (NumColorLevels + 1) / 2
            OneColorLevel_.X = LegendPicBox.Width - 40 - 10
            OneColorLevel_.Y = 10

            LegendPicBox.BackColor = Color.LightGray
            LegendPicBox.BorderStyle = BorderStyle.Fixed3D

            ' Go around the levels and set color gradients
            ' At top do one gradient, at each level do one
            ' Do last one down to bottom of picture
            ColorsInGradient(0) = GetColor(3)
            ColorsInGradient(1) = GetColor(6)
            LinearGrad(0).X = OneColorLevel_.X
            LinearGrad(0).Y = OneColorLevel_.Y + OneColorLevel_.Height
            LinearGrad(1).X = LinearGrad(0).X
            LinearGrad(1).Y = OneColorLevel_.Y
            Dim colorGrad As New LinearGradientBrush(LinearGrad(0), LinearGrad(1), ColorsInGradient(0), ColorsInGradient(1))
            plot_.Graphics.FillRectangle(colorGrad, OneColorLevel_) ' Draw Rectangle
            colorGrad.Dispose()

            ' Do some setup for first full gradient
            OneColorLevel_.Y = OneColorLevel_.Y + OneColorLevel_.Height
            LinearGrad(1).Y = OneColorLevel_.Y
            LinearGrad(0).Y = OneColorLevel_.Y + OneColorLevel_.Height
            ColorsInGradient(0) = GetColor(ColorLevels(0))
            ColorsInGradient(1) = GetColor(3)
            colorGrad = New LinearGradientBrush(LinearGrad(0), LinearGrad(1), ColorsInGradient(0), ColorsInGradient(1))
            plot_.Graphics.FillRectangle(colorGrad, OneColorLevel_) ' Draw Rectangle
            colorGrad.Dispose()
            ' From here each band starts where the previous one ended and is twice as tall.
            LinearGrad(1).Y = LinearGrad(0).Y
            OneColorLevel_.Height = 2 * OneColorLevel_.Height

            For i = 0 To NumColorLevels - 2

                OneColorLevel_.Y = LinearGrad(1).Y    ' Set so next gradient begins where last ends
                ' Each band fades from ColorLevels(i) at its top to ColorLevels(i + 1) at its
                ' bottom; point 1 keeps the X set before the loop, so the gradient stays vertical.
                ColorsInGradient(0) = GetColor(ColorLevels(i))
                ColorsInGradient(1) = GetColor(ColorLevels(i + 1))
                LinearGrad(0) = OneColorLevel_.Location
                LinearGrad(1).Y = OneColorLevel_.Bottom
                colorGrad = New LinearGradientBrush(LinearGrad(0), LinearGrad(1), ColorsInGradient(0), ColorsInGradient(1))
                plot_.Graphics.FillRectangle(colorGrad, OneColorLevel_) ' Draw Rectangle
                colorGrad.Dispose()
            Next
            OneColorLevel_.Y = LinearGrad(1).Y
            LinearGrad(0) = OneColorLevel_.Location
            LinearGrad(1).Y = OneColorLevel_.Bottom
            ' The last band always fades from -30 dB to -36 dB, whatever ColorLevels holds.
            ColorsInGradient(0) = GetColor(-30)
            ColorsInGradient(1) = GetColor(-36)
            colorGrad = New LinearGradientBrush(LinearGrad(0), LinearGrad(1), ColorsInGradient(0), ColorsInGradient(1))
            plot_.Graphics.FillRectangle(colorGrad, OneColorLevel_) ' Draw Rectangle
            colorGrad.Dispose()
            ' Now draw lines for levels
            LinearGrad(0).X = LegendPicBox.Width - 10
            LinearGrad(1).X = LegendPicBox.Width - 40 - 20
            ' plscale_ is pixels per dB, chosen so the span from 6 dB down to ColorLevels(last) -
            ' 6 fills plots(2).height. Example: ColorLevels(last) = -30 gives height/42 per dB,
            ' which puts 6 dB at y 10 and -36 dB at y 10 + height.
            Dim plscale_ As Single = plots(2).height / (12 - ColorLevels(NumColorLevels - 1))
            For Each LineLev_ In LineLevels
                LinearGrad(0).Y = ((6 - LineLev_) * plscale_) + 10
                LinearGrad(1).Y = LinearGrad(0).Y
                ' GetLineType returns a new Pen on each call, so Using disposes it.
                Using LevelPen As Pen = GetLineType(LineLev_)
                    plot_.Graphics.DrawLine(LevelPen, LinearGrad(0), LinearGrad(1))
                End Using
                ' Only levels that divide by 3 get a number; it is drawn right-aligned to end at
                ' the line's left end, with its top 5 px above the line.
                If LineLev_ Mod 3 = 0 Then

                    textLocation_.y = CInt(LinearGrad(0).Y - 5)
                    Levtext_ = LineLev_
                    LevWidth_ = TextRenderer.MeasureText(Levtext_, font_).Width
                    textLocation_.x = CInt(LegendPicBox.Width - 40 - 20 - LevWidth_)
                    TextRenderer.DrawText(plot_.Graphics, Levtext_, font_, textLocation_, Color.Black)
                End If
            Next LineLev_
            ' Now do top line
            LinearGrad(0).Y = ((12 - ColorLevels(NumColorLevels - 1)) * plscale_) + 10
            LinearGrad(1).Y = LinearGrad(0).Y
            Using LevelPen As Pen = GetLineType(12 - ColorLevels(NumColorLevels - 1))
                plot_.Graphics.DrawLine(LevelPen, LinearGrad(0), LinearGrad(1))
            End Using
            Levtext_ = ColorLevels(NumColorLevels - 1) - 6
            LevWidth_ = TextRenderer.MeasureText(Levtext_, font_).Width
            textLocation_.x = CInt(LegendPicBox.Width - 40 - 20 - LevWidth_)
            textLocation_.y = CInt(LinearGrad(0).Y - 5)
            TextRenderer.DrawText(plot_.Graphics, Levtext_, font_, textLocation_, Color.Black)
            lblname.BringToFront()
        Catch Excpt As ApplicationException
            MsgBox(Excpt.Message)
        End Try
        pen_.Dispose()
    End Sub

    Private Sub ucPolarMap_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim ImgHeight_, MapHeight_, LeftWidth_ As Single
        Dim ThirdHeight_ As Single

        With plots(0)
            ' Split the window into thirds and leave space for DI plot in first third
            ThirdHeight_ = (Height + 30 - 4 + 20) / 3
            LeftWidth_ = CInt(Width - ThirdHeight_ - 4)
            ImgHeight_ = ThirdHeight_
            MapHeight_ = CInt(Height - ImgHeight_ - 4)
            .pbPlot.Location = New Point(0, CInt(ImgHeight_ + 4))
            .pbPlot.Size = New Size(CInt(LeftWidth_), CInt(MapHeight_))
            ' The data area starts 30 px from the left and 10 px from the top; YTrans is the 0° row.
            .width = .pbPlot.Width - 40
            .height = .pbPlot.Height - 40
            .YTrans = 10 + .height / 2

        End With
        With plots(2)
            .pbPlot.Location = New Point(0, 0)
            ' 30 px wider than plots(0), so the legend starts 4 px past the end of this strip.
            .pbPlot.Size = New Size(CInt(LeftWidth_ + 30), CInt(ImgHeight_))
            ' Same frequency axis as the map below; YTrans is the 0 dB line.
            .width = plots(0).width
            .height = .pbPlot.Height - 40
            ' Chosen so that YTrans + YMax * YScale equals 10, the same top margin the other plots
            ' use.
            .YTrans = 10 - .YMax * .YScale

        End With
        With plots(1)
            .pbPlot.Location = New Point(CInt(LeftWidth_ + 4), CInt(ImgHeight_ + 4))
            .pbPlot.Size = New Size(CInt(ThirdHeight_), CInt(MapHeight_))
            ' The half circle is centred at the left edge of the data area (YTrans) and must fit
            ' the width as well as the height.
            .height = Math.Min(.pbPlot.Height - 20, 2 * (.pbPlot.Width - 60))
            ' Example: a 200 x 350 box gives a height of min(330, 280) = 280 and a YTrans of 175.
            .YTrans = .pbPlot.Height / 2

        End With
        'Do Legend Picture Box
        LegendPicBox.Location = New Point(plots(2).pbPlot.Width + 4, 0)
        ' The legend is as tall as the top strip and takes the remaining width.
        LegendPicBox.Size = New Size(Width - plots(2).pbPlot.Width, plots(2).pbPlot.Height)


        ' Put labels showing cursor values at top
        lblFreq.Left = 4
        lblFreq.Top = 10
        ' The labels stop 120 px short of the legend's right edge, leaving room for the level
        ' numbers, the level lines and the colour column in the rightmost 60 px.
        lblFreq.Width = LegendPicBox.Width - 120
        lblFreq.BackColor = Color.LightGray

        lblAngle.Left = lblFreq.Left
        ' Each label is placed under the Bottom of the one before, so these assignments must run
        ' in this order.
        lblAngle.Top = lblFreq.Bottom
        lblAngle.Width = lblFreq.Width
        lblAngle.BackColor = Color.LightGray

        lblValue.Left = lblFreq.Left
        lblValue.Top = lblAngle.Bottom
        lblValue.Width = lblFreq.Width
        lblValue.BackColor = Color.LightGray

        lblValueDI.Left = lblFreq.Left
        lblValueDI.Top = lblValue.Bottom
        lblValueDI.Width = lblFreq.Width
        lblValueDI.BackColor = Color.LightGray

        lblValuePwr.Left = lblFreq.Left
        lblValuePwr.Top = lblValueDI.Bottom
        lblValuePwr.Width = lblFreq.Width
        lblValuePwr.BackColor = Color.LightGray

        lblname.Top = lblValuePwr.Bottom()
        lblname.Left = lblFreq.Left
        lblname.Width = lblFreq.Width
        lblname.BackColor = Color.LightGray
        lblname.Visible = True

        lblDate.Top = lblname.Bottom()
        lblDate.Left = lblFreq.Left
        ' Date.Today is turned into text using the current culture's date format.
        lblDate.Text = Date.Today

        cmdFileSelect.Text = "Select"
        cmdFileSelect.TextAlign = ContentAlignment.MiddleCenter
        cmdFileSelect.Left = lblFreq.Left
        cmdFileSelect.Top = lblDate.Bottom() + 4
        cmdFileSelect.Width = lblFreq.Width
        cmdFileSelect.BringToFront()

        LegendPicBox.Refresh()
        Me.Refresh()
    End Sub

    Private Sub cmdFileSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFileSelect.Click
        ' The file chosen here reaches the title label only through modMeasure.FileName, which is
        ' read the next time the legend is painted.
        system_.openExternalFile()
    End Sub

    ''' <summary>
    ''' Builds a new Pen for a level line by exact comparison with LineLevels entries. LineLevels(0)
    ''' gives a dashed line, LineLevels(4) a 2 px black line, LineLevels(1) a blue line, and every
    ''' other value a solid 1 px grey line. LineLevels needs at least five entries. The caller owns
    ''' the Pen and must dispose it.
    ''' </summary>
    Public Shared Function GetLineType(ByVal value_ As Double) As Pen
        Dim LineType_ As New Pen(Color.LightGray, 1)

        If value_ = LineLevels(0) Then
            LineType_.DashStyle = Drawing2D.DashStyle.Dash
        Else
            LineType_.DashStyle = Drawing2D.DashStyle.Solid
        End If
        If value_ = LineLevels(4) Then
            LineType_.Width = 2
        Else
            LineType_.Width = 1
        End If

        If value_ = LineLevels(1) Then
            LineType_.Color = GradColors(0)
        ElseIf value_ = LineLevels(4) Then
            LineType_.Color = GradColors(1)
        Else
            LineType_.Color = GradColors(2)
        End If
        Return LineType_
    End Function

    ''' <summary>
    ''' Maps a dB value to an opaque colour through piecewise linear ramps chosen by ColorScheme.
    ''' Color.FromArgb takes alpha, red, green and blue in that order, so BB_ fills the red channel
    ''' and RR_ the blue one. Any channel outside 0 to 255 makes FromArgb throw; the catch then
    ''' shows a message and returns the unset default Color.
    ''' </summary>
    Public Shared Function GetColor(ByVal value_dB As Double) As Color
        Dim GetColor_ As Color
        Dim RR_, GG_, BB_ As Integer
        Try
            Select Case ColorScheme
                'blue to green two layers
                Case 0
                    Dim tol_ As Single = -12
                    Select Case value_dB
                        ' BB_ stays at 255 while GG_ and RR_ fall from 255 at 3 dB to 0 at 6 dB;
                        ' above 6 dB they are clamped to 0.
                        Case Is > ColorLevels(0) + 3
                            BB_ = 255
                            GG_ = CInt(255 * (1 - (value_dB - 3) / 3))
                            If GG_ < 0 Then GG_ = 0
                            RR_ = CInt(255 * (1 - (value_dB - 3) / 3))
                            If RR_ < 0 Then RR_ = 0
                        Case Is > ColorLevels(0)
                            BB_ = 255
                            GG_ = 255
                            RR_ = CInt(value_dB / 3 * 255)
                            If RR_ > 255 Then RR_ = 255
                        Case Is > tol_
                            ' Ramps from 255 at 0 dB down to 0 at -12 dB; -6 dB gives 127.5, which
                            ' rounds to 128.
                            BB_ = CInt(255 * (tol_ - value_dB) / tol_)
                            GG_ = 255
                            RR_ = 0
                        Case Is > 2 * tol_
                            BB_ = 0
                            ' GG_ falls from 255 at -12 dB to 0 at -24 dB, while RR_ rises by the
                            ' same amount.
                            GG_ = CInt(255 * (2 * tol_ - value_dB) / tol_)
                            RR_ = 255 - GG_
                        Case Else
                            BB_ = 0
                            GG_ = 0
                            ' RR_ falls from 255 at -24 dB to 0 at -36 dB and is held at 0 below
                            ' that.
                            RR_ = CInt(255 * (-(3 * 12) - value_dB) / tol_)
                            If RR_ < 0 Then RR_ = 0
                    End Select

                    'blue to red three layers
                Case 1
                    Select Case value_dB
                        Case Is >= ColorLevels(2)
                            ' Slope of 85 per 6 dB: 0 dB gives BB_ 170 and GG_ 85, 6 dB gives 255
                            ' and 0, and -6 dB gives 85 and 170.
                            BB_ = CInt((85 * value_dB / 6) + 170)
                            GG_ = CInt((85 * value_dB / -6) + 85)
                            RR_ = 0
                        Case Is >= ColorLevels(5)
                            BB_ = 0
                            ' -12 dB gives GG_ 255 and RR_ 0, while -24 dB gives 85 and 170.
                            GG_ = CInt(85 * value_dB / 6 + 425)
                            RR_ = CInt(85 * value_dB / -6 - 170)
                        Case Else
                            BB_ = 0
                            GG_ = 0
                            ' Slope of 85 per 2 dB: -30 dB gives 255 and -36 dB gives 0, and lower
                            ' values are held at 0.
                            RR_ = CInt(85 * value_dB / 2 + 1530)
                            If RR_ < 0 Then RR_ = 0
                    End Select
            End Select
            GetColor_ = Color.FromArgb(255, BB_, GG_, RR_)
        Catch
            MsgBox("Bad color value")
        End Try
        Return GetColor_
    End Function

End Class
