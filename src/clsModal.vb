' Holds the modal coefficients derived from the normalised log-frequency measurements and
' evaluates power, polar and velocity values from them. CalcSpatial sizes modalData as log
' frequencies by coefficients and fills it through CalSpatial, using the Measure_ and source_
' settings; it then records the largest magnitude in LogRef_. It needs system_.LogData filled
' first, which clsMeasure.LinToLogInterp does before calling it. The indexed and read-only
' properties read modalData using Freqs, NumCoef_ and the Current selectors, so NumCoef_ must
' still match the size from the last CalcSpatial.
Option Explicit On

Public Class clsModal
    Friend modalData(,) As Complex
    Private test As String
    Private error_ As Integer
    Private error_text As String
    Public Enum ODE_Error
        SPATIAL_OK
        ODESMALLSTEP
        ODESTEPS
    End Enum
    Private LogRef_ As Double = 1
    Private FieldR_ As Double = 10
    Private NumCoef_ As Integer = 20
    Private CurrentTime_ As Double = 0.0
    Private PwrValue_ As Double
    Private CurrentCoef_ As Integer = 0
    Private CurrentFreq_ As Integer = 0
    Private CurrentAngle_ As Integer
    Private Scale_ As Double
    Private Operational_ As Boolean = False

    Public Property LogRef() As Double
        Get
            Return LogRef_
        End Get
        Set(ByVal Value As Double)
            LogRef_ = Value
        End Set
    End Property
    Public Property FieldR() As Double
        Get
            Return FieldR_
        End Get
        Set(ByVal Value As Double)
            FieldR_ = Value
            XMLData.Param(4).value = Value
        End Set
    End Property
    Public Property NumCoef() As Integer
        Get
            Return NumCoef_
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 1 to 30 leave NumCoef_, and the stored setting, unchanged.
            If Value >= 1 And Value <= 30 Then
                NumCoef_ = Value
            End If
            ' The slot is written even when the value is rejected, so it always holds the count
            ' that is in effect.
            XMLData.Param(3).value = NumCoef_
        End Set
    End Property
    Public Property CurrentTime() As Double
        Get
            Return CurrentTime_
        End Get
        Set(ByVal Value As Double)
            CurrentTime_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Default property, so modal(i) returns the power at log frequency i, computed from that
    ''' frequency's coefficient row starting at column 0.
    ''' </summary>
    Default Public ReadOnly Property PwrValue(ByVal ifreq As Integer) As Double
        Get
            Return CalPower(modalData(ifreq, 0), NumCoef_, Freqs(ifreq), source_.SphereRadius)
        End Get
    End Property
    Public Property CurrentCoef() As Integer
        Get
            Return CurrentCoef_
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range indices are ignored. Lowering NumCoef later does not re-clamp a value
            ' already stored here.
            If Value >= 0 And Value < NumCoef_ Then
                CurrentCoef_ = Value
            End If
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

    Public Property CurrentAngle() As Integer
        Get
            Return CurrentAngle_
        End Get
        Set(ByVal Value As Integer)
            CurrentAngle_ = Value
        End Set
    End Property
    Public ReadOnly Property ModalMag() As Double
        Get
            ' Both selectors index modalData directly, so CurrentFreq_ must be below NumLogPts and
            ' CurrentCoef_ below the coefficient count of the last CalcSpatial.
            Return modalData(CurrentFreq_, CurrentCoef_).mag * Scale_
        End Get
    End Property
    Friend ReadOnly Property PolarValue(ByVal iangle As Integer, ByVal ifreq As Integer, ByVal time As Double, ByVal fieldPt As Double) As Complex
        Get
            ' Scales iangle so that 0 gives 0 and MAX_ANGLE_POINT gives PI_O_2.
            Dim Angle As Double = PI_O_2 * iangle / MAX_ANGLE_POINT

            Return CalPolar(modalData(ifreq, 0), NumCoef_, Angle, Freqs(ifreq), fieldPt, source_.SphereRadius) * ComplexTime(time)
        End Get
    End Property
    Friend ReadOnly Property PolarVelocity(ByVal ifreq As Integer, ByVal angle As Double) As Double
        Get
            'current angle not used to calc polar velocity 
            Return CalVelocity(modalData(ifreq, 0), NumCoef_, angle, Freqs(ifreq), Measure_.MeasureRadius).mag
        End Get
    End Property
    Friend Function ComplexTime(ByVal T As Double) As Complex
        Dim V As Double
        Dim C As Complex
        ' One full cycle per unit of T. For example, T = 0.25 gives V = pi/2, so Real = 1 and Imag
        ' is about 0; T = 0 gives (0, 1).
        V = 2 * Math.PI * T
        C.Real = Math.Sin(V)
        C.Imag = Math.Cos(V)
        Return C
    End Function

    Public ReadOnly Property Scale() As Double
        Get
            Return Scale_
        End Get
    End Property
    Public ReadOnly Property Operational() As Boolean
        Get
            Return Operational_
        End Get
    End Property
    Public Function CalcSpatial() As String
        ' ReDim discards the previous coefficients, so if CalSpatial fails, readers see zero
        ' values rather than old results.
        ReDim modalData(0 To system_.NumLogPts - 1, 0 To NumCoef - 1)
        Dim ICoef As Integer
        Dim IFreq As Integer
        Dim psurMax As Double
        With system_
            Try
                ' Passes the first element of LogData and of modalData with their sizes, plus
                ' Measure_'s radius, transition frequency and gain, source_'s radii, Resonance and
                ' Q, and the dipole checkbox state.
                CalSpatial(.LogData(0, 0), angles, Measure_.NumMeasAngles, Freqs, .NumLogPts, modalData(0, 0), NumCoef, _
                    Measure_.MeasureRadius, Measure_.TransFreq, Measure_.LFGain, source_.SphereRadius, source_.SourceRadius, source_.Resonance, source_.Q, clsMain.CBDipole.CheckState)

                psurMax = 0.0
                For ICoef = 0 To NumCoef - 1
                    For IFreq = 0 To .NumLogPts - 1
                        If modalData(IFreq, ICoef).mag > psurMax Then
                            psurMax = modalData(IFreq, ICoef).mag
                        End If
                    Next
                Next
                ' LogRef_ becomes the largest magnitude over every frequency and coefficient, or 0
                ' if all are zero.
                LogRef_ = psurMax
                CalcSpatial = "OK"
            Catch exc As System.ApplicationException
                ' On an ApplicationException, LogRef_ keeps its earlier value and modalData holds
                ' whatever CalSpatial wrote; other exceptions propagate to the caller.
                CalcSpatial = exc.Message

            End Try

        End With

    End Function
End Class
