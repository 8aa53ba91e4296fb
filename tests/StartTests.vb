''' <summary>
''' Checks what loading a measurement leaves behind. StartProgram loads a generated Holm file, and
''' the first test reads the angle type, angle count, tree nodes, source defaults and time plot. The
''' other tests call Impulse.open_data_file on further files through the shared filepath: one with
''' fixed titles, two that must be refused with a message, and one whose early first sample moves
''' the window start.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartLoadsTheMeasurementAndPaintsTreeAndTimePlot()
        Dim main = StartProgram(WriteHolm("lin.txt", {0, 30, 60, 90}))
        Try
            ' Titles of the form "Amp (d)" over 0 to 90 degrees load as linear angles.
            Assert.Equal(CInt(AngleTypes.Lin), AngleType)
            Assert.Equal(4, Measure_.NumMeasAngles)
            ' Four angles give indices 0 to 3, so the angle spinner stops at 3.
            Assert.Equal(3D, main.ChangeAngleTime.Maximum)
            ' angles holds radians, and index 2 is the 60 degree measurement.
            Assert.Equal(60 * Math.PI / 180, angles(2), 12)
            Assert.Equal({"time", "freq", "smooth", "modal", "source", "measure", "scale"}, main.tvData.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal("blend = 2.0 ms.", main.tvData.Nodes("time").Nodes(0).Text)
            Assert.Equal("volume = 100.0 L.", main.tvData.Nodes("source").Nodes(0).Text)
            Assert.Equal(0.288, source_.SphereRadius, 3)
            ' The Time Domain tab holds the impulse of angle 0, scaled to a peak of 1, and the
            ' window start is set 5 samples before "# First".
            Assert.Same(main.Time, Impulse.PicPlot_.Parent)
            ' "# First;-200" puts the start 5 samples before sample 200: 195 samples at 44.1 per
            ' ms, about 4.42 ms.
            Assert.Equal(195 / 44.1, Impulse.win.Start, 4)
            Dim peak As Integer = Enumerable.Range(0, 3000).OrderByDescending(Function(i) Math.Abs(Impulse.TimeInputData(i, 0))).First()
            Impulse.CurNum = peak
            ' The largest absolute sample reads as magnitude 1, because the impulse is scaled to a
            ' peak of 1.
            Assert.Equal(1, Math.Abs(Impulse.Value), 9)
            Using bmp = Picture(Impulse.PicPlot_)
                Dim x As Integer = CInt(Impulse.TimeToScreen(CSng(peak / 44.1)))
                Assert.Contains(Enumerable.Range(20, bmp.Height - 60), Function(y) bmp.GetPixel(x, y).ToArgb() = Drawing.Color.Black.ToArgb())
            End Using
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LoadReadsFixedAnglesAndRefusesFilesWithoutHeaderOrSampleRate()
        Dim main = StartProgram(WriteHolm("start.txt", {0, 30}))
        Try
            ' Titles such as "A5" carry no degrees, and this 14-angle list from 0 to 180 loads as
            ' InvCos.
            filepath = WriteHolm("fixed.txt", {0, 5, 10, 15, 20, 30, 40, 50, 60, 80, 100, 120, 150, 180}, True)
            Assert.True(Impulse.open_data_file())
            Assert.Equal(CInt(AngleTypes.InvCos), AngleType)
            Assert.Equal(14, Measure_.NumMeasAngles)
            Dim ok As Boolean = True
            ' The header lines lack the leading "#".
            filepath = WriteHolm("noheader.txt", {0, 30}, header:="Samplerate;44100")
            Assert.Equal({"This is not a properly formatted Holm File, no header."}, Boxes(Sub() ok = Impulse.open_data_file()))
            Assert.False(ok)
            filepath = WriteHolm("rate0.txt", {0, 30}, header:="# Samplerate;0")
            Assert.Equal({"There is no samplerate specified in the header."}, Boxes(Sub() ok = Impulse.open_data_file()))
            Assert.False(ok)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AFirstSampleBelowFiveStartsTheCursorAtZero()
        ' By the rule above, "# First;-2" would give a start of 2 - 5 = -3 samples.
        Dim main = StartProgram(WriteHolm("first2.txt", {0, 30}, header:="# Samplerate;44100" & vbCrLf & "# First;-2"))
        ' The cursor and the window start at zero, not before sample 0.
        Assert.Equal(0, Impulse.win.Start)
        main.Close()
    End Sub
End Class
