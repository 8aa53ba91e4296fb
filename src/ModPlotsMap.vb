' Shared drawing state for the plots: axis, tick and gap spacing constants, the dB scale limits
' and contour levels, and the pens, font and colours that plotting routines read from these module
' fields. It also holds the global PolarMap_ and system_ instances. Each pen is a single shared
' object, so a change such as the dash pattern Setup_plots puts on PenThinDotGray is seen by every
' drawing that uses it.
Option Explicit On
Option Strict On


Module ModPlotsMap

    Public Enum MapPlotTypes
        POLAR_MAP = 0
        POLAR_ANGLE = 1
        POLAR_FREQ = 2
    End Enum

    Public PolarMap_ As ucPolarMap
    Public system_ As ClsSystem

    Public Const NUMBER_DEC As Integer = 3
    Public Const LOWEST_DEC As Integer = 1

    Public Const X_TICK As Single = 7
    Public Const AXIS_ORIGIN As Single = 0

    Public Const Y_MIN_ANGLE As Integer = -90
    Public Const Y_MAX_ANGLE As Integer = 90
    Public Const AXIS_LOC As Integer = 40

    ''' <summary>
    ''' Default vertical range of the spectral and mode plots, 42 dB from +6 down to -36;
    ''' Setup_plots copies these into YMax and YMin, and they are not constants.
    ''' </summary>
    Public ScaleTop As Single = 6
    Public ScaleBot As Single = -36

    'Fixed Levels
    Public LineLevels() As Single = {2, 0, -2, _
                              -4, -6, -8, -10, -12, -18, -24, -30}

    ''' <summary>
    ''' Module initializers run in declaration order, so LineLevels is already filled here and this
    ''' evaluates to 11; NumColorLevels is computed the same way and comes to 6.
    ''' </summary>
    Friend NumLineLevels As Integer = LineLevels.Length
    Friend ColorLevels() As Single = {0, -6, -12, -18, -24, -30}
    Friend NumColorLevels As Integer = ColorLevels.Length
    Public Const TICK As Integer = 10
    Public Const AXIS As Integer = 40
    Public Const GAP As Integer = 20
    Public Const MAPTICK As Integer = 5
    Public Const MAPAXIS As Integer = 30
    Public Const MAPGAP As Integer = 10
    Public Const SMALLGAP As Integer = 4
    Public diafile As Object
    ''' <summary>
    ''' A reference of 1 makes DB(value, DbRef) equal to 10·log10(value).
    ''' </summary>
    Public Const DbRef As Double = 1
    Public Const MINANGLE As Integer = -90
    Public Const MAXANGLE As Integer = 90
    Public Const ANGLESTEP As Integer = 12
    Public Const DBSTEP As Integer = 8
    Public Cursor_freq, Cursor_angle As Integer
    Public Xloc, Yloc As Single
    Public Const CURSORBOX As Single = 3.0#
    Public Const MilliSec As Integer = 1000

    ''' <summary>
    ''' Thirteen entries, indices 0 to 12.
    ''' </summary>
    Public LineColors() As Color = {Color.Red, Color.Green, Color.Blue, Color.Orange, _
                                     Color.Yellow, Color.Purple, Color.Cyan, Color.Magenta, _
                                     Color.DarkOrchid, Color.HotPink, Color.AntiqueWhite, Color.DarkSeaGreen, _
                                     Color.Navy}
    Public PenThickWhite As New Pen(Color.White, 2)
    ''' <summary>
    ''' Alpha 255 with zero RGB, an opaque black pen one pixel wide.
    ''' </summary>
    Public pen_cursor As New Pen(Color.FromArgb(255, 0, 0, 0), 1)
    Public penThinBlack As New Pen(Color.DarkGray, 0.5!)
    Public PenThinDotGray As New Pen(Color.Gray, 0.5!)
    Public PenThickBlack As New Pen(Color.Black, 2)
    Public PenThickRed As New Pen(Color.Red, 2)
    Public PenCursorPolarMap As New Pen(Color.Red, 1)
    Public GridPenSolid As New Pen(Color.Black, 2)
    Public GridPenDash As New Pen(Color.Gray, 0.5!)

    ''' <summary>
    ''' Size 11 in GraphicsUnit.Pixel, so text height is fixed in pixels and is not scaled by
    ''' display DPI the way point sizes are.
    ''' </summary>
    Public font_ As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    ''' <summary>
    ''' Three stops: opaque black, opaque red and a mid grey of 150,150,150.
    ''' </summary>
    Public GradColors As Color() = New Color() {Color.FromArgb(255, 0, 0, 0), _
                                 Color.FromArgb(255, 255, 0, 0), _
                                 Color.FromArgb(255, 150, 150, 150)}


    Public FileNames() As String
    Public Descrip() As String
    Public Enum colorSchema
        brightness = 0
        Contrast
    End Enum

End Module
