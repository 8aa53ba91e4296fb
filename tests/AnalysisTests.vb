''' <summary>
''' Exercises the analysis path from start to finish. Each test writes a four-angle Holm export with
''' WriteHolm, starts the program on it and usually clicks Update through Analyse. It then checks
''' the shared state left in Impulse, system_, Modal_, PolarMap_ and source_. Because that state
''' lives in shared module-level data, the tests depend on the assembly running them one at a time,
''' and each closes the main form in a Finally block. Several tests change one option, analyse again
''' and compare the result with the first run.
''' </summary>
Public Class AnalysisTests
    ' The test files' treble corner falls from 15.5 kHz on axis to 500 Hz at 90 degrees.
    Private Shared ReadOnly Degrees() As Integer = {0, 30, 60, 90}
    ' Log frequency index 179 is about 10 kHz; polar column 45 is 0 degrees and 90 is 90 degrees.
    Private Const HighFreq As Integer = 179

    <Fact>
    Public Sub WindowSetFromTheCursorWindowsTheDataAndRunsTheAnalysis()
        Dim main = StartProgram(WriteHolm("window.txt", Degrees))
        Try
            ' TimeToScreen turns 9 ms into a pixel column, and the left press on the time plot
            ' moves the cursor there; the next line checks it to one decimal place, which absorbs
            ' pixel rounding.
            Raise(Impulse.PicPlot_, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(Impulse.TimeToScreen(9)), 100, 0))
            Assert.Equal(9, Impulse.CursorX, 1)
            ' Setting the window end from the cursor is what enables the Windowed check box.
            main.WinEndSet.PerformClick()
            Assert.True(main.CheckWindowed.Enabled)
            ' Checking Windowed reruns the analysis, which must show no message box and must leave
            ' modal data behind.
            Assert.Empty(Boxes(Sub() main.CheckWindowed.Checked = True))
            Assert.NotNull(Modal_.modalData)
            ' Past the window's end and its 2 ms taper the data is 0.
            Impulse.CurNum = CInt((9 + 2.5 - Impulse.win.Start) * 44.1)
            ' CurNum counts samples from win.Start in ms at 44.1 samples per ms, so with a start
            ' of 195/44.1 ms it is (11.5 - 4.42) * 44.1, about 312. The raw input at that sample
            ' is nonzero, so the zero Value on the next line comes from the window and not from
            ' silent data.
            Assert.NotEqual(0, Impulse.TimeInputData(Impulse.CurNum + Impulse.win.intTimeStart, 0))
            Assert.Equal(0, Impulse.Value)
            main.CheckWindowed.Checked = False
            Assert.Equal(0, Impulse.win.Start)
            Assert.Equal(441, Impulse.win.End_)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateFillsTheViewsFromTheMeasurement()
        Dim main = StartProgram(WriteHolm("update.txt", Degrees))
        Try
            Analyse(main)
            Assert.Equal("update.txt", PolarMap_.lblname.Text)
            ' The spectrum and the modes of angle 0; off axis the treble is lower than on axis.
            Assert.InRange(Plots(0).GetValue(HighFreq, 0), -6, 0)
            Assert.NotEqual(Complex.Zero, Modal_.modalData(HighFreq, 9))
            ' With 2 degrees per column, 45 is on axis and 90 is 90 degrees. The 90 degree file's
            ' corner is 500 Hz against 15.5 kHz on axis, so it lies more than 10 dB lower at about
            ' 10 kHz.
            Assert.True(system_.PlotDataSet(HighFreq, 45) > system_.PlotDataSet(HighFreq, 90) + 10)
            ' On axis, 10 kHz is still below the 15.5 kHz corner, so it stays within 3 dB of the
            ' level at index 60.
            Assert.True(system_.PlotDataSet(HighFreq, 45) < system_.PlotDataSet(60, 45) + 3)
            ' Column 0 is -90 degrees and mirrors column 90, so the polar data is symmetric about
            ' the axis.
            Assert.Equal(system_.PlotDataSet(HighFreq, 90), system_.PlotDataSet(HighFreq, 0))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SmoothingTypeFromTheTreeChangesThePolarData()
        Dim main = StartProgram(WriteHolm("smooth.txt", Degrees))
        Try
            Analyse(main)
            ' Records the 200 log frequencies of column 70, which is (70 - 45) * 2 = 50 degrees.
            Dim third = Enumerable.Range(0, 200).Select(Function(i) system_.PlotDataSet(i, 70)).ToArray()
            ' One double-click moves the smoothing type on to its next value; the analysis must be
            ' run again to apply it.
            DoubleClickNode(main, "smooth", "type")
            Analyse(main)
            Assert.NotEqual(third, Enumerable.Range(0, 200).Select(Function(i) system_.PlotDataSet(i, 70)).ToArray())
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NormalizeMakesZeroDegreesZeroDb()
        Dim main = StartProgram(WriteHolm("norm.txt", Degrees))
        Try
            main.cbNorm.Checked = True
            Analyse(main)
            ' Normalised, the on-axis column is 0 dB at every one of the 200 frequencies, to 9
            ' decimal places.
            Assert.All(Enumerable.Range(0, 200), Sub(i) Assert.Equal(0, system_.PlotDataSet(i, 45), 9))
            Assert.True(system_.PlotDataSet(HighFreq, 90) < -10)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DipoleLeavesOnlyOddModesAtLowFrequency()
        Dim main = StartProgram(WriteHolm("dipole.txt", Degrees))
        Try
            Analyse(main)
            ' modalData(0, m) is mode m at the lowest frequency index; without the dipole option
            ' mode 0 carries energy.
            Assert.NotEqual(0, Modal_.modalData(0, 0).mag)
            main.CBDipole.Checked = True
            Analyse(main)
            ' The dipole option zeroes the even modes 0 and 2 there, while odd mode 1 keeps its
            ' value.
            Assert.Equal(0, Modal_.modalData(0, 0).mag)
            Assert.Equal(0, Modal_.modalData(0, 2).mag)
            Assert.NotEqual(0, Modal_.modalData(0, 1).mag)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ComplexCalcsKeepThePhase()
        Dim main = StartProgram(WriteHolm("complex.txt", Degrees))
        Try
            Analyse(main)
            ' Without complex calculations LogData has no imaginary part.
            Assert.Equal(0, system_.LogData(HighFreq, 1).Imag)
            Assert.Empty(Boxes(Sub() main.cbComplex.Checked = True))
            Analyse(main)
            Assert.NotEqual(0, system_.LogData(HighFreq, 1).Imag)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WriteDataWritesOneLinePerLogFrequency()
        Dim main = StartProgram(WriteHolm("write.txt", Degrees))
        Try
            Analyse(main)
            Dim out As String = Path.Combine(Folder, "polar.txt")
            ' Deleting the file first ensures the lines read below come from this click.
            File.Delete(out)
            ' FileAnswer fills the Save dialog with out.
            Assert.Empty(Boxes(Sub() main.BtnWrite.PerformClick(), FileAnswer(out)))
            Dim lines = File.ReadAllLines(out)
            Assert.Equal(200, lines.Length)
            Assert.All(lines, Sub(l) Assert.Equal(47, l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Length))
            ' The first field of each line is the magnitude of PolarValue for angle index 0 at
            ' that log frequency, compared to 6 decimal places.
            Assert.Equal(Modal_.PolarValue(0, HighFreq, 0, Modal_.FieldR).mag, CDbl(lines(HighFreq).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(0)), 6)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PolarMapCursorAndOptions()
        Dim main = StartProgram(WriteHolm("polar.txt", Degrees))
        Try
            Analyse(main)
            main.Tabplots.SelectedIndex = 3
            ' The polar map's child controls are taken by index: 1 is the map, 2 the polar plot
            ' and 3 the legend.
            Dim map = PolarMap_.Controls(1), legend = PolarMap_.Controls(3)
            Dim readout = Function(name As String) legend.Controls.Cast(Of Control).First(Function(c) c.Text.StartsWith(name)).Text
            ' A click on the 0 degree row in the middle of the map, then a drag up to 60 degrees.
            Raise(map, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 30 + (map.Width - 40) \ 2, 10 + (map.Height - 40) \ 2, 0))
            ' Cursor_angle is a column index, and 45 is 0 degrees.
            Assert.Equal(45, Cursor_angle)
            Assert.Equal("Angle = 0°", readout("Angle"))
            Assert.Equal("SPL (norm) = " & Format(system_.PlotDataSet(Cursor_freq, 45), "#0.0") & " dB", readout("SPL"))
            ' The data area starts at y 10 and is Height - 40 tall, with 0 degrees in the middle
            ' and 90 at the top, so a sixth of the way down is 90 * (1/2 - 1/6) / (1/2) = 60
            ' degrees.
            Raise(map, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 30 + (map.Width - 40) \ 2, 10 + CInt((map.Height - 40) / 6), 0))
            Assert.Equal("Angle = 60°", readout("Angle"))
            Raise(map, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            ' At the top frequency the 90 degree level lies below the polar scale, so the polar
            ' trace starts at the centre; like the data it is symmetric about the centre there.
            Raise(map, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, map.Width - 12, 10 + (map.Height - 40) \ 2, 0))
            Dim polar = PolarMap_.Controls(2)
            Using bmp = Picture(polar)
                Dim rows = Enumerable.Range(40, polar.Height - 80).Where(Function(y) Enumerable.Range(29, 6).Any(Function(x) bmp.GetPixel(x, y).ToArgb() = Drawing.Color.Black.ToArgb())).ToList()
                ' If the trace is symmetric about Height / 2, its first and last black rows sum to
                ' about Height; the range allows a few pixels of drawing offset.
                Assert.InRange(rows.Min() + rows.Max(), polar.Height - 4, polar.Height + 2)
            End Using
            ' The map fills its data area up to the top row (the clip is in the box's own coordinates).
            Using bmp = Picture(map)
                ' Row 14 lies just below the data area's top edge at 10.
                Assert.NotEqual(map.BackColor.ToArgb(), bmp.GetPixel(map.Width \ 3, 14).ToArgb())
            End Using
            ' Right-click options: OK applies them, Cancel keeps them.
            Dim options = Sub(offset As Decimal, scheme As Integer, ok As Boolean)
                              Boxes(Sub() Raise(map, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 100, 100, 0)),
                                    Sub(f)
                                        Dim d = CType(f, diaPolarOptions)
                                        d.nudDBOffset.Value = offset
                                        d.cbColorScheme.SelectedIndex = scheme
                                        If ok Then d.OK_Button.PerformClick() Else d.Cancel_Button.PerformClick()
                                    End Sub)
                          End Sub
            options(3, 1, True)
            Assert.Equal(3, ucPolarMap.ScaleDb)
            Assert.Equal(1, ucPolarMap.ColorScheme)
            options(-2, 0, False)
            Assert.Equal(3, ucPolarMap.ScaleDb)
            Assert.Equal(1, ucPolarMap.ColorScheme)
        Finally
            ' ScaleDb and ColorScheme are shared, so they are reset so that later tests start from
            ' 0.
            ucPolarMap.ScaleDb = 0
            ucPolarMap.ColorScheme = 0
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SourceVelocityIsDrawnAtTheSlidersFrequency()
        Dim main = StartProgram(WriteHolm("source.txt", Degrees))
        Try
            Analyse(main)
            main.Tabplots.SelectedIndex = 4
            main.tbScale.Value = 20
            ' Setting Value does not raise Scroll, so OnScroll is raised by hand as a drag would.
            Raise(main.tbScale, "OnScroll", EventArgs.Empty)
            main.TrackFreq.Value = 120
            Raise(main.TrackFreq, "OnScroll", EventArgs.Empty)
            Assert.Equal(Format(Freqs(120), "####") & " Hz.", main.lblMeasure_.Text)
            ' The 0 degree spoke ends at PlotRadius (1 + 100 v) right of the centre (20 dB is 100).
            Dim plot = source_.Plot, r As Double = plot.Height / 4
            ' For example, a height of 400 gives r = 100, and v = 0.01 gives 200 + 100 * 2 = 400.
            Dim tip As Integer = CInt(plot.Height / 2 + r * (1 + 100 * Modal_.PolarVelocity(120, 0)))
            Using bmp = Picture(plot)
                Dim red = Enumerable.Range(0, bmp.Width).Where(Function(x) bmp.GetPixel(x, plot.Height \ 2).ToArgb() = Drawing.Color.Red.ToArgb())
                Assert.InRange(red.Max(), tip - 3, tip + 1)
                ' The red spoke starts at radius r, not at the centre.
                Assert.InRange(red.Min(), CInt(plot.Height / 2 + r) - 2, CInt(plot.Height / 2 + r) + 2)
            End Using
        Finally
            main.Close()
        End Try
    End Sub
End Class
