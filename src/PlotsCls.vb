' Draws a frequency-response chart into a PictureBox whose events it handles, with frequency along
' X in decades and magnitude or decibels along Y, one curve per angle index. Resize fixes the plot
' area size. Paint then picks the active Y range, derives the scales and offsets, and draws the X
' grid, Y grid, curves and border in that order. DrawFreqX, DrawFreqY and Draw_mag all read
' XScale_, YScale_ and YTrans_ as Paint last set them. Curve values come from GetValue, which
' reads system or modal data by PlotType and clamps them to the range. A left-button drag sets
' CursorX in the same decade units and repaints.
Imports System.Math
Public Class PlotsCls

    ''' <summary>
    ''' One pen per curve index, 0 to 13, built in PicPlot__HandleCreated; it stays empty until the
    ''' handle exists, so Draw_mag needs that event first.
    ''' </summary>
    Private LinePens() As Pen = {}
    ''' <summary>
    ''' Set by a resize of this instance's PictureBox.
    ''' </summary>
    Private Width_, Height_ As Integer
    Private Shared font_ As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    ''' <summary>
    ''' Log-mode Y range, in the units DB returns; the linear pair below applies when Log_ is False,
    ''' and Paint copies the active pair into YMin_ and YMax_.
    ''' </summary>
    Private LogYMin As Single = -40
    Private LogYMax As Single = 10
    Private LinYMin As Single = 0
    Private LinYMax As Single = 1
    Private DB_STEP As Integer = 5 'db  step

    ''' <summary>
    ''' Working Y range for the drawing methods and GetValue's clamp; only Paint refreshes it, so a
    ''' property change shows from the next repaint on.
    ''' </summary>
    Private YMin_ As Single = 0
    Private YMax_ As Single = 1, XMin_ As Single = 0
    Private XMax_ As Single = 10


    ''' <summary>
    ''' Pixels per Y unit and per X decade, recomputed on every Paint; YScale_ is negative because
    ''' screen Y grows downwards.
    ''' </summary>
    Private YScale_, XScale_ As Single

    ''' <summary>
    ''' Paint overwrites this default with one tick height plus the 20-pixel top margin.
    ''' </summary>
    Private YTrans_ As Integer = 20

    ''' <summary>
    ''' Also the left margin that Resize takes off the box width (40 of the 60 pixels).
    ''' </summary>
    Private XTrans_ As Integer = 40 'left side of plot

    Private XTicks_ As Integer
    Public WithEvents PicPlot_ As PictureBox
    Public plotGraphics As Graphics
    ''' <summary>
    ''' In X-axis decades, where decade X stands for frequency 2·10^X, so 2 marks 200.
    ''' </summary>
    Public CursorX As Single = 0
    Public CursorOn As Boolean
    Private BackgroundColor_ As Color
    Private GridColor_ As Color
    Private CursorColor_ As Color
    ''' <summary>
    ''' 0 selects system data and the first pen set, 1 modal data and the second.
    ''' </summary>
    Private PlotType_ As Integer
    Private Curves_ As Integer = 14
    Private Log_ As Boolean = False

    ''' <summary>
    ''' Paint resets this to 7 on every repaint, so a value set through Yticks lasts only until
    ''' then.
    ''' </summary>
    Private YTicks_ As Integer = 5

    Private name_ As String
    Private Logname_ As String
    Private YLabel_ As String
    Private LogYLabel_ As String
    Private Xlabel_ As String
    Private YRef_ As Double = 1
    Private YScaleValue_ As Single = 1
    Private OverlayScale_ As Single = 1S

    Public Property BackgroundColor() As Color
        Get
            Return BackgroundColor_
        End Get
        Set(ByVal Value As Color)
            BackgroundColor_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Updates the two grid pens used by DrawFreqX and DrawFreqY, which are not fields of this
    ''' class; the dash style is reapplied each time.
    ''' </summary>
    Public Property GridColor() As Color
        Get
            Return GridColor_
        End Get
        Set(ByVal Value As Color)
            GridColor_ = Value
            GridPenSolid.Color = GridColor_
            GridPenDash.Color = GridColor_
            GridPenDash.DashStyle = Drawing2D.DashStyle.Dash
        End Set
    End Property
    Public Property CursorColor() As Color
        Get
            Return CursorColor_
        End Get
        Set(ByVal Value As Color)
            CursorColor_ = Value
        End Set
    End Property
    Public Property PlotType() As Integer
        Get
            Return PlotType_
        End Get
        Set(ByVal Value As Integer)
            PlotType_ = Value
        End Set
    End Property
    Public Property XMax() As Single
        Get
            Return XMax_
        End Get
        Set(ByVal Value As Single)
            XMax_ = Value
        End Set
    End Property
    Public Property XMin() As Single
        Get
            Return XMin_
        End Get
        Set(ByVal Value As Single)
            XMin_ = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes the log or linear maximum according to Log_ at the moment of the call, so
    ''' set Log before setting the range meant for it.
    ''' </summary>
    Public Property YMax() As Single
        Get
            If Log_ Then
                Return LogYMax
            Else
                Return LinYMax
            End If
        End Get
        Set(ByVal Value As Single)
            If Log_ Then
                LogYMax = Value
            Else
                LinYMax = Value
            End If
        End Set
    End Property

    Public Property YMin() As Single
        Get
            If Log_ Then
                Return LogYMin
            Else
                Return LinYMin
            End If
        End Get
        Set(ByVal Value As Single)
            If Log_ Then
                LogYMin = Value
            Else
                LinYMin = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 14 to match LinePens; zero or a negative value makes Draw_mag draw nothing.
    ''' </summary>
    Public Property Curves() As Integer
        Get
            Return Curves_
        End Get
        Set(ByVal Value As Integer)
            If Value > 14 Then
                Curves_ = 14
            Else
                Curves_ = Value
            End If
        End Set
    End Property

    Public Property Log() As Boolean
        Get
            Return Log_
        End Get
        Set(ByVal Value As Boolean)
            Log_ = Value
        End Set
    End Property

    Public Property Yticks() As Integer
        Get
            Return YTicks_
        End Get
        Set(ByVal Value As Integer)
            YTicks_ = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps separate text for log and linear mode, chosen by Log_ at call time, as YLabel does.
    ''' </summary>
    Public Property name() As String
        Get
            If Log_ Then
                Return Logname_
            Else
                Return name_
            End If
        End Get
        Set(ByVal Value As String)
            If Log_ Then
                Logname_ = Value
            Else
                name_ = Value
            End If
        End Set
    End Property

    Public Property YLabel() As String
        Get
            If Log_ Then
                Return LogYLabel_
            Else
                Return YLabel_
            End If
        End Get
        Set(ByVal Value As String)
            If Log_ Then
                LogYLabel_ = Value
            Else
                YLabel_ = Value
            End If
        End Set
    End Property

    Public Property Xlabel() As String
        Get
            Return Xlabel_
        End Get
        Set(ByVal Value As String)
            Xlabel_ = Value
        End Set
    End Property

    Public Property YRef() As Double
        Get
            Return YRef_
        End Get
        Set(ByVal Value As Double)
            YRef_ = Value
        End Set
    End Property
    Public Property YScaleValue() As Single
        Get
            Return YScaleValue_
        End Get
        Set(ByVal Value As Single)
            YScaleValue_ = Value
        End Set
    End Property
    Public Property OverlayScale() As Single
        Get
            Return OverlayScale_
        End Get
        Set(ByVal Value As Single)
            OverlayScale_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Draws a solid line and label at each whole decade from XMin_, decade X labelled 2·10^X, then
    ''' dashed lines at 3 to 10 times 10^X. Example X = 1: solid line "20.0", dashed at 30 through
    ''' 100; X = 3 gives 2000, shown as "2.0 k".
    ''' </summary>
    Public Sub DrawFreqX(ByVal Plot_ As Graphics)
        Dim X, dfreq, xpos As Single
        Dim fr As Double
        Dim label_ As String
        Dim s As Size
        Dim p As Point

        For X = XMin_ To XMax_
            xpos = (X - XMin_) * XScale_ + XTrans_
            ' Starts 10 pixels below the plot bottom (box height minus 40) so the line reaches the
            ' label row.
            Plot_.DrawLine(GridPenSolid, xpos, PicPlot_.Height - 40 + 10, xpos, 20)
            fr = 2 * 10 ^ X
            If fr > 1000 Then
                label_ = Format(fr / 1000, "##.0") & " k"
            Else
                label_ = Format(fr, "##.0")
            End If
            s = TextRenderer.MeasureText(label_, font_)
            p.X = xpos - s.Width / 2
            p.Y = PicPlot_.Height - 40 + 20
            TextRenderer.DrawText(Plot_, label_, font_, p, Color.Black)
            For dfreq = 3 To 10
                ' Adding log10(dfreq/2) to the decade turns 2·10^X into dfreq·10^X.
                xpos = CSng(X - XMin_ + Log10(dfreq / 2)) * XScale_ + XTrans_
                Plot_.DrawLine(GridPenDash, xpos, PicPlot_.Height - 40, xpos, 20)
            Next
        Next

        ' The X-axis title sits a third of the box width in, on the tick-label row.
        p.X = PicPlot_.Width / 3
        p.Y = PicPlot_.Height - 40 + 20
        TextRenderer.DrawText(Plot_, Xlabel_, font_, p, Color.Black)
    End Sub
    ''' <summary>
    ''' Draws YTicks_ lines and labels from YMin_ upwards; YMax_ gets no line here because Paint's
    ''' border covers it. Example: Height_ 350 and 7 ticks give step·YScale_ = -50 and YTrans_ 70,
    ''' so i = 0 lands at 370 (plot bottom) and i = 6 at 70.
    ''' </summary>
    Public Sub DrawFreqY(ByVal plot_ As Graphics)

        Dim i As Integer
        Dim label_ As String
        Dim s As Size
        Dim p As Point
        Dim step_, yt As Single

        step_ = (YMax_ - YMin_) / YTicks_
        For i = 0 To YTicks_ - 1

            ' (i - YTicks_ + 1) counts ticks down from the top one, so i = YTicks_ - 1 gives
            ' exactly YTrans_.
            yt = (i - YTicks_ + 1) * step_ * YScale_ + YTrans_

            plot_.DrawLine(GridPenSolid, XTrans_ - 10, yt, PicPlot_.Width - 20, yt)

            ' Implicit conversion gives labels full precision; the default -40 to 10 range over 7
            ' ticks steps by about 7.14.
            label_ = i * step_ + YMin_
            s = TextRenderer.MeasureText(label_, font_)
            ' Right-aligns the label 10 pixels left of the plot edge, centred vertically on its
            ' line.
            p.X = XTrans_ - s.Width - 10
            p.Y = yt - s.Height / 2
            TextRenderer.DrawText(plot_, label_, font_, p, Color.Black)

        Next i

    End Sub
    ''' <summary>
    ''' Draws Curves_ curves through NumLogPts points each, X from Log10(Freqs(i)/2) to match
    ''' DrawFreqX's decades, Y from GetValue. Any exception, such as a missing pen, shows in a
    ''' message box and stops the remaining curves.
    ''' </summary>
    Public Sub Draw_mag(ByVal plot_ As Graphics)
        Dim k As Integer
        Dim i As Integer
        Dim Pts(ModPlotsMap.system_.NumLogPts - 1) As PointF

        Try
            For k = 0 To Curves_ - 1

                For i = 0 To ModPlotsMap.system_.NumLogPts - 1
                    Pts(i).X = XScale_ * (Log10(ModNumerical.Freqs(i) / 2) - XMin_) + XTrans_
                    ' The same Y mapping as DrawFreqY's grid and labels.
                    Pts(i).Y = YScale_ * (GetValue(i, k) - YMax_ + (YMax_ - YMin_) / YTicks_) + YTrans_
                Next

                plot_.DrawCurve(LinePens(k), Pts)
            Next

        Catch Ex As Exception
            MsgBox("Error:" & Ex.Message, 0, ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds all 14 pens once, from the PlotType in force when the handle is created; a later
    ''' PlotType change does not rebuild them. Type 0 draws the first four curves thicker, type 1
    ''' the first five.
    ''' </summary>
    Private Sub PicPlot__HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicPlot_.HandleCreated
        ReDim LinePens(13)
        If PlotType = 0 Then
            LinePens(0) = New Pen(Color.FromArgb(&HFF, &H0, &H0, &H0), 1.5)
            LinePens(1) = New Pen(Color.FromArgb(&HFF, &HFF, &HFF, &H3C), 1.5)
            LinePens(2) = New Pen(Color.FromArgb(&HFF, &HFF, &HFF, &H78), 1.5)
            LinePens(3) = New Pen(Color.FromArgb(&HFF, &HFF, &HFF, &HB4), 2)
            LinePens(4) = New Pen(Color.FromArgb(&HFF, &HFF, &HB4, &HFF), 1)
            LinePens(5) = New Pen(Color.FromArgb(&HFF, &HFF, &H78, &HFF), 1)
            LinePens(6) = New Pen(Color.FromArgb(&HFF, &HFF, &H3C, &HFF), 1)
            LinePens(7) = New Pen(Color.FromArgb(&HFF, &HFF, &H0, &HFF), 1)
            LinePens(8) = New Pen(Color.FromArgb(&HFF, &HB4, &H0, &HFF), 1)
            LinePens(9) = New Pen(Color.FromArgb(&HFF, &H78, &H0, &HFF), 1)
            LinePens(10) = New Pen(Color.FromArgb(&HFF, &H3C, &H0, &HFF), 1)
            LinePens(11) = New Pen(Color.FromArgb(&HFF, &H0, &H0, &HFF), 1)
            LinePens(12) = New Pen(Color.FromArgb(&HFF, &H0, &H0, &HC8), 1)
            LinePens(13) = New Pen(Color.FromArgb(&HFF, &H0, &H0, &H78), 1)

        ElseIf PlotType = 1 Then
            LinePens(0) = New Pen(Color.FromArgb(&HFF, &HFF, &H0, &H0), 2)
            LinePens(1) = New Pen(Color.FromArgb(&HFF, &H0, &H0, &HFF), 2)
            LinePens(2) = New Pen(Color.FromArgb(&HFF, &H0, &HFF, &H78), 2)
            LinePens(3) = New Pen(Color.FromArgb(&HFF, &HC8, &HC8, &H0), 2)
            LinePens(4) = New Pen(Color.FromArgb(&HFF, &H0, &HFF, &HFF), 2)
            LinePens(5) = New Pen(Color.FromArgb(&HFF, &HFF, &H0, &HFF), 1)
            LinePens(6) = New Pen(Color.FromArgb(&HFF, &HFF, &H7D, &HFF), 1)
            LinePens(7) = New Pen(Color.FromArgb(&HFF, &H7D, &HFF, &HFF), 1)
            LinePens(8) = New Pen(Color.FromArgb(&HFF, &HFF, &HFF, &H7D), 1)
            LinePens(9) = New Pen(Color.FromArgb(&HFF, &H7D, &H7D, &HFF), 1)
            LinePens(10) = New Pen(Color.FromArgb(&HFF, &H7D, &HFF, &H7D), 1)
            LinePens(11) = New Pen(Color.FromArgb(&HFF, &HFF, &H7D, &H7D), 1)
            LinePens(12) = New Pen(Color.FromArgb(&HFF, &H0, &H7D, &H7D), 1)
            LinePens(13) = New Pen(Color.FromArgb(&HFF, &H0, &H32, &H32), 1)

        End If

    End Sub
    ''' <summary>
    ''' A left click starts a cursor drag that MouseMove follows until MouseUp clears CursorOn.
    ''' </summary>
    Private Sub PicPlot__MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseDown
        Dim X As Single
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Inverse of the X mapping, giving decades. Clicks right of XMax_ or left of XMin_ are
            ' ignored.
            X = (e.X - XTrans_) / XScale_ + XMin_
            If X > XMax_ Or X < XMin_ Then Exit Sub
            CursorX = X
            CursorOn = True
            PicPlot_.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Moves the cursor only during a drag; positions outside XMin_ to XMax_ are dropped, leaving
    ''' the cursor at its last valid place.
    ''' </summary>
    Private Sub PicPlot__MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseMove
        Dim X As Single

        If CursorOn Then

            X = (e.X - XTrans_) / XScale_ + XMin_
            If X > XMax_ Or X < XMin_ Then Exit Sub

            CursorX = X
            PicPlot_.Refresh()
        End If
    End Sub
    Private Sub PicPlot__MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicPlot_.MouseUp
        CursorOn = False
    End Sub

    ''' <summary>
    ''' Order matters: range, scales and YTrans_ must be set before the three drawing calls, and the
    ''' border goes last over the grid. Nothing is drawn until Modal_.modalData exists, even for
    ''' system plots.
    ''' </summary>
    Private Sub PicPlot__Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicPlot_.Paint
        If Modal_.modalData Is Nothing Then Exit Sub

        If Log_ Then
            YMax_ = LogYMax
            YMin_ = LogYMin
        Else
            YMax_ = LinYMax
            YMin_ = LinYMin
        End If


        ' Example: Width_ 500 over XMin_ 0 to XMax_ 10 gives 50 pixels per decade. Equal limits
        ' give a non-finite Single scale, not an exception.
        YScale_ = -(Height_) / (YMax_ - YMin_)
        XScale_ = (Width_) / (XMax_ - XMin_)

        'the plot rectangle
        Dim PlotRect As Rectangle
        PlotRect.Location = New Point(XTrans_, 20)
        PlotRect.Size = New Size(Width_, Height_)

        e.Graphics.FillRectangle(Brushes.LightGray, PlotRect)

        YTicks_ = 7

        ' One tick height rounded to whole pixels plus the top margin, so the value YMax_ lands
        ' near y = 20, the top of PlotRect.
        YTrans_ = CInt(Height_ / YTicks_ + 0.5) + 20

        DrawFreqX(e.Graphics)
        DrawFreqY(e.Graphics)
        Draw_mag(e.Graphics)
        e.Graphics.DrawRectangle(ModPlotsMap.GridPenSolid, PlotRect)


    End Sub

    ''' <summary>
    ''' Squared magnitude through DB in log mode (system data against YRef_, modal against
    ''' Modal_.LogRef), plain magnitude otherwise, then clamped to YMin_..YMax_ as Paint last set
    ''' them.
    ''' </summary>
    Public Function GetValue(ByVal Ifreq As Integer, ByVal iangle As Integer) As Double

        GetValue = 0
        Dim p As Double

        Select Case PlotType_
            Case 0 'system
                If Log_ Then
                    ' The angle column here comes from clsMain.ChangeAngleTime.Value, not from
                    ' iangle.
                    p = ModPlotsMap.system_.LogData(Ifreq, CInt(clsMain.ChangeAngleTime.Value)).magsq
                    GetValue = DB(p, YRef_)

                Else
                    GetValue = (ModPlotsMap.system_.LogData(Ifreq, iangle).mag)
                End If
            Case 1 ' modal
                If Log_ Then
                    p = Modal_.modalData(Ifreq, iangle).magsq

                    GetValue = DB(p, Modal_.LogRef)
                Else

                    GetValue = (Modal_.modalData(Ifreq, iangle).mag)
                End If
        End Select

        ' The clamp keeps every curve vertically inside the plot rectangle.
        If GetValue < YMin_ Then GetValue = YMin_
        If GetValue > YMax_ Then GetValue = YMax_

    End Function

    ''' <summary>
    ''' Leaves 40 pixels left and bottom for labels and 20 top and right; Paint builds PlotRect and
    ''' both scales from these sizes.
    ''' </summary>
    Private Sub PicPlot__Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicPlot_.Resize

        Width_ = PicPlot_.Width - 20 - 40
        Height_ = PicPlot_.Height - 20 - 40

    End Sub
End Class
