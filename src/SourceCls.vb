' Draws a polar velocity pattern for the current frequency on a PictureBox, and copies several
' source parameters into fixed XMLData.Param slots whenever they are set. Paint waits for modal
' data, sizes dashed reference rings from the box height and sets PlotRadius. DrawVelocity then
' draws spokes whose length grows with Modal_.PolarVelocity times scale_, and a thick ring is
' drawn over them last.
Imports System.Math
Public Class SourceCls
    Public Velocity() As Double
    Public WithEvents Plot As PictureBox
    Public plot_ As Graphics
    Public lblfreq As Label
    Private XScale As Double = 1
    Private YScale As Double = 1
    ''' <summary>
    ''' Set in Plot_Paint and read by DrawVelocity, so DrawVelocity before a paint uses 0.
    ''' </summary>
    Private PlotRadius As Double
    Private CurrentAngle_ As Integer
    Private Offset_ As Double
    Private SphereRadius_ As Double = 0.288
    Private SourceRadius_ As Double
    Private Resonance_ As Double = 80
    Private Q_ As Double = 0.8
    Private CurrentFreq_ As Integer
    ''' <summary>
    ''' Shared, so every instance sees the same value.
    ''' </summary>
    Private Shared SmoothType_ As Integer = 0
    Private TimeIncrement_ As Double = 0.01
    ''' <summary>
    ''' 0 until scale is set; then each spoke ends on the edge of the white disc and the pattern
    ''' stays hidden.
    ''' </summary>
    Private scale_ As Double

    Public Property SmoothType() As Integer
        Get
            Return SmoothType_
        End Get
        Set(ByVal Value As Integer)
            SmoothType_ = Value
            ' Field defaults, such as Resonance_ 80, reach their Param slots only once the
            ' property is set.
            XMLData.Param(2).value = Value
        End Set
    End Property
    Public Property offset() As Double
        Get
            Return Offset_
        End Get
        Set(ByVal Value As Double)
            Offset_ = Value
            XMLData.Param(10).value = CSng(Value)
        End Set
    End Property
    Public Property SphereRadius() As Double
        Get
            Return SphereRadius_
        End Get
        Set(ByVal value As Double)
            SphereRadius_ = value
            ' Param(5) holds the sphere volume divided by LITERS_TO_M3, which is litres if the
            ' radius is in metres. The default 0.288 gives about 100.1.
            XMLData.Param(5).value = CSng(4.0 / 3.0 * Math.PI * value ^ 3 / LITERS_TO_M3)
        End Set
    End Property
    Public Property SourceRadius() As Double
        Get
            Return SourceRadius_
        End Get
        Set(ByVal value As Double)
            SourceRadius_ = value
            XMLData.Param(6).value = CSng(value / CM_to_M)
        End Set
    End Property
    Public Property Resonance() As Double
        Get
            Return Resonance_
        End Get
        Set(ByVal value As Double)
            Resonance_ = value
            XMLData.Param(7).value = CSng(value)
        End Set
    End Property
    Public Property Q() As Double
        Get
            Return Q_
        End Get
        Set(ByVal value As Double)
            Q_ = value
            XMLData.Param(8).value = CSng(value)
        End Set
    End Property
    Public Property CurrentAngle() As Integer
        Get
            Return CurrentAngle_
        End Get
        Set(ByVal Value As Integer)
            CurrentAngle_ = Value
        End Set
    End Property
    Public Property CurrentFreq() As Integer
        Get
            Return CurrentFreq_
        End Get
        Set(ByVal Value As Integer)
            CurrentFreq_ = Value
        End Set
    End Property

    Public Property TimeIncrement() As Double
        Get
            Return TimeIncrement_
        End Get
        Set(ByVal value As Double)
            TimeIncrement_ = value
        End Set
    End Property

    Public Property scale() As Double 'in Db, convert to a mag scale for linear drawing
        Get
            Return 0
        End Get
        Set(ByVal value As Double)
            ' Takes decibels and stores the power ratio 10^(dB/10): 10 gives 10, -10 gives 0.1.
            scale_ = 10.0 ^ (value / 10)
        End Set
    End Property

    ''' <summary>
    ''' Each spoke runs from the centre to radius PlotRadius·(1 + scale_·velocity), e.g. PlotRadius
    ''' 100, scale_ 1, velocity 0.4 gives 140 pixels. Both centre coordinates use the box height.
    ''' </summary>
    Public Sub DrawVelocity(ByVal e As Graphics)
        Dim theta As Double
        Dim X, Y, CX, CY As Single
        Dim i As Integer
        CX = Plot.Height / 2
        CY = CX

        For i = 0 To MAX_ANGLE_POINT
            ' 2 degrees per step, so i = 90 is half a turn.
            theta = PI * i / 90
            X = (PlotRadius + scale_ * Modal_.PolarVelocity(CurrentFreq_, theta) * PlotRadius) * Cos(theta) + CX
            Y = (PlotRadius + scale_ * Modal_.PolarVelocity(CurrentFreq_, theta) * PlotRadius) * Sin(theta) + CY
            e.DrawLine(PenThickRed, CX, CY, X, Y)
        Next i
        ' The white disc covers each spoke's inner PlotRadius, leaving only the part due to
        ' velocity.
        e.FillEllipse(Brushes.White, CInt(CX - PlotRadius), CInt(CY - PlotRadius), CInt(2.0 * PlotRadius), CInt(2.0 * PlotRadius))
    End Sub

    Private Sub Plot_LoadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles Plot.LoadCompleted
        ' Lets the frequency track bar select indices 0 to LogMaxPts - 1.
        clsMain.TrackFreq.Maximum = LogMaxPts - 1
    End Sub

    Private Sub Plot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Plot.Paint
        If Modal_.modalData Is Nothing Then Exit Sub


        Dim temp As Single
        Dim Radius As Single
        Dim RingRect As RectangleF

        'find center of velocity pattern
        YScale = (Plot.Height / 2)
        XScale = YScale
        Radius = YScale

        RingRect.Width = Radius
        RingRect.Height = Radius
        temp = Plot.Height / 4
        RingRect.X = temp
        RingRect.Y = RingRect.X
        PlotRadius = RingRect.Width / 2

        PenThinDotGray.DashStyle = Drawing2D.DashStyle.DashDotDot
        For I As Single = 1.2 To 1.8 Step 0.2
            RingRect.Width = I * Radius
            RingRect.Height = RingRect.Width
            ' Centres each ring on (Height/2, Height/2): with Height 400 the I = 1.2 ring is 240
            ' wide at X = 80.
            RingRect.X = temp - (I - 1) * Radius / 2
            RingRect.Y = RingRect.X
            e.Graphics.DrawArc(PenThinDotGray, RingRect, 0, 360)

        Next


        DrawVelocity(e.Graphics)

        ' RingRect still holds the last ring from the loop, so the thick outline is redrawn over it
        ' and over the pattern.
        e.Graphics.DrawArc(PenThickBlack, RingRect, 0, 360)

    End Sub

End Class
