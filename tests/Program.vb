Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: measurement files in a temp folder, the program started as My.MyApplication
''' starts it, and a watch that answers the program's message boxes and dialogs.
''' </summary>
Module Program
    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "MeasureTests")).FullName

    ''' <summary>A pulse at sample 200, high-passed at 80 Hz and low-passed twice at cutoff Hz.</summary>
    Function Pulse(ByVal cutoff As Double, ByVal gain As Double) As Double()
        Dim y(2999) As Double, hp As Double, lp1 As Double, lp2 As Double, last As Double
        Dim a As Double = Math.Exp(-2 * Math.PI * 80 / 44100), b As Double = Math.Exp(-2 * Math.PI * cutoff / 44100)
        For i As Integer = 0 To 2999
            Dim x As Double = If(i = 200, gain, 0)
            hp = a * (hp + x - last) : last = x
            lp1 = (1 - b) * hp + b * lp1
            lp2 = (1 - b) * lp1 + b * lp2
            y(i) = lp2
        Next
        Return y
    End Function

    ''' <summary>
    ''' Writes a Holm text export: header lines, the "##" title line and one row per sample. Each
    ''' angle's treble corner falls off the axis; titles are "Amp (deg)" unless fixedTitles is set.
    ''' </summary>
    Function WriteHolm(ByVal name As String, ByVal degrees() As Integer, Optional ByVal fixedTitles As Boolean = False,
                       Optional ByVal header As String = "# Samplerate;44100" & vbCrLf & "# First;-200") As String
        Dim file As String = Path.Combine(Folder, name)
        Dim cols = degrees.Select(Function(d) Pulse(500 + 15000 * Math.Cos(Math.Min(d, 90) * Math.PI / 180) ^ 2, If(d <= 90, 1, 0.5))).ToArray()
        Using w As New StreamWriter(file)
            w.WriteLine(header & vbCrLf & "# Comment;made by the tests")
            w.WriteLine("## Sample;" & String.Join(";", degrees.Select(Function(d) If(fixedTitles, "A" & d, "Amp (" & d & ")"))))
            For i As Integer = 0 To 2999
                Dim row As Integer = i
                w.WriteLine(row & ";" & String.Join(";", cols.Select(Function(c) c(row).ToString("R", Globalization.CultureInfo.InvariantCulture))))
            Next
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Starts the program on a file as My.MyApplication starts it: the main form is shown, and
    ''' Main_Shown's Open dialog is answered with the file. params.xml is a copy in the temp folder.
    ''' </summary>
    Function StartProgram(ByVal file As String) As clsMain
        Plots(0) = Nothing ' as in a new process
        Dim main As clsMain = Global.Measure.My.MyProject.Forms.clsMain
        XMLData.XML_Path = Path.Combine(Folder, "params.xml")
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "params.xml"), XMLData.XML_Path, True)
        ' Mono paints the hidden tabs too; no error box may come up.
        Assert.Empty(Boxes(Sub()
                               main.Show()
                               Application.DoEvents()
                           End Sub, FileAnswer(file)))
        Return main
    End Function

    ''' <summary>
    ''' Runs act, closing each message box it shows and handing any other dialog to answer; returns
    ''' the boxes' texts, and the messages of exceptions left unhandled in event handlers (Mono
    ''' would show its error dialog for them).
    ''' </summary>
    Function Boxes(ByVal act As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim unhandled As Threading.ThreadExceptionEventHandler = Sub(s, e) seen.Add(e.Exception.Message)
        AddHandler Application.ThreadException, unhandled
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Close()
                                       ElseIf f.Modal AndAlso answer IsNot Nothing Then
                                           answer(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        RemoveHandler Application.ThreadException, unhandled
        Return seen
    End Function

    ''' <summary>Answers an Open or Save dialog with file.</summary>
    Function FileAnswer(ByVal file As String) As Action(Of Form)
        Return Sub(f)
                   Dim all = AllControls(f)
                   all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   all.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(AllControls(c))
        Next
        Return all
    End Function

    ''' <summary>Shows and selects the tree node of group whose text starts with name, and double-clicks it.</summary>
    Sub DoubleClickNode(ByVal main As clsMain, ByVal group As String, ByVal name As String)
        main.tvData.SelectedNode = main.tvData.Nodes(group).Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(name & " ="))
        main.tvData.SelectedNode.EnsureVisible()
        Raise(main.tvData, "OnDoubleClick", EventArgs.Empty)
    End Sub

    ''' <summary>Raises a protected On... event method of a control, as the user's action does.</summary>
    Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        c.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Types text into the open edit box and presses Enter.</summary>
    Sub EnterValue(ByVal main As clsMain, ByVal text As String)
        main.txtEdit.Text = text
        Raise(main.txtEdit, "OnKeyDown", New KeyEventArgs(Keys.Return))
    End Sub

    ''' <summary>The control as it paints now.</summary>
    Function Picture(ByVal c As Control) As Drawing.Bitmap
        Dim bmp As New Drawing.Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    ''' <summary>Clicks Update; the analysis must show no error box.</summary>
    Sub Analyse(ByVal main As clsMain)
        Assert.Empty(Boxes(Sub() main.Button1.PerformClick()))
    End Sub
End Module
