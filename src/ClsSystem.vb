''' <summary>
''' Turns measured polar field data into the plot arrays: level per frequency and angle, a
''' directivity set and a power curve. UpdateDataSet reads squared magnitudes from modMeasure.Modal_
''' for each angle and smooths each curve with the factor in XMLData.Param(2). It converts them to
''' dB against LogRef_, which is fixed once and kept for later calls. It then fills the
''' negative-angle half of each array by mirroring. It also resets the shared ModPlotsMap cursors,
''' so callers should run it before drawing the new data.
''' </summary>
Public Class ClsSystem

    Friend LogData(,) As ModNumerical.Complex
    ''' <summary>
    ''' Rows are frequency points; column NumInterpAngles holds the first angle read, higher columns
    ''' hold later angles, and lower columns mirror them.
    ''' </summary>
    Public PlotDataSet(,) As Double  ' Deviation from Reference Measurement: [-360 /0 360]
    Public PlotDataDI(,) As Double
    Public PlotDataPwr() As Double  ' Power vs Frequency

    ''' <summary>
    ''' Zero means unset. The first UpdateDataSet sets it to half the largest first-angle value, and
    ''' later runs reuse it, so repeated runs share one dB reference.
    ''' </summary>
    Private LogRef_ As Double = 0
    Private LowPoint_ As Integer
    Private NumLogPts_ As Integer = LogMaxPts
    Private NumInterpAngles_ As Integer = MAX_ANGLE_POINT
    Private ScaleAdjust_ As Double = 0
    Private CurrentFreq_ As Integer = 0
    Private CurrentInterpAngle_ As Integer

    Private normalize_ As Boolean

    Public Property NumLogPts() As Integer
        Get
            Return NumLogPts_
        End Get
        Set(ByVal Value As Integer)
            NumLogPts_ = Value
        End Set
    End Property

    Public Property NumInterpAngles() As Integer
        Get
            Return NumInterpAngles_
        End Get
        Set(ByVal Value As Integer)
            NumInterpAngles_ = Value
        End Set
    End Property

    Public Property ScaleAdjust() As Double
        Get
            Return ScaleAdjust_
        End Get
        Set(ByVal Value As Double)
            ScaleAdjust_ = Value
            ' Also copied into XMLData.Param(13), so the parameter store follows every assignment.
            XMLData.Param(13).Value = Value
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

    Public Property CurrentInterpAngle() As Integer
        Get
            Return CurrentInterpAngle_
        End Get
        Set(ByVal Value As Integer)
            CurrentInterpAngle_ = Value
        End Set
    End Property

    Public Property Normalize() As Boolean
        Get
            Return normalize_
        End Get
        Set(ByVal Value As Boolean)
            normalize_ = Value
        End Set
    End Property


    Sub openExternalFile()
        ModPlotsMap.Cursor_angle = ModPlotsMap.system_.NumInterpAngles
        ModPlotsMap.Cursor_freq = 100
    End Sub

    Sub UpdateDataSet()

        Dim i As Integer
        Dim j As Integer

        Dim RawDataGlobal As Double = -1.0E+100#
        Dim SumPwr As Double = 0
        Dim PwrCount As Integer = 0
        Dim AveLogAmp As Double = 0
        Dim SmoothDataSet(NumLogPts - 1) As Double
        ReDim PlotDataSet(NumLogPts - 1, 2 * NumInterpAngles)
        ReDim PlotDataDI(NumLogPts - 1, 2 * NumInterpAngles)
        ReDim PlotDataPwr(NumLogPts - 1)
        Dim ZeroDegData(NumLogPts - 1) As Double

        ModPlotsMap.Cursor_angle = NumInterpAngles
        ModPlotsMap.Cursor_freq = 0

        Try
            For j = 0 To NumInterpAngles
                For i = 0 To NumLogPts - 1
                    SmoothDataSet(i) = modMeasure.Modal_.PolarValue(j, i, 0, modMeasure.Modal_.FieldR).magsq
                    ' A peak is tracked only on the first angle and only while no reference
                    ' exists.
                    If j = 0 And LogRef_ = 0 And SmoothDataSet(i) > RawDataGlobal Then
                        RawDataGlobal = SmoothDataSet(i)
                    End If
                Next i

                If LogRef_ = 0 Then
                    LogRef_ = RawDataGlobal / 2
                End If

                Smooth(SmoothDataSet(0), ModNumerical.Freqs, NumLogPts, XMLData.Param(2).Value)

                For i = 0 To NumLogPts - 1
                    PlotDataSet(i, NumInterpAngles + j) = DB(SmoothDataSet(i), LogRef_)
                    ' Column NumInterpAngles is the one written when j was 0, so this saves the
                    ' first angle's curve for normalizing.
                    If j = NumInterpAngles Then
                        ZeroDegData(i) = PlotDataSet(i, j)
                    End If
                    PlotDataDI(i, NumInterpAngles + j) = PlotDataSet(i, NumInterpAngles + j)
                    ' Overwritten for every angle; only the values left after the last angle feed
                    ' the power curve.
                    SmoothDataSet(i) = modMeasure.Modal_(i)
                Next
            Next j

            Smooth(SmoothDataSet(0), ModNumerical.Freqs, NumLogPts, XMLData.Param(2).Value)

            For i = 0 To NumLogPts - 1
                ' With 200 points this keeps i from 81 to 119, 39 points, so the power reference
                ' is the mean of the middle fifth.
                If i > 2 * NumLogPts / 5 And i < 3 * NumLogPts / 5 Then
                    SumPwr += SmoothDataSet(i)
                    PwrCount += 1
                End If
            Next
            SumPwr /= PwrCount

            For i = 0 To NumLogPts - 1
                PlotDataPwr(i) = DB(SmoothDataSet(i), SumPwr)
                For j = 0 To NumInterpAngles
                    If normalize_ Then
                        PlotDataSet(i, NumInterpAngles + j) = PlotDataSet(i, NumInterpAngles + j) - ZeroDegData(i)
                    End If
                    ' The directivity is the angle level minus the power level. It is written into
                    ' the lower half first and is mirrored back up below.
                    PlotDataDI(i, NumInterpAngles - j) = PlotDataDI(i, NumInterpAngles + j) - PlotDataPwr(i)
                Next
            Next

            For i = 0 To NumLogPts - 1
                For j = 0 To NumInterpAngles
                    ' The mirroring reads only upper columns from PlotDataSet. For PlotDataDI it
                    ' reads only lower columns, so no source column is overwritten before it is
                    ' read.
                    PlotDataSet(i, j) = PlotDataSet(i, 2 * NumInterpAngles - j)
                    PlotDataDI(i, NumInterpAngles + j) = PlotDataDI(i, NumInterpAngles - j)
                Next
            Next

            AveLogAmp = 0
            ' With 200 points this averages the on-axis column over i = 1 to 10. That mean is then
            ' subtracted everywhere to set the low-frequency level to 0 dB.
            For i = 1 To NumLogPts / 20
                AveLogAmp += PlotDataDI(i, NumInterpAngles)
            Next
            AveLogAmp /= CInt(NumLogPts / 20)

            For i = 0 To NumLogPts - 1
                For j = 0 To 2 * NumInterpAngles
                    PlotDataDI(i, j) = PlotDataDI(i, j) - AveLogAmp
                Next
            Next

        Catch ex As Exception
            ' Any failure is shown in a message box and the arrays stay partly filled.
            MsgBox("Error: " & ex.Message, , ToString())
        End Try
    End Sub
End Class
