Public Class TimeDataCls
#Region "Window Declarations"
    Structure Window
        Dim On_ As Boolean
        Dim Start As Single
        Dim StartSet As Boolean
        Dim End_ As Single
        Dim EndSet As Boolean

        ''' <summary>
        ''' Start is in ms, and the result is rounded to the nearest sample. For example, 2 ms at
        ''' 44100 Hz gives 88.2, which becomes sample 88.
        ''' </summary>
        Function intTimeStart() As Integer
            intTimeStart = Start * SampleRate_ / MilliSec
        End Function

        Function intTimeEnd() As Integer
            intTimeEnd = End_ * SampleRate_ / MilliSec
        End Function
    End Structure
#End Region
#Region "Impulse Variable Declarations"
    ''' <summary>
    ''' This field is Shared so that the Window structure can read it without an instance.
    ''' </summary>
    Private Shared SampleRate_ As Integer = 44100 ' Sample Rate in Hz
    Public Const MaxTimeSample As Integer = 5000 ' The max number of time samples in time data
    Public Const MaxAngleSample As Integer = 30 ' The max number of angles

    Private Width_ As Integer ' Actual Width of Plotting window
    Private Height_ As Integer ' Actual Height of Plotting window
    Private YMin_ As Single = 0 ' Lowest Y value plotted
    Private YMax_ As Single = 1 ' Max Y value plotted
    Private XMin_ As Single = -1 ' Lowest X value plotted
    Private XMax_ As Single = 10 ' Max X value plotted
    Private YScale_ As Single ' Used to scale the input data to the size of the plot
    Private Shared XScale_ As Single ' Used to scale the input to the size of the plot
    Private Shared XTrans_ As Integer = 40 ' Translate the X data to account for the width of Y axis
    Private YTrans_ As Integer = 20 ' Translate the Y data to account for top edge of the plot space
    Private XTicks_ As Integer ' Number of times on the X axis, made to be XMax+1
    Private YTicks_ As Integer = 12 ' Max number of ticks on Y-axis
    Private NumPlotPts_ As Integer = 300 ' Number of times to print
    Public plotGraphics As Graphics

    Private sample(MaxTimeSample) As Integer ' Array of sample times for each time sample
    Private sampleRateMS As Single = 44.1 ' sample rate per ms

    Private YRef_ As Double = 1 ' Reference Y value not scaled i.e. 20.0e-6 Pa
    Private YScaleValue_ As Single = 1 'Scaling value set by user for Y values
    Public TimeInputData(,) As Double ' Points to the measurement class and the Time Data
    Private CurNum_ As Integer ' Current number of time sample
    Private CurAngle_ As Integer = 0 ' Current Angle number, 0 to NumMeasAngles-1
    Public CursorX As Single = 0 ' "X" coordinate in milliseconds of the cursor 
    Private scale_ As Double ' Scale factor to put data into RIGHT units
    Private BlendWidth_ As Single = 2.0 ' Width in ms over which the end of the window is taped
    Private UseWindow_ As Boolean = False 'Indicates a window is to be used
    Private painted As Boolean
    Private plotting As Boolean = False
    Private SampleNums_ As Boolean
    Private name_ As String
    Private YLabel_ As String
    Private Xlabel_ As String
    Private menum_ As Integer
    Public win As Window
#End Region
#Region "Properties"
    Public WithEvents PicPlot_ As PictureBox
    Public Property XMax() As Single
        Get
            XMax = XMax_
        End Get
        Set(ByVal Value As Single)
            XMax_ = Value
            ' There is one tick per whole ms plus one, so XMax 10 gives 11 ticks.
            XTicks_ = CInt(XMax_) + 1
        End Set
    End Property
    Public Property XMin() As Single
        Get
            XMin = XMin_
        End Get
        Set(ByVal Value As Single)
            XMin_ = Value
        End Set
    End Property
    Public Property YMax() As Single
        Get
            YMax = YMax_
        End Get
        Set(ByVal Value As Single)
            YMax_ = Value
        End Set
    End Property
    Public Property YMin() As Single
        Get
            YMin = YMin_
        End Get
        Set(ByVal Value As Single)
            YMin_ = Value
        End Set
    End Property

    ' The properties below are currently used without mods ...

    Public Property NumPlotPts() As Integer
        Get
            NumPlotPts = NumPlotPts_
        End Get
        Set(ByVal Value As Integer)
            NumPlotPts_ = Value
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
    Public Property name() As String
        Get
            name = name_
        End Get
        Set(ByVal Value As String)
            name_ = Value
        End Set
    End Property
    Public Property YLabel() As String
        Get
            YLabel = YLabel_
        End Get
        Set(ByVal Value As String)
            YLabel_ = Value
        End Set
    End Property
    Public Property Xlabel() As String
        Get
            Xlabel = Xlabel_
        End Get
        Set(ByVal Value As String)
            Xlabel_ = Value
        End Set
    End Property
    Public Property YRef() As Double
        Get
            YRef = YRef_
        End Get
        Set(ByVal Value As Double)
            YRef_ = Value
        End Set
    End Property
    Public Property YScaleValue() As Single
        Get
            YScaleValue = YScaleValue_
        End Get
        Set(ByVal Value As Single)
            YScaleValue_ = Value
        End Set
    End Property
    Public Property CurNum() As Integer
        Get
            CurNum = CurNum_
        End Get
        Set(ByVal Value As Integer)
            ' Values above MaxTimeSample are ignored and the previous value is kept.
            If Value <= MaxTimeSample Then CurNum_ = Value
        End Set
    End Property

    Public Property CurAng() As Integer
        Get
            CurAng = CurAngle_
        End Get
        Set(ByVal Value As Integer)
            If Value < Measure_.NumMeasAngles Then CurAngle_ = Value
        End Set
    End Property
    Public ReadOnly Property Value() As Double
        Get
            If win.On_ Then
                ' With the window on, plotted time 0 is the window start, so the index is shifted
                ' by intTimeStart. CurNum_ plus that offset must stay within MaxTimeSample, or the
                ' array read throws.
                Value = TimeInputData(CurNum_ + win.intTimeStart, CurAngle_) * WindowData(CurNum_ + win.intTimeStart) * scale_
            Else
                Value = TimeInputData(CurNum_, CurAngle_) * scale_
            End If
        End Get

    End Property
    Public Property Scale() As Double
        Get
            Scale = scale_
        End Get
        Set(ByVal Value As Double)
            scale_ = Value
        End Set
    End Property
    Public Property BlendWidth() As Single
        Get
            BlendWidth = BlendWidth_
        End Get
        Set(ByVal Value As Single)
            BlendWidth_ = Value
            XMLData.Param(0).value = Value
        End Set
    End Property
    Public Property SampleRate() As Integer
        Get
            SampleRate = SampleRate_
        End Get
        Set(ByVal Value As Integer)
            SampleRate_ = Value
            ' For example, 48000 Hz gives 48 samples per ms.
            sampleRateMS = Value / MilliSec
        End Set
    End Property
    Public Property UseWindow() As Boolean
        Get
            UseWindow = UseWindow_
        End Get
        Set(ByVal Value As Boolean)
            UseWindow_ = Value
            painted = False
        End Set
    End Property
    Public Property SampleNums() As Boolean
        Get
            SampleNums = SampleNums_
        End Get
        Set(ByVal Value As Boolean)
            SampleNums_ = Value
        End Set
    End Property
#End Region
#Region "Time Data Methods"
    Function WindowData(ByVal current As Integer) As Double
        ' Generate the data for a Hann window taper
        Dim temp As Integer
        WindowData = 1
        If current < win.intTimeEnd - BlendWidth_ * sampleRateMS Then
            WindowData = 1
        ElseIf current > win.intTimeEnd + BlendWidth_ * sampleRateMS Then
            WindowData = 0
        Else
            temp = current - win.intTimeEnd + BlendWidth_ * sampleRateMS
            ' The taper is centred on intTimeEnd and spans BlendWidth either side. With 2 ms at
            ' 44.1 samples/ms, that is about 88 samples each side. temp runs from 0 (gain 1) to
            ' about 176 (gain 0), and the gain is 0.5 at intTimeEnd itself.
            WindowData = (Math.Cos(temp * Math.PI / (BlendWidth_ * sampleRateMS) / 2) + 1) / 2
        End If
    End Function

    Sub DrawImps(ByVal Plot_ As Graphics)
        Dim lastX, lastY As Single
        Dim nextX, nextY As Single
        Dim ImpPoints(), p As PointF
        Dim current As Integer
        Dim CurY As Single
        Dim cursorSize As Single = 3
        Dim window_incr As Single
        p = New PointF()

        ' The curve covers 0 to XMax ms at one point per sample. For example, 10 ms × 44.1 = 441
        ' points. This overwrites any value set through NumPlotPts.
        NumPlotPts_ = XMax_ * sampleRateMS
        ReDim ImpPoints(NumPlotPts_ - 1)
        Try
            ' scale the incoming X values to fit the window and
            '  store for plotting later
            Dim temp As Single
            ' This is pixels per sample. Example: 40 px/ms divided by 44.1 samples/ms is about
            ' 0.907 px per sample.
            temp = XScale_ / sampleRateMS
            ' Put the impulse response into appriopriate arrays for plotting
            For current = 0 To NumPlotPts_ - 1
                ' The field is set directly so that Value reads this sample, bypassing the range
                ' check in the CurNum setter.
                CurNum_ = current
                p.X = current * temp + XTrans_
                p.Y = (Value * YScale_) + YTrans_
                ImpPoints(current) = p
            Next
            Plot_.DrawCurve(PenThickBlack, ImpPoints)

            ' This goes through the property, so a cursor index above MaxTimeSample leaves CurNum_
            ' at the last plotted sample.
            CurNum = (CursorX * sampleRateMS)
            CurY = (Value - YMax_) * YScale_ + 20

            ' Update the cursor
            Plot_.DrawLine(pen_cursor, TimeToScreen(CursorX), Height_ + 20, TimeToScreen(CursorX), 20)
            Plot_.DrawEllipse(Pens.Black, TimeToScreen(CursorX) - cursorSize, CurY - cursorSize, 2 * cursorSize, 2 * cursorSize)

            If win.On_ Then
                ' Update the cursors corresponding to the end of the window
                Plot_.DrawLine(penCursorEnd, XTrans_, YTrans_, XTrans_, YScale_ + YTrans_)
                Plot_.DrawLine(penCursorEnd, XTrans_, (YScale_ + YTrans_), TimeToScreen(win.End_ - win.Start - BlendWidth), (YScale_ + YTrans_))

                'Draw a smooth transition of the window from max to 0
                lastX = TimeToScreen(win.End_ - win.Start - BlendWidth)
                lastY = (YScale_ + YTrans_)
                ' BlendWidth must not be zero, because a zero Step makes this loop run forever. A
                ' step of BlendWidth / 20 gives about 41 points across the taper.
                For window_incr = -BlendWidth To BlendWidth Step BlendWidth / 20
                    nextX = TimeToScreen(win.End_ - win.Start + window_incr)
                    nextY = WindowData(win.intTimeEnd + CInt(window_incr * sampleRateMS)) * YScale_ + YTrans_
                    Plot_.DrawLine(penCursorEnd, lastX, lastY, nextX, nextY)
                    lastX = nextX
                    lastY = nextY
                Next window_incr
            ElseIf win.EndSet Then
                Plot_.DrawLine(penCursorEnd, TimeToScreen(win.Start), YTrans_, TimeToScreen(win.Start), YScale_ + YTrans_)
                Plot_.DrawLine(penCursorEnd, TimeToScreen(win.Start), (YScale_ + YTrans_), TimeToScreen(win.End_ - BlendWidth), (YScale_ + YTrans_))

                'Draw a smooth transition of the window from max to 0
                lastX = TimeToScreen(win.End_ - BlendWidth)
                lastY = (YScale_ + YTrans_)
                For window_incr = -BlendWidth To BlendWidth Step BlendWidth / 20
                    nextX = TimeToScreen(win.End_ + window_incr)
                    nextY = WindowData(win.intTimeEnd + CInt(window_incr * sampleRateMS)) * YScale_ + YTrans_
                    Plot_.DrawLine(penCursorEnd, lastX, lastY, nextX, nextY)
                    lastX = nextX
                    lastY = nextY
                Next window_incr
            ElseIf win.StartSet Then
                Plot_.DrawLine(penCursorStart, TimeToScreen(win.Start), Height_ + 20, TimeToScreen(win.Start), 20)
            End If
            painted = True
        Catch
            MsgBox("Error in DrawImps in Plots")
        End Try
    End Sub
    Private Sub PicPlot__HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicPlot_.HandleCreated
        ' first must already hold the header value, so the file has to be loaded before this
        ' handle is created. Otherwise first is 0 and the cursor starts at zero; it never starts
        ' before sample 0, which neither Value nor the window can read.
        ' Example: first = 200 at 44.1 samples/ms gives 195 / 44.1 ≈ 4.42 ms.
        CursorX = Math.Max(first - 5, 0) / sampleRateMS
        CursorOn = True
        win.StartSet = True
        win.Start = CursorX
    End Sub
    Private Sub PicPlot__Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicPlot_.Paint
        YTrans_ = (Height_ / 2) + 0.5 + 20
        ' XTicks_ starts at 0 and only the XMax setter changes it, so XMax must be assigned before
        ' the first paint. Otherwise this division gives infinity and the conversion to Integer
        ' throws. With XMin -1 and XMax 10, one tick is Width_/11, which equals XScale_, so time 0
        ' lands one tick right of the plot's left edge.
        XTrans_ = (Width_ / XTicks_ + 0.5 + 40)
        ' The scale is negative because screen Y grows downward. YMax and YMin must differ.
        YScale_ = -Height_ / (YMax_ - YMin_)
        XScale_ = (Width_ / (XMax_ - XMin_))
        Dim r As Rectangle
        r.Location = New Point(40, 20)
        r.Size = New Size(Width_, Height_)
        e.Graphics.FillRectangle(Brushes.LightGray, r)
        e.Graphics.DrawRectangle(GridPenSolid, r)
        DrawTimeX(e.Graphics)
        DrawTimeY(e.Graphics)
        DrawImps(e.Graphics)
    End Sub
    Sub DrawTimeX(ByVal plot_ As Graphics)
        '----------------------------------------------------------------------
        ' Subroutine to plot the X axis ticks, numbers and label
        '----------------------------------------------------------------------
        With plot_
            Dim XTickCount As Integer
            Dim XIncr As Integer
            Dim XTickLoc As Integer
            Dim NumString As String
            Dim NumStringSize As Size
            Dim textpoint As New Point

            ' The increment is rounded to a whole number of ms. With XTicks_ = XMax + 1 and XMin
            ' -1, it is 1, so there is one labelled tick per ms.
            XIncr = (XMax_ - XMin) / XTicks_
            For XTickCount = 1 To XTicks_
                XTickLoc = (XTickCount * XIncr + XMin_) * XScale_ + XTrans_
                plot_.DrawLine(penThinBlack, XTickLoc, Height_ + 10 + 20, XTickLoc, 20)
                NumString = Format(XMin_ + XTickCount * XIncr, "#0")
                NumStringSize = TextRenderer.MeasureText(NumString, font_)
                textpoint.X = XTickLoc - NumStringSize.Width / 2
                textpoint.Y = (Height_ + 20 + 20)
                TextRenderer.DrawText(plot_, NumString, font_, textpoint, Color.Black)
            Next XTickCount
            NumString = Xlabel_
            textpoint.X = PicPlot_.Width / 5
            textpoint.Y = (Height_ + 20 + 10)
            TextRenderer.DrawText(plot_, NumString, font_, textpoint, Color.Black)
        End With
    End Sub

    Sub DrawTimeY(ByVal plot_ As Graphics)
        '----------------------------------------------------------------------
        ' Subroutine to plot the Y axis using numbers instead of words
        '----------------------------------------------------------------------
        Dim YTickCount As Integer
        Dim YLabelpt As Single
        Dim PlotY As Single
        Dim NumString As String
        Dim NumStringSize As Size
        Dim textpoint As New Point

        With plot_
            PenThinDotGray.DashStyle = Drawing2D.DashStyle.Dot
            YLabelpt = (YMax_ - YMin_) / YTicks_
            For YTickCount = 1 To YTicks_
                PlotY = ((YTickCount * YLabelpt) + YMin_) * YScale_ + YTrans_
                ' Even ticks get a solid line and a label, and odd ticks get a dotted line. With
                ' 12 ticks over -1 to 1, the labels fall every 1/3.
                If YTickCount Mod 2 = 0 Then
                    plot_.DrawLine(penThinBlack, 30, PlotY, PicPlot_.Width - 20, PlotY)
                    NumString = Format(YMin_ + YTickCount * YLabelpt, "0.0")
                    NumStringSize = TextRenderer.MeasureText(NumString, font_)
                    textpoint.X = 40 - NumStringSize.Width - 10
                    textpoint.Y = CInt(PlotY - NumStringSize.Height / 2)
                    TextRenderer.DrawText(plot_, NumString, font_, textpoint, Color.Black)
                Else
                    plot_.DrawLine(PenThinDotGray, 40, PlotY, PicPlot_.Width - 20, PlotY)
                End If
            Next YTickCount
        End With
    End Sub
#End Region
#Region "Coordinate Conversions"
    Function TimeToScreen(ByVal x As Single) As Single
        ' Convert the data to screen coordinates.
        'Convert cursor value in ms to screenpoint value
        TimeToScreen = (x * XScale_) + XTrans_
    End Function
#End Region
#Region "Resize & Mouse Events"
    Private Sub PicPlot__Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicPlot_.Resize
        ' The plot keeps a 40 px left margin and a 20 px right margin, and a 20 px top margin and
        ' a 40 px bottom margin.
        Width_ = PicPlot_.Width - 20 - 40
        Height_ = PicPlot_.Height - 20 - 40
    End Sub

    Private CursorOn As Boolean
    Private Sub PicPlot__MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseDown
        CursorOn = False
        If e.Button = MouseButtons.Left Then
            Dim mouse As Single
            ' This is the inverse of TimeToScreen only while XMin is -1 and XMax is a whole
            ' number. It assumes time 0 sits one XScale_ to the right of the plot edge at 40 px,
            ' which is where the Paint handler's XTrans_ puts it in that case.
            mouse = ((e.X - 40) / XScale_) + XMin_
            If mouse > XMax_ Or mouse < 0 Then Exit Sub
            CursorX = mouse
            CursorOn = True
            PicPlot_.Refresh()
        End If
    End Sub
    Private Sub PicPlot__MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseMove
        Dim mouse As Single
        ' Dragging only moves the cursor after a left click that landed inside 0 to XMax.
        If CursorOn Then
            mouse = ((e.X - 40) / XScale_) + XMin_
            If mouse > XMax_ Or mouse < 0 Then Exit Sub
            CursorX = mouse
            PicPlot_.Refresh()
        End If
    End Sub
    Private Sub PicPlot__MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseUp
        CursorOn = False
    End Sub
#End Region
#Region "Measurement File Handling"

    Public testFile As Boolean

    Private first As Integer

    Function open_data_file() As Boolean
        Dim i As Integer = 0
        Dim temp() As String
        Dim j As Integer
        AngleType = 0
        Try
            Using FileReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(filepath)
                With FileReader
                    .Delimiters = New String() {";", ":"}
                    .TextFieldType = FileIO.FieldType.Delimited

                    ' Read the header of the Holm file, check for errors and 
                    ' recover first value and sample rate, reads angles if they are there
                    temp = .ReadFields()
                    ' The header ends at the line that starts with "##". If the file ends first,
                    ' ReadFields returns Nothing, temp(0) throws, and the general handler rejects
                    ' the file.
                    While (InStr(temp(0), "##") <> 1)
                        If (Left(temp(0), 1) = "#") Then
                            If Left(temp(0), 7) = "# First" Then
                                ' Variable first indicates the location of the first non-zero
                                ' segment in a Holm txt file.
                                first = -CInt(temp(1)) ' Recover the starting location
                            ElseIf temp(0) = "# Samplerate" Then
                                If CInt(temp(1)) <> 0 Then
                                    ' The property also updates sampleRateMS, which the plotting
                                    ' code reads.
                                    SampleRate = CInt(temp(1)) ' Redefine the sample rate 
                                Else
                                    MsgBox("There is no samplerate specified in the header.")
                                    ' Leaving here returns False, so the caller asks for another
                                    ' file.
                                    Exit Function
                                End If
                            End If
                        Else
                            MsgBox("This is not a properly formatted Holm File, no header.")
                            Exit Function
                        End If
                        temp = .ReadFields()
                    End While

                    ' Figure out the number of measurement angles used
                    Select Case temp.Count
                        ' Files with 15 or 19 columns are taken to hold 14 angles, and readangles
                        ' is not filled for them. AngleType stays 0.
                        Case 15, 19
                            Measure_.NumMeasAngles = 14
                        Case Else
                            For Each s As String In temp
                                If i <> 0 Then
                                    Dim begin As Integer = InStr(s, "(") + 1
                                    Dim cut As Integer = InStr(s, ")")
                                    ' For a title such as "Amp (30)", this takes "30". A title
                                    ' without "(" or ")" makes the Mid length negative, which
                                    ' throws and ends the load through the general handler.
                                    Dim ch As String = Mid(s, begin, cut - begin)
                                    If Not IsNumeric(ch) Then Exit For

                                    ReDim Preserve readangles(i - 1)
                                    readangles(i - 1) = CInt(ch)
                                    i = i + 1
                                Else
                                    i = 1
                                End If
                            Next
                            ' Set parameters for ChangeAngleTime element and 
                            ' use the readangles information
                            Measure_.NumMeasAngles = i - 1
                            clsMain.ChangeAngleTime.Maximum = Measure_.NumMeasAngles - 1
                            AngleType = 1
                    End Select

                    ' Recover the data into arrays for each of the measurement angles.
                    ReDim TimeInputData(MaxTimeSample, Measure_.NumMeasAngles - 1)
                    j = 0
                    ' At most MaxTimeSample + 1 rows are read, which is 5001.
                    While j <= MaxTimeSample
                        temp = .ReadFields()

                        If temp Is Nothing Then Exit While
                        Dim columncount As Integer = 0
                        Dim datapoint As Double
                        For Each point As String In temp
                            datapoint = point
                            If columncount = 0 Then ' The time stamp
                                sample(j) = datapoint
                                If j > 0 Then
                                    ' Time stamps must rise by exactly 1 per row. A gap is
                                    ' reported, but reading continues.
                                    If sample(j) <> sample(j - 1) + 1 Then
                                        MsgBox("The Holm text file has an error at: " & j, , ToString)
                                    End If
                                End If
                            ElseIf columncount <= Measure_.NumMeasAngles Then ' The angles
                                Impulse.TimeInputData(j, columncount - 1) = datapoint
                            End If
                            columncount = columncount + 1
                        Next
                        j += 1
                    End While

                End With
            End Using
        Catch ex As IO.EndOfStreamException
            ' A short file still falls through to success = True, so the caller treats it as
            ' loaded. Any rows not read stay zero from the ReDim.
            MsgBox("Not enough data samples (<4096) in Holm file")
        Catch err As Exception
            MsgBox(err.Message, , ToString)
            ' Returning here leaves the result False, so Selectfile shows the dialog again.
            Exit Function
        End Try
        Return True
    End Function

    ' Selectfile: Displays a fileopen dialog and reads incoming .txt placed
    '  into parallel arrays and sets a few other parameters
    Function Selectfile() As String
        Try
            ' testFile is never reset here. Once a load succeeds, later calls skip the dialog and
            ' return the same path.
            Do While Not testFile
                Using dlg As New OpenFileDialog
                    ' End terminates the whole application, not just this dialog.
                    If dlg.ShowDialog() = Windows.Forms.DialogResult.Cancel Then End

                    filepath = dlg.FileName ' Set path of file, class, and system wide.
                    modMeasure.FileName = dlg.SafeFileName
                End Using
                testFile = open_data_file()
            Loop

            SetAngles() ' Sets the angles before scale is set

            Impulse.Scale = setScale()

        Catch ex As Exception
            MsgBox(ex.Message & " in FileData:SelectFile.")
        End Try

        Selectfile = filepath ' return the filepath
    End Function
    Function setScale() As Double
        Dim i As Integer
        Dim temp As Double = 0

        ' Only angle 0 and rows 0 to 4999 are searched for the peak.
        For i = 0 To 4999
            If Math.Abs(Impulse.TimeInputData(i, 0)) > temp Then temp = Math.Abs(Impulse.TimeInputData(i, 0))
        Next
        ' The peak of angle 0 becomes 1. For example, a peak of 0.25 gives a scale of 4. Other
        ' angles use the same factor and can exceed 1. An all-zero first column gives 1/0, which
        ' is infinity.
        Return 1 / temp
    End Function
#End Region
End Class
