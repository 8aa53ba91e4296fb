' Loads measurement parameters, shows them in an editable tree, and drives the impulse, frequency
' and polar plots. On Shown it creates the system and modal objects, picks a data file and reads
' the XML parameters; if move_params succeeds it builds the tree and plots, otherwise the program
' ends. The two cursor buttons mark the window start and end, and the windowed checkbox is enabled
' only once both are marked. Checking it runs update_data, which interpolates the measurement to
' log frequency, computes spatial data and redraws. Tree edits go through transfer_params, whose
' returned index nodetext formats back into the node, and closing the form writes the parameters
' out via updateXML.
Imports System.IO

Public Class clsMain

    ''' <summary>
    ''' These four fields are set by tvData_DoubleClick and read by txtedit_KeyDown, so a typed
    ''' value is committed to the node that was double-clicked last.
    ''' </summary>
    Private nodedata As TreeNode
    Private EqualLoc As Integer
    Private FullPath, ShortFullPath As String
    ''' <summary>
    ''' Holds the formatted value of the parameter most recently passed to nodetext.
    ''' </summary>
    <VBFixedString(8)> Public Stringvalue As String

    Private splitVert As SplitContainer
    Private splitRHor As SplitContainer
    Private splitLHor As SplitContainer

    ''' <summary>
    ''' Runs on each close attempt, so edited parameter values are written out by updateXML before
    ''' the form goes away.
    ''' </summary>
    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        updateXML()
    End Sub

    ''' <summary>
    ''' Order matters here: the file and XML parameters must be loaded, and move_params must
    ''' succeed, before PaintTree reads Param and the plots are set up. End stops the whole
    ''' application at once.
    ''' </summary>
    Private Sub Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        system_ = New ClsSystem
        Modal_ = New clsModal
        Impulse.Selectfile()
        XMLData.ReadParamXMLData()

        If (move_params()) Then

            PaintTree()
            Setup_plots()
        Else
            MsgBox("There is an error in reading the parameters.  The program cannot continue.")
            End
        End If

    End Sub

    ''' <summary>
    ''' When checked, the data is recomputed and the angle/time control is reset to 0. When
    ''' unchecked, the window covers the whole span: End_ converts XMax to a sample index. For
    ''' example, with XMax 20, SampleRate 48000 and MilliSec 1000, End_ is 960.
    ''' </summary>
    Private Sub CheckWindowed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckWindowed.CheckedChanged
        With Impulse
            .win.On_ = CheckWindowed.Checked

            If .win.On_ Then
                Try
                    update_data()
                    ' Setting 0 raises ChangeAngleTime_ValueChanged if the value differs, which
                    ' updates CurAng and redraws the plots.
                    ChangeAngleTime.Value = 0
                Catch err As ApplicationException
                    MsgBox(err.Message)
                End Try
            Else
                Impulse.win.Start = 0
                Impulse.win.End_ = CInt(Impulse.XMax * Impulse.SampleRate / MilliSec)
                Impulse.win.On_ = False
            End If
            .PicPlot_.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' The window start is taken from the current cursor position on the impulse plot. The checkbox
    ''' becomes usable only when both StartSet and EndSet are true.
    ''' </summary>
    Private Sub WinSTSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinSTSet.Click
        With Impulse
            .win.StartSet = True
            .win.Start = .CursorX

            CheckWindowed.Enabled = .win.StartSet And .win.EndSet
            .PicPlot_.Refresh()
        End With
    End Sub

    Private Sub WinEndSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinEndSet.Click
        With Impulse
            .win.EndSet = True
            .win.End_ = .CursorX
            CheckWindowed.Enabled = .win.StartSet And .win.EndSet
            .PicPlot_.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Tab 2 leaves without a refresh. Tabs 0 and 1 fall back to tab 0 with a message when their
    ''' data object is missing, and any other tab either falls back the same way or redraws the
    ''' polar map. Forcing the index from 1 to 0 raises this event again for tab 0.
    ''' </summary>
    Private Sub Tabplots_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabplots.SelectedIndexChanged

        Select Case Tabplots.SelectedIndex
            Case 2
                Exit Sub
            Case 0
                If Measure_ Is Nothing Then
                    Tabplots.SelectedIndex = 0
                    MsgBox("There must be windowed data to view frequency response.")
                End If
            Case 1
                If Modal_ Is Nothing Then
                    Tabplots.SelectedIndex = 0
                    MsgBox("Modal parameters have not been fit yet")
                End If
            Case Else
                If Modal_ Is Nothing Then
                    Tabplots.SelectedIndex = 0
                    MsgBox("Modal parameters have not been fit yet")
                Else
                    PolarMap_.Refresh()
                End If
        End Select
        Tabplots.Refresh()
    End Sub

    Private Sub ChangeAngleTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeAngleTime.ValueChanged

        ' Both plots are touched below, so nothing is done until the plot array exists.
        If Plots Is Nothing Then
            Exit Sub
        End If
        With Impulse
            .CurAng = CInt(ChangeAngleTime.Value)
            .PicPlot_.Refresh()
            Plots(0).PicPlot_.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Only the drawn span changes; a window end set earlier is not moved.
    ''' </summary>
    Private Sub ChangeSpan_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeSpan.ValueChanged
        If Plots(0) Is Nothing Then
            Exit Sub
        End If
        With Impulse
            .XMax = CSng(ChangeSpan.Value)
            .PicPlot_.Refresh()
        End With
    End Sub

    Private Sub Tabplots_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabplots.SizeChanged

        If PolarMap_ Is Nothing Then
            Exit Sub
        End If

        ' Keeps the source plot square, inset 20 pixels. For example, a client height of 513 gives
        ' a 400 by 400 plot.
        source_.Plot.Left = 20
        source_.Plot.Top = 20
        source_.Plot.Height = Me.Source.ClientSize.Height - 73 - 40
        source_.Plot.Width = source_.Plot.Height

    End Sub

    Private Sub TrackFreq_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackFreq.Scroll
        If source_ Is Nothing Then
            Exit Sub
        End If
        ' The slider range of 0 to LogMaxPts - 1 sets CurrentFreq, one step per entry of Freqs.
        TrackFreq.Maximum = LogMaxPts - 1
        source_.CurrentFreq = TrackFreq.Value


        ' The frequency is shown with no decimals, so 1000.4 appears as "1000 Hz.".
        lblMeasure_.Text = Format(Freqs(source_.CurrentFreq), "####") & " Hz."
        source_.Plot.Refresh()

    End Sub

    ''' <summary>
    ''' Nothing is written if no modal fit exists or the dialog is cancelled. Any failure while
    ''' writing is reported as a single message.
    ''' </summary>
    Private Sub BtnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWrite.Click

        If Modal_ Is Nothing Then
            Exit Sub
        End If

        Dim filen As String
        Dim printStr As String

        Try
            Dim sDialog As New SaveFileDialog
            With sDialog
                ' Set a default file extension (note that you do not need to
                ' include the period)
                .DefaultExt = ".txt"
                .RestoreDirectory = True ' Restores the current directory
                ' Set the initial directory to MyDocuments
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                ' Display the Save File Dialog; if the
                ' user cancels then just get out of Sub 
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    filen = .FileName
                Else : Exit Sub
                End If
            End With

            ' Each line holds the scaled polar magnitudes for one frequency,
            ' followed by the frequency itself.
            Using logfile As New StreamWriter(filen, False)
                With logfile
                    Dim r As Integer
                    Dim ang As Integer
                    ' Writes one row per log-frequency point, with columns for every angle from 0
                    ' to MAX_ANGLE_POINT inclusive.
                    For r = 0 To system_.NumLogPts - 1
                        printStr = ""
                        For ang = 0 To MAX_ANGLE_POINT
                            ' Each magnitude is multiplied by the linear equivalent of the polar
                            ' map's dB scale, so the file matches the plotted scaling.
                            printStr = printStr & Format(DbToLin(ucPolarMap.ScaleDb) * Modal_.PolarValue(ang, r, 0.0, Modal_.FieldR).mag(), "    0.000000")
                        Next
                        printStr = printStr + Format(Modal_(r), " 0.000000000")
                        .WriteLine(printStr)
                    Next r
                    .Flush()
                    .Close()
                    .Dispose()
                End With
            End Using

        Catch ex As Exception
            MsgBox("Can't write data file", , Me.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Each stage returns "OK" or an error text. The first failure skips the remaining stages and
    ''' shows the text, but the plots are still redrawn and the progress panel is still hidden. Only
    ''' ApplicationException is caught here, so other exceptions reach the caller.
    ''' </summary>
    Public Sub update_data()
        PolarMap_.lblname.Text = FileName
        pnlProgress.Visible = True
        pnlProgress.BringToFront()
        PBprogress.Value = 0
        Dim errmsg As String


        Try
            errmsg = Measure_.LinToLogInterp
            If errmsg <> "OK" Then
                Throw New ApplicationException(errmsg)
            End If
            PBprogress.Value = PBprogress.Value + 20
            ' CalcSpatial runs only after LinToLogInterp has returned OK.
            errmsg = Modal_.CalcSpatial
            If errmsg <> "OK" Then
                Throw New ApplicationException(errmsg)
            End If
            PBprogress.Value = PBprogress.Value + 20


        Catch err As ApplicationException
            MsgBox(err.Message)
        End Try
        Plots(0).PicPlot_.Refresh()
        Plots(1).PicPlot_.Refresh()
        PolarMap_.Refresh()
        pnlProgress.Visible = False
    End Sub

    Private Sub cbNorm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbNorm.CheckedChanged
        ' Only the flag is stored; nothing is recomputed until the next update.
        system_.Normalize = cbNorm.Checked
    End Sub

    Private Sub tvData_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvData.DoubleClick

        Dim NodeText As String
        Dim Myloc As Point = New Point
        Dim Mysize As Size = New Size

        Dim SeparatorLoc As Integer
        Dim TextWidth As Integer
        Dim ValueLength As Integer


        ' Root nodes are group headings with no value to edit.
        If tvData.SelectedNode.Level = 0 Then
            Exit Sub
        End If
        nodedata = tvData.SelectedNode
        FullPath = nodedata.FullPath
        EqualLoc = InStr(FullPath, "=")
        ' FullPath joins the parent and child text, so "smooth\type = 2" yields the key
        ' "smooth\type" that transfer_params expects.
        ShortFullPath = Trim(Strings.Left(FullPath, EqualLoc - 1))


        Select Case ShortFullPath
            Case "smooth\type"
                ' Double-clicking steps the smoothing type through 0 to 5 and wraps, so 5 becomes
                ' 0.
                nodedata.Text = Me.nodetext(transfer_params(ShortFullPath, (source_.SmoothType + 1) Mod 6))
            Case "freq\points"
                Dim tempint As Integer
                ' Cycles the FFT size through 512, 1024, 2048 and 4096. For example, 4096 gives
                ' (12 - 8) Mod 4 + 9 = 9, so the next size is 512, while 512 gives 10, so the next
                ' size is 1024.
                tempint = CInt(Math.Log(Measure_.NumFFTPts) / Math.Log(2) - 8) Mod 4 + 9
                nodedata.Text = Me.nodetext(transfer_params(ShortFullPath, CSng(2 ^ tempint)))

            Case Else
                NodeText = nodedata.Text

                'routine to locate text editing box
                Mysize = TextRenderer.MeasureText(Strings.Left(NodeText, InStr(NodeText, "=")), Me.Font)
                TextWidth = Mysize.Width
                Myloc.X = nodedata.Bounds.Location.X + tvData.Bounds.Location.X + TextWidth

                Myloc.Y = nodedata.Bounds.Location.Y + tvData.Bounds.Location.Y
                txtEdit.Location = Myloc

                'size for the textbox
                Mysize.Height = nodedata.Bounds.Size.Height
                Mysize.Width = nodedata.Bounds.Size.Width - TextWidth

                txtEdit.Size = Mysize

                txtEdit.Visible = True
                txtEdit.BringToFront()
                ' For "width = 5.0 m.", the value text is "5.0 m.", its first space is at 4, and
                ' the four characters after the "=" in FullPath are " 5.0", which IsNumeric
                ' accepts.
                SeparatorLoc = InStr(NodeText, " = ", CompareMethod.Text)
                NodeText = Mid(nodedata.Text, SeparatorLoc + 3)
                ValueLength = InStr(NodeText, " ", CompareMethod.Text)   ' Does not allow units.
                If ValueLength = 0 Then ValueLength = Len(NodeText) + 1 ' A value shown without units.
                txtEdit.Text = Mid(FullPath, EqualLoc + 1, ValueLength)
                ' The tree stays disabled until Return commits or rejects the value in
                ' txtedit_KeyDown.
                tvData.Enabled = False
                txtEdit.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Builds one root per parameter group, skipping the first child of the XML's first element,
    ''' and one child per parameter. count walks the flat Param array in sequence, so Param must be
    ''' in the same order as the XML entries. Root keys are the group's leg text, and child keys are
    ''' leg plus name.
    ''' </summary>
    Private Sub PaintTree()


        txtEdit.Visible = False
        Dim count As Integer = 0



        tvData.Nodes.Clear()


        For pg As Integer = 1 To ParamXML.DocumentElement.ChildNodes(0).ChildNodes.Count - 1

            Dim newleg As String = Param(count).leg
            tvData.Nodes.Add(newleg, newleg)
            tvData.SelectedNode = tvData.Nodes(newleg)
            Dim mynode As TreeNode = tvData.SelectedNode
            mynode.ForeColor = Color.Black


            For pp As Integer = 1 To ParamXML.DocumentElement.ChildNodes(0).ChildNodes(pg).ChildNodes.Count


                mynode.Nodes.Add(newleg & Param(count).name, nodetext(count))
                count = count + 1


            Next
        Next

    End Sub


    ''' <summary>
    ''' Formats Param(k) as "name = value unit" according to its unit. For example, unit "ms" with
    ''' value 12.34 gives "name = 12.3 ms.". The " = " separator and the space before the unit must
    ''' stay, because tvData_DoubleClick parses them.
    ''' </summary>
    Function nodetext(ByVal k As Integer) As String
        Dim add As String

        add = ""

        Select Case Param(k).unit
            Case "power"
                Stringvalue = Format(CInt(Param(k).value), "########")
            Case "int"
                Stringvalue = Format(CInt(Param(k).Value), "########")
            Case "type"
                Stringvalue = SmoothType_(CInt(Param(k).Value))
            Case "ms"
                Stringvalue = Format(Param(k).Value, "######.0")
                add = " ms."
            Case "m"
                Stringvalue = Format(Param(k).Value, "######.0")
                add = " m."
            Case "L"
                Stringvalue = Format(Param(k).Value, "######.0")
                add = " L."

            Case "Hz"
                Stringvalue = Format(CInt(Param(k).Value), "########")
                add = " Hz."
            Case "dB"
                Stringvalue = Format(Param(k).Value, "######.0")
                add = " dB"

            Case "cm"
                Stringvalue = Format(Param(k).Value, "######.0")
                add = " cm."
            Case Else
                Stringvalue = Format(Param(k).Value, "######.00")

        End Select
        nodetext = Param(k).name & " = " & Stringvalue & add

    End Function

    Private Sub txtedit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyDown

        ' Only Return commits. Other keys just edit the box.
        If e.KeyCode <> Keys.Return Then
            Exit Sub
        End If
        Try
            If IsNumeric(txtEdit.Text) Then
                Dim nodenum As Integer
                nodenum = transfer_params(ShortFullPath, CSng(txtEdit.Text))
                ' A negative index means transfer_params did not recognise the key. The throw goes
                ' to the same handler as conversion errors, which hides the box and re-enables the
                ' tree.
                If nodenum < 0 Then
                    Throw New ApplicationException
                End If
                nodedata.Text = nodetext(nodenum)
                txtEdit.Visible = False
                tvData.Enabled = True
            Else : MsgBox("Cannot interprete the data value.")
            End If
        Catch
            MsgBox("Cannot find parameter in list")
            txtEdit.Visible = False
            tvData.Enabled = True

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        update_data()
    End Sub

    Private Sub cbComplex_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbComplex.CheckedChanged

        If Measure_ Is Nothing Then
            Exit Sub
        End If

        ' The checkbox selects complex data, so it is the inverse of UseReal; the data set is
        ' rebuilt before the polar map redraws.
        Measure_.UseReal = Not cbComplex.Checked
        system_.UpdateDataSet()
        PolarMap_.Refresh()

    End Sub

    Private Sub tbScale_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbScale.Scroll
        ' The slider value becomes the source plot's scale, and the plot is redrawn at once.
        source_.scale = tbScale.Value
        source_.Plot.Refresh()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Impulse = New TimeDataCls
        ' These objects must exist before Main_Shown and the event handlers use them. The polar
        ' map's own file button is hidden and disabled, and file selection happens in Main_Shown
        ' instead.
        Measure_ = New clsMeasure
        source_ = New SourceCls

        PolarMap_ = New ucPolarMap
        PolarMap_.Dock = DockStyle.Fill
        PolarMap_.cmdFileSelect.Visible = False
        PolarMap_.cmdFileSelect.Enabled = False

        Plots(0) = New PlotsCls
        Plots(1) = New PlotsCls

    End Sub

End Class
