' Shared numeric helpers: unit-conversion and angle constants, a Complex value type whose
' operators do ordinary complex arithmetic on two Doubles, the Freqs table that SetAngles fills
' with the log-spaced frequency grid, and FMT, DB and DbToLin for display strings and decibel
' conversion. The Complex layout is also what the MeasCalcs.dll entry points receive by reference.
Option Strict On
Option Explicit On

Imports System.Math

Module ModNumerical

    Public Const PI As Double = 3.1415926535897931
    Public Const PI_O_2 As Double = PI / 2
    Public Const DEGREE_TO_RADIAN As Double = PI / 180
    Public Const DEG_PER_RAD As Double = 360 / (2 * PI)
    Public Const LITERS_TO_M3 As Double = 0.001
    Public Const CM_to_M As Double = 0.01
    Public Const VerySmall As Double = 1.0E-29
    Public Const MAX_ANGLE_POINT As Integer = 45

    ''' <summary>
    ''' Fields stay in Real-then-Imag order; VB structures are laid out sequentially, so this pair
    ''' of Doubles is exactly what the native routines read and write.
    ''' </summary>
    Public Structure Complex
        Public Real As Double
        Public Imag As Double

        ''' <summary>
        ''' Assigns through the implicit return variable, yielding a Complex with both parts 0, the
        ''' same as the default value.
        ''' </summary>
        Public Shared ReadOnly Property Zero() As Complex
            Get
                Zero.Real = 0
                Zero.Imag = 0
            End Get
        End Property
        Function mag() As Double
            mag = Math.Sqrt(Real * Real + Imag * Imag)
        End Function
        Function magsq() As Double
            magsq = Real * Real + Imag * Imag
        End Function

        ''' <summary>
        ''' Example: (1+2i)*(3+4i) gives real 3-8 = -5 and imag 4+6 = 10.
        ''' </summary>
        Public Shared Operator *(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim c As New Complex
            c.Real = a.Real * b.Real - a.Imag * b.Imag
            c.Imag = a.Real * b.Imag + a.Imag * b.Real
            Return c
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim c As New Complex
            c.Real = a.Real - b.Real
            c.Imag = a.Imag - b.Imag
            Return c
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim c As New Complex
            c.Real = a.Real + b.Real
            c.Imag = a.Imag + b.Imag
            Return c
        End Operator

        Public Shared Operator *(ByVal a As Double, ByVal b As Complex) As Complex
            Dim c As New Complex
            c.Real = a * b.Real
            c.Imag = a * b.Imag
            Return c
        End Operator
        ''' <summary>
        ''' Multiplies by the conjugate of b and divides by |b|²; e.g. (1+2i)/(1+1i): denom 2, real
        ''' (1+2)/2 = 1.5, imag (2-1)/2 = 0.5. A zero b follows Double rules and yields NaN or
        ''' Infinity rather than an exception.
        ''' </summary>
        Public Shared Operator /(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim c As New Complex
            Dim denom As Double
            denom = (b.Real * b.Real) + (b.Imag * b.Imag)
            c.Real = (a.Real * b.Real + a.Imag * b.Imag) / denom
            c.Imag = (a.Imag * b.Real - a.Real * b.Imag) / denom
            Return c
        End Operator
        'complex=complex/double
        Public Shared Operator /(ByVal a As Complex, ByVal b As Double) As Complex
            Dim c As New Complex
            c.Real = (a.Real / b)
            c.Imag = (a.Imag / b)
            Return c
        End Operator

    End Structure
    ''' <summary>
    ''' Holds LogMaxPts elements.
    ''' </summary>
    Public Freqs(LogMaxPts - 1) As Double
    ''' <summary>
    ''' SetAngles writes Freqs(0) through Freqs(system_.NumLogPts-1), so NumLogPts must not exceed
    ''' this value.
    ''' </summary>
    Public Const LogMaxPts As Integer = 200
    ''' <summary>
    ''' Picks a format by magnitude band: 0 gives "0", magnitudes at or above 999 or below 0.001 use
    ''' scientific notation, and the digits after the point grow as the value shrinks, e.g. 3.14159
    ''' through "#.00" gives "3.14" and 0.25 through ".00" gives ".25".
    ''' </summary>
    Public Function FMT(ByVal Number As Single) As String
        Dim buff As String

        If Number = 0 Then
            buff = "0"
        ElseIf (Math.Abs(Number) >= 999) Or (Math.Abs(Number) < LITERS_TO_M3) Then
            buff = Format(Number, "Scientific")
        ElseIf Math.Abs(Number) >= 100 Then
            buff = Format(Number, "###.")
        ElseIf (Math.Abs(Number) >= 10) Then
            buff = Format(Number, "##.0")
        ElseIf (Math.Abs(Number) >= 1) Then
            buff = Format(Number, "#.00")
        ElseIf (Math.Abs(Number) >= 0.1) Then
            buff = Format(Number, ".00")
        ElseIf (Math.Abs(Number) >= CM_to_M) Then
            buff = Format(Number, ".000")
        Else
            buff = " "
        End If
        FMT = buff
    End Function

    ''' <summary>
    ''' Power-style level 10·log10(value/YRef), e.g. value 100 with YRef 1 gives 20. Values at or
    ''' below VerySmall, including zero and negatives, return the -200 floor instead of letting
    ''' Log10 produce -Infinity or NaN.
    ''' </summary>
    Public Function DB(ByRef value As Double, ByRef YRef As Double) As Double
        If value > VerySmall Then
            DB = 10 * Math.Log10(value / YRef)
        Else
            DB = -200
        End If
    End Function
    ''' <summary>
    ''' Amplitude conversion with 20 in the divisor: 6 gives 10^0.3 ≈ 1.995 and -20 gives 0.1.
    ''' </summary>
    Public Function DbToLin(ByVal value As Double) As Double
        DbToLin = Math.Pow(10, value / 20)
    End Function

End Module
