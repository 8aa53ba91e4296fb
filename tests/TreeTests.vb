''' <summary>
''' Checks the parameter tree. Double-clicking a node opens the edit box or cycles a value. Entered
''' values update the node text and the live setting, and closing the form writes them to the temp
''' copy of params.xml. move_params applies the values in Param until it meets a path it cannot
''' interpret.
''' </summary>
Public Class TreeTests
    <Fact>
    Public Sub TreeEditsShowAndAreWrittenToParamsXml()
        Dim main = StartProgram(WriteHolm("tree.txt", {0, 30, 60, 90}))
        DoubleClickNode(main, "time", "blend")
        Assert.True(main.txtEdit.Visible)
        ' A non-number is refused with one message box, and the edit box takes the next entry.
        Assert.Equal({"Cannot interprete the data value."}, Boxes(Sub() EnterValue(main, "abc")))
        EnterValue(main, "3")
        Assert.Equal("blend = 3.0 ms.", main.tvData.Nodes("time").Nodes(0).Text)
        Assert.Equal(3.0F, Impulse.BlendWidth)
        DoubleClickNode(main, "scale", "adjust")
        EnterValue(main, "1.5")
        Assert.Equal("adjust = 1.5 dB", main.tvData.Nodes("scale").Nodes(0).Text)
        ' Double-clicks cycle the smoothing type and the FFT size.
        DoubleClickNode(main, "smooth", "type")
        ' One double-click moves the smoothing type to 1/6 Octave, which params.xml stores as 1.
        Assert.Equal("type = 1/6 Octave", main.tvData.Nodes("smooth").Nodes(0).Text)
        DoubleClickNode(main, "freq", "points")
        Assert.Equal(1024, Measure_.NumFFTPts)
        ' Written with "." under a comma-decimal culture too, as Val reads it back.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Closing under a comma-decimal culture writes the file, and the values must still come
        ' out with ".".
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            main.Close()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim xml As New Xml.XmlDocument
        xml.Load(XMLData.XML_Path)
        Assert.Equal("3", xml.SelectSingleNode("//time/blend").InnerText)
        Assert.Equal("1.5", xml.SelectSingleNode("//scale/adjust").InnerText)
        Assert.Equal("1", xml.SelectSingleNode("//smooth/type").InnerText)
        Assert.Equal("1024", xml.SelectSingleNode("//freq/points").InnerText)
    End Sub

    <Fact>
    Public Sub MoveParamsAppliesValuesAndStopsAtAnUnknownPath()
        Dim main = StartProgram(WriteHolm("params.txt", {0, 30}))
        Try
            ' With this value, move_params changes the sphere radius from 0.288 to 0.062.
            Param(5).value = 1
            Assert.True(move_params())
            Assert.Equal(0.062, source_.SphereRadius, 3)
            ' An unknown path stops move_params with a message naming the path, and it returns
            ' False.
            Param(3).Path = "modal\unknown"
            Dim ok As Boolean = True
            Assert.Equal({"There was an error trying to interprete a parameter value at modal\unknown"}, Boxes(Sub() ok = move_params()))
            Assert.False(ok)
        Finally
            main.Close()
        End Try
    End Sub
End Class
