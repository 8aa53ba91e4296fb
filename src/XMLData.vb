' Loads tunable parameters from params.xml beside the executable into the Param array, pushes each
' one into the impulse, measurement, source, modal and system objects, and writes edited values
' back. ReadParamXMLData must run first: it builds Param in document order, move_params then
' routes each entry by its "group\leaf" path through transfer_params, and updateXML walks the same
' nodes in the same order to overwrite their text before saving. Entries and nodes are matched
' purely by position, so the document must keep its shape between load and save.
Option Explicit On
Option Strict On

Module XMLData

    ''' <summary>
    ''' One parameter leaf: leg is its group element name, Path is "group\leaf" and unit is the
    ''' leaf's first attribute.
    ''' </summary>
    Structure Params
        Public name As String
        Public Path As String
        Public leg As String
        Public value As Single
        Public unit As String
    End Structure

    ''' <summary>
    ''' Order mirrors the codes transfer_params returns, 0 for time_Blend through 13 for
    ''' scale_adjust.
    ''' </summary>
    Enum paramNames
        time_Blend
        Measure_points
        smooth_type
        modal_coeffs
        modal_field
        source_volume
        source_radius
        source_resonance
        source_Q
        measure_radius
        measure_offset
        measure_TransFreq
        measure_LFGain
        scale_adjust
    End Enum

    Public Const MAX_PARAMS As Short = 33
    Public ParamXML As Xml.XmlDocument
    Public XML_name As String
    Public Param() As Params
    ''' <summary>
    ''' Index of the last Param entry, not the count, so loops run 0 To TotalParams inclusive.
    ''' </summary>
    Public TotalParams As Short
    Public XML_Path As String = Application.StartupPath & "\params.xml"

    Sub ReadParamXMLData()
        ParamXML = New Xml.XmlDocument
        ' With no resolver the loader does not fetch external DTDs or entities referenced by the
        ' file.
        ParamXML.XmlResolver = Nothing
        ParamXML.Load(XML_Path)
        Dim i, k As Integer

        ' Only the first child of the root is read; within it child 0 is skipped, each later child
        ' is a group, and the group's children are the parameter leaves.
        With ParamXML.DocumentElement.ChildNodes(0)
            k = 0
            For i = 1 To .ChildNodes.Count - 1
                For p = 0 To .ChildNodes(i).ChildNodes.Count - 1
                    ' Grows the array by one per leaf while keeping earlier entries.
                    ReDim Preserve Param(k)
                    Param(k).leg = .ChildNodes(i).Name
                    ' Val reads "." as the decimal point regardless of culture, stops at the first
                    ' character it cannot use, and gives 0 for text that does not start with a
                    ' number.
                    Param(k).value = CSng(Val(.ChildNodes(i).ChildNodes(p).InnerXml))
                    Param(k).name = .ChildNodes(i).ChildNodes(p).Name
                    ' Each leaf needs at least one attribute; with none, Item(0) returns Nothing
                    ' and reading InnerXml throws.
                    Param(k).unit = .ChildNodes(i).ChildNodes(p).Attributes.Item(0).InnerXml
                    Param(k).Path = .ChildNodes(i).Name & "\" & .ChildNodes(i).ChildNodes(p).Name
                    k += 1
                Next
            Next
            ' Example: a time group holding blend and a freq group holding points give k = 2 and
            ' TotalParams = 1.
            TotalParams = CShort(k - 1)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when every path is recognised; the first unknown path, or any exception
    ''' raised by a setter, stops the loop and the message names the entry at index i.
    ''' </summary>
    Function move_params() As Boolean
        Dim i As Integer = 0
        move_params = False
        Try
            For i = 0 To TotalParams
                If transfer_params(Param(i).Path, Param(i).value) < 0 Then
                    Throw New ApplicationException
                End If
            Next
            move_params = True
        Catch
            MsgBox("There was an error trying to interprete a parameter value at " & Param(i).Path)
        End Try
    End Function

    ''' <summary>
    ''' Path matching is case-sensitive under the default binary compare, so XML element names must
    ''' equal these strings exactly. The return value is the paramNames position of the matched
    ''' entry, or -1 when none matches.
    ''' </summary>
    Function transfer_params(ByVal path As String, ByVal value As Single) As Integer

        With Measure_
            Select Case path
                Case "time\blend" : Impulse.BlendWidth = value : transfer_params = 0
                Case "freq\points" : .NumFFTPts = CInt(value) : transfer_params = 1
                Case "smooth\type" : source_.SmoothType = CInt(value) : transfer_params = 2
                Case "modal\coeffs" : Modal_.NumCoef = CInt(value) : transfer_params = 3
                Case "modal\field" : Modal_.FieldR = value : transfer_params = 4
                ' Converts liters to m³, then takes the radius of a sphere of that volume, r =
                ' (3V/4π)^(1/3); 4.19 L gives about 0.1 m.
                Case "source\volume" : source_.SphereRadius = (value * LITERS_TO_M3 * 0.75 / PI) ^ (1 / 3) : transfer_params = 5
                ' CInt rounds to whole centimetres before scaling, with halves going to the even
                ' number: 7.6 gives 0.08 m and 6.5 gives 0.06 m.
                Case "source\radius" : source_.SourceRadius = CInt(value) * CM_to_M : transfer_params = 6
                Case "source\resonance" : source_.Resonance = CInt(value) : transfer_params = 7
                Case "source\Q" : source_.Q = value : transfer_params = 8
                Case "measure\radius" : .MeasureRadius = value : transfer_params = 9
                Case "measure\offset" : source_.offset = value : transfer_params = 10
                Case "measure\transFreq" : .TransFreq = value : transfer_params = 11
                Case "measure\LFGain" : .LFGain = value : transfer_params = 12
                Case "scale\adjust" : system_.ScaleAdjust = value : transfer_params = 13
                Case Else : transfer_params = -1
            End Select
        End With
    End Function

    Sub updateXML()

        ' num starts at 0 and is never reset, so it steps through Param in the same leaf order
        ' ReadParamXMLData used.
        With ParamXML.DocumentElement.ChildNodes(0)
            Dim i, j As Integer
            Dim num As Integer

            For i = 1 To .ChildNodes.Count - 1
                For j = 0 To .ChildNodes(i).ChildNodes.Count - 1
                    ' Written with "." as the decimal point, the one Val reads back.
                    .ChildNodes(i).ChildNodes(j).InnerText = Param(num).value.ToString(Globalization.CultureInfo.InvariantCulture)
                    num += 1
                Next
            Next
        End With
        ' Overwrites the same file that ReadParamXMLData loaded.
        ParamXML.Save(XML_Path)
    End Sub

End Module
