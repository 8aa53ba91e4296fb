' Holds the global measurement objects, declares the native MeasCalcs.dll routines, and prepares
' the plots and the angle and frequency grids. Setup_plots creates a PictureBox for the impulse,
' spectral, mode and source views, adds each to its container on clsMain and caches a Graphics
' from it, so Impulse, Plots, source_ and PolarMap_ must already exist when it runs. SetAngles
' then builds the measurement angle table in radians and fills Freqs with a log grid from 20 to
' 20000; it needs Measure_ and system_ set, and readangles filled when AngleType is Lin.
Option Strict On

Module modMeasure

    Public source_ As SourceCls
    Public Impulse As TimeDataCls
    Public Measure_ As clsMeasure
    Public Modal_ As clsModal
    ''' <summary>
    ''' Upper bound 1 gives two plots: index 0 is configured as the spectral plot and index 1 as the
    ''' radiation-mode plot.
    ''' </summary>
    Public Plots(1) As PlotsCls

    Public angles() As Double
    Public readangles() As Integer

    Public SmoothType_() As String = {"1/3 Octave", "1/6 Octave", "1/12 Octave", "CB Zwicker", "CB Moore", "Narrow"}
    Public filepath, FileName As String
    Public AngleType As Integer

    Public penCursorEnd As New Pen(Color.Blue, 2)
    Public penCursorStart As New Pen(Color.Green, 2)

    Public Enum AngleTypes
        InvCos = 0
        Lin = 1
    End Enum

    Public Enum PlotTypes
        Frequency = 0
        modal = 1
        Time = 2
    End Enum

    ''' <summary>
    ''' Complex arguments are passed ByRef, handing the native code the address of a Real/Imag pair,
    ''' and Double arrays are passed as pointers to their first element. SetLastError lets callers
    ''' read the native error code through Marshal.GetLastWin32Error.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="CalSpatial", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Sub CalSpatial(ByRef DataIn As Complex, ByVal AngleIn() As Double, ByVal Anglenum As Integer, _
     ByVal Freqs() As Double, ByVal FreqNum As Integer, ByRef Data As Complex, ByVal NumCoef As Integer, _
     ByVal aradius As Double, ByVal katrans As Double, ByVal LFgain As Double, ByVal p10 As Double, _
     ByVal dist As Double, ByVal afreq As Double, ByVal aQ As Double, ByVal avalue As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="CalPolar", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Function CalPolar(ByRef DataIn As Complex, ByVal NumCoef As Integer, _
    ByVal angl As Double, ByVal freq As Double, ByVal farnum As Double, _
    ByVal Velnum As Double) As Complex

    End Function
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="CalVelocity", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Function CalVelocity(ByRef DataIn As Complex, ByVal NumCoef As Integer, _
    ByVal angl As Double, ByVal freq As Double, ByVal MeasRad As Double) As Complex

    End Function
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="CalPower", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Function CalPower(ByRef DataIn As Complex, ByVal NumCoef As Integer, _
    ByVal freq As Double, ByVal farnum As Double) As Double

    End Function
    ''' <summary>
    ''' The Double array is blittable and pinned for the call, so values the native code writes into
    ''' it are visible afterwards; NumPts_ is ByRef, so the native side can change it as well.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="FFT", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Sub FFT(ByVal Measure_pt() As Double, ByRef NumPts_ As Integer)

    End Sub
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="LinToLog", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Sub LinToLog(ByRef Data_in As Complex, ByVal X_in As Double, _
    ByVal numpts_ As Integer, ByRef DataOut As Complex, _
    ByVal NumLogPts As Integer, ByRef afreq As Double)

    End Sub
    <System.Runtime.InteropServices.DllImport("MeasCalcs.dll", EntryPoint:="Smooth", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Sub Smooth(ByRef Data_in As Double, ByVal Freqs() As Double, _
    ByVal numpts_ As Integer, ByVal atype As Integer)

    End Sub

    Sub Setup_plots()
        ' GDI+ dash pattern entries are multiples of the pen width, giving short dashes separated
        ' by longer gaps.
        Dim g_pattern() As Single = {0.3F, 1.0F}
        PenThinDotGray.DashStyle = Drawing2D.DashStyle.Custom
        PenThinDotGray.DashPattern = g_pattern
        With Impulse
            .name = "Time signal"
            .YLabel = "Amp"
            .Xlabel = "Time (ms)"
            ' The time plot spans -1 to 10 on the x axis with amplitude limits of ±1.5.
            .YMax = 1.5
            .YMin = -1.5
            .PicPlot_ = New System.Windows.Forms.PictureBox
            .PicPlot_.Dock = DockStyle.Fill
            .PicPlot_.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            clsMain.Time.Controls.Add(Impulse.PicPlot_)
            ' The cached Graphics draws onto this PictureBox directly; what is drawn through it is
            ' not kept when the control repaints itself.
            .plotGraphics = .PicPlot_.CreateGraphics()
            .XMax = 10
            .XMin = -1
        End With

        With Plots(0)
            .PlotType = 0
            .name = "Spectral signal"
            .YLabel = "amplitude"
            .PicPlot_ = New System.Windows.Forms.PictureBox
            .PicPlot_.Dock = DockStyle.Fill
            .PicPlot_.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            clsMain.Frequency.Controls.Add(Plots(0).PicPlot_)
            .plotGraphics = .PicPlot_.CreateGraphics()
            .XMax = 4
            .Xmin = 1
            ' The spectral plot draws a single curve, while the mode plot below is set for ten.
            .Curves = 1
            .Log = True
            .YRef = 0.0002
            .YRef = 1#
            .YMax = ScaleTop
            .YMin = ScaleBot
        End With

        With Plots(1)
            .PlotType = 1
            .name = "Radiation modes"
            .YLabel = "amplitude"
            .PicPlot_ = New System.Windows.Forms.PictureBox
            .PicPlot_.Dock = DockStyle.Fill
            .PicPlot_.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            clsMain.Mode.Controls.Add(Plots(1).PicPlot_)
            .plotGraphics = .PicPlot_.CreateGraphics()
            .XMax = 4
            .XMin = 1
            .Curves = 10
            .Log = True
            .YRef = 1#
            .YMax = ScaleTop
            .YMin = ScaleBot
        End With

        With source_
            .Plot = New PictureBox
            clsMain.Source.Controls.Add(source_.Plot)
            .plot_ = .Plot.CreateGraphics()

            .Plot.Top = clsMain.Source.Top
            .Plot.Left = clsMain.Source.Left
            ' The source picture is square: its height is the container's client height less 73,
            ' and the width is set equal to that height.
            .Plot.Height = clsMain.Source.ClientSize.Height - 73
            .Plot.Width = .Plot.Height
            .Plot.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        End With

        ' PolarMap_ must already hold a ucPolarMap instance; this line only adds it to the
        ' container.
        clsMain.Polar.Controls.Add(PolarMap_)

    End Sub
    Sub SetAngles()

        Dim anglenum As Integer
        Dim FreqIndex As Integer
        ' Sized from Measure_.NumMeasAngles, so that count must be set before calling.
        ReDim angles(Measure_.NumMeasAngles - 1)

        ' The fixed table writes indices 0 to 13, so this branch needs NumMeasAngles of at least
        ' 14; any further entries stay 0.
        If AngleType = AngleTypes.InvCos Then

            ' Fourteen angles from 0 to 180 degrees, 5 apart near 0 and widening to 30 near the
            ' end; 30 degrees becomes about 0.5236 rad.
            angles(0) = 0
            angles(1) = DEGREE_TO_RADIAN * 5
            angles(2) = DEGREE_TO_RADIAN * 10
            angles(3) = DEGREE_TO_RADIAN * 15
            angles(4) = DEGREE_TO_RADIAN * 20
            angles(5) = DEGREE_TO_RADIAN * 30
            angles(6) = DEGREE_TO_RADIAN * 40
            angles(7) = DEGREE_TO_RADIAN * 50
            angles(8) = DEGREE_TO_RADIAN * 60
            angles(9) = DEGREE_TO_RADIAN * 80
            angles(10) = DEGREE_TO_RADIAN * 100
            angles(11) = DEGREE_TO_RADIAN * 120
            angles(12) = DEGREE_TO_RADIAN * 150
            angles(13) = DEGREE_TO_RADIAN * 180

        Else
            For anglenum = 0 To Measure_.NumMeasAngles - 1
                ' readangles holds whole degrees and must have at least NumMeasAngles entries.
                angles(anglenum) = readangles(anglenum) * (DEGREE_TO_RADIAN)
            Next
        End If

        ' Runs after system_.NumLogPts is set, and that count must not exceed LogMaxPts, the size
        ' of Freqs.
        For FreqIndex = 0 To system_.NumLogPts - 1
            Freqs(FreqIndex) = IFreqToFreqs(FreqIndex)
        Next
    End Sub
    ''' <summary>
    ''' Log-spaced over three decades: 2·10^(1 + 3·i/(N-1)) gives 20 at i = 0 and 20000 at i = N-1;
    ''' with N = 200, i = 66 gives about 197.7. N must be at least 2, since N = 1 divides by zero.
    ''' </summary>
    Function IFreqToFreqs(ByVal ifreq As Integer) As Double
        IFreqToFreqs = 2 * 10 ^ (1 + 3 * ifreq / (system_.NumLogPts - 1))
    End Function
End Module
