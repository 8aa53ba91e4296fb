Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: measurement files in a temp folder, the program started as My.MyApplication
''' starts it, and a watch that answers the program's message boxes.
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
    ''' angle's treble corner falls off the axis; titles are "Amp (deg)" unless fixed is set.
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

    ''' <summary>A new main form, with the plots unset as in a new process.</summary>
    Function NewProgram() As clsMain
        Plots(0) = Nothing
        Return Global.Measure.My.MyProject.Forms.clsMain
    End Function

    ''' <summary>
    ''' Starts the program on a file: the main form is created as My.Forms creates it, the file is
    ''' loaded as Selectfile loads it, then the form is shown so Main_Shown reads params.xml (a copy
    ''' in the temp folder), paints the tree and sets up the plots.
    ''' </summary>
    Function StartProgram(ByVal file As String) As clsMain
        Dim main As clsMain = NewProgram()
        XMLData.XML_Path = Path.Combine(Folder, "params.xml")
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "params.xml"), XMLData.XML_Path, True)
        filepath = file
        Impulse.testFile = Impulse.open_data_file()
        ' Mono paints the hidden tabs too; no error box may come up.
        Assert.Empty(Boxes(Sub()
                               main.Show()
                               Application.DoEvents()
                           End Sub))
        Return main
    End Function

    ''' <summary>
    ''' Runs act, closing each message box it shows; returns their texts, and the messages of
    ''' exceptions left unhandled in event handlers (Mono would show its error dialog for them).
    ''' </summary>
    Function Boxes(ByVal act As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim unhandled As Threading.ThreadExceptionEventHandler = Sub(s, e) seen.Add(e.Exception.Message)
        AddHandler Application.ThreadException, unhandled
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        RemoveHandler Application.ThreadException, unhandled
        Return seen
    End Function

    ''' <summary>Shows and selects the tree node of group whose text starts with name, and double-clicks it.</summary>
    Sub DoubleClickNode(ByVal main As clsMain, ByVal group As String, ByVal name As String)
        main.tvData.SelectedNode = main.tvData.Nodes(group).Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(name & " ="))
        main.tvData.SelectedNode.EnsureVisible()
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.tvData, {EventArgs.Empty})
    End Sub

    ''' <summary>Types text into the open edit box and presses Enter.</summary>
    Sub EnterValue(ByVal main As clsMain, ByVal text As String)
        main.txtEdit.Text = text
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.txtEdit, {New KeyEventArgs(Keys.Return)})
    End Sub
End Module
