' Turns each measured angle's impulse response into a spectrum and resamples it into the shared
' log-frequency table system_.LogData. It then scales every angle by one common peak, so level
' differences between angles are kept. The setters keep derived state in step: changing the FFT
' size recomputes DeltaF_, and several settings are also written into XMLData.Param slots.
' LinToLogInterp hands off to Modal_.CalcSpatial and system_.UpdateDataSet, so NumMeasAngles and
' the impulse data must be set before it runs.
Option Explicit On

Public Class clsMeasure
    Private NumMeasAngles_ As Integer
    Private UseReal_ As Boolean = True
    Friend FFTData() As Complex
    Private NumFFTPts_ As Integer = 512
    Private MeasureRadius_ As Double = 1.5
    Private LFGain_ As Double = 1.0
    Private TransFreq_ As Double = 0.4
    Private ScaleAdjust_ As Double

    'read only 
    Private DeltaF_ As Double = Impulse.SampleRate / NumFFTPts_ / 2.0

    Public Property NumMeasAngles() As Integer
        Get
            Return NumMeasAngles_
        End Get
        Set(ByVal Value As Integer)
            NumMeasAngles_ = Value
        End Set
    End Property
    Public Property UseReal() As Boolean
        Get
            Return UseReal_
        End Get
        Set(ByVal Value As Boolean)
            UseReal_ = Value
        End Set
    End Property
    Public Property NumFFTPts() As Integer
        Get
            Return NumFFTPts_
        End Get
        Set(ByVal Value As Integer)
            ' The new size takes effect on the next LinToLogInterp, which sizes all its work
            ' arrays from this value.
            NumFFTPts_ = Value
            ' DeltaF_ is first computed from Impulse.SampleRate when the object is built, and
            ' again only here; for example, a sample rate of 48000 with 512 points gives 48000 /
            ' 512 / 2 = 46.875.
            DeltaF_ = Impulse.SampleRate / NumFFTPts_ / 2.0
            XMLData.Param(1).value = NumFFTPts_
        End Set
    End Property
    Public Property MeasureRadius() As Double
        Get
            MeasureRadius = MeasureRadius_
        End Get
        Set(ByVal Value As Double)
            MeasureRadius_ = Value
            XMLData.Param(9).value = Value
        End Set
    End Property
    Public Property LFGain() As Double
        Get
            Return LFGain_
        End Get
        Set(ByVal Value As Double)
            LFGain_ = Value
            XMLData.Param(12).value = Value
        End Set
    End Property
    Public Property TransFreq() As Double
        Get
            TransFreq = TransFreq_
        End Get
        Set(ByVal Value As Double)
            TransFreq_ = Value
            XMLData.Param(11).value = Value
        End Set
    End Property
    Public Property ScaleAdjust() As Double
        Get
            Return ScaleAdjust_
        End Get
        Set(ByVal Value As Double)
            ScaleAdjust_ = Value
        End Set
    End Property
    Public ReadOnly Property DeltaF() As Double
        Get
            Return DeltaF_
        End Get
    End Property

    ''' <summary>
    ''' Transforms every angle's impulse, maps it to log frequencies and normalises all angles by
    ''' one common peak. Returns "OK", or the message of an ApplicationException here or of
    ''' CalcSpatial; other exceptions propagate.
    ''' </summary>
    Public Function LinToLogInterp() As String
        ' Holds 2 * NumFFTPts_ real samples for one angle. The code reads the transform back from
        ' this same array: bin k from AMag(2k) and AMag(2k+1), and the top bin's real part from
        ' AMag(1).
        Dim AMag(0 To 2 * NumFFTPts_ - 1) As Double
        ReDim system_.LogData(0 To system_.NumLogPts - 1, 0 To NumMeasAngles - 1)
        ' Bins 0 to NumFFTPts_, so NumFFTPts_ + 1 entries; with 512 points that is 513.
        ReDim FFTData(0 To NumFFTPts_)
        Dim LogData(0 To system_.NumLogPts - 1) As Complex
        Try
            With system_
                ' One peak is shared by all angles and is taken over bins 1 to NumFFTPts_ - 1
                ' only. Bin 0 is forced to zero and the top bin is never compared.
                Dim psurMax As Double = 0.0
                Dim IFreq, IAngle As Integer
                LinToLogInterp = "OK"
                For IAngle = 0 To NumMeasAngles - 1
                    Impulse.CurAng = IAngle
                    For IFreq = 0 To 2 * NumFFTPts_ - 1
                        Impulse.CurNum = IFreq 'auto updates curans which is used in .value
                        AMag(IFreq) = Impulse.Value
                    Next IFreq

                    FFT(AMag, 2 * NumFFTPts_)
                    FFTData(0) = Complex.Zero
                    For IFreq = 1 To NumFFTPts_ - 1
                        FFTData(IFreq).Real = AMag(2 * IFreq)
                        FFTData(IFreq).Imag = AMag(2 * IFreq + 1)
                        If FFTData(IFreq).mag > psurMax Then
                            psurMax = FFTData(IFreq).mag
                        End If
                    Next IFreq
                    FFTData(NumFFTPts_).Real = AMag(1)
                    FFTData(NumFFTPts_).Imag = 0.0

                    ' Gets the first element of each array together with the point counts and
                    ' DeltaF_, and fills LogData for the current angle.
                    Call LinToLog(FFTData(0), DeltaF_, NumFFTPts_, LogData(0), .NumLogPts, Freqs(0))
                    For IFreq = 0 To .NumLogPts - 1
                        .LogData(IFreq, IAngle) = LogData(IFreq)
                    Next
                Next IAngle
                ' Normalising waits until every angle has been transformed, because psurMax is
                ' only final then. With UseReal_ set, each value is replaced by its magnitude over
                ' the peak and the phase is dropped.
                For IAngle = 0 To NumMeasAngles - 1
                    For IFreq = 0 To .NumLogPts - 1
                        If UseReal_ Then
                            .LogData(IFreq, IAngle).Real = .LogData(IFreq, IAngle).mag / psurMax
                            .LogData(IFreq, IAngle).Imag = 0.0
                        Else
                            .LogData(IFreq, IAngle) = .LogData(IFreq, IAngle) / psurMax
                        End If
                    Next
                Next
                If Modal_ IsNot Nothing Then
                    ' Replaces "OK" with CalcSpatial's own result string.
                    LinToLogInterp = Modal_.CalcSpatial()
                End If
                ' Each of the two later stages advances the progress bar by 10.
                clsMain.PBprogress.Value += 10
                If PolarMap_ IsNot Nothing Then
                    .UpdateDataSet()
                End If
                clsMain.PBprogress.Value += 10
                ' Resets the impulse cursor to the first angle once every angle has been read.
                Impulse.CurAng = 0
            End With
        Catch exc As ApplicationException
            ' Whatever was written to system_.LogData before the exception stays in place.
            LinToLogInterp = exc.Message
            MsgBox("Error", 0, ToString)
        End Try

    End Function
End Class
