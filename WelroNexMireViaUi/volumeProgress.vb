' Draws a horizontal level meter as a row of fixed-width bars, with the number of bars set by the
' control's width. LevelLow and LevelHigh, as percentages of the bar count, split the bars into
' blue, yellow and red bands. Bars below the position scaled from Value within MinValue to
' MaxValue are drawn bright and the rest dark. Only setting Value requests a repaint; the other
' properties take effect on the next paint.
Option Explicit
Option Strict


Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.UserControl
Imports System.Drawing
Imports System.Drawing.Drawing2D


Public Class VolumeProgress

#Region "Declarations"

    Private iMin As Integer = 0
    Private iMax As Integer = 255
    Private iValue As Integer
    ''' <summary>
    ''' These are percentages of the bar count, not of the value range.
    ''' </summary>
    Private _LevelLow As Integer = 70
    Private _LevelHigh As Integer = 80
    Private _BorderShow As Boolean = False
    Private _BorderColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _ColorLowInactive As System.Drawing.Color
    Private _ColorLowActive As System.Drawing.Color
    Private _ColorMiddleInactive As System.Drawing.Color
    Private _ColorMiddleActive As System.Drawing.Color


#End Region

#Region "Properties"

    Public Property MinValue() As Integer
        Get
            Return iMin
        End Get
        Set(ByVal Value As Integer)
            iMin = Value
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return iMax
        End Get
        Set(ByVal Value As Integer)
            iMax = Value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return iValue
        End Get
        Set(ByVal Value As Integer)
            iValue = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LevelLow() As Integer
        Get
            Return _LevelLow
        End Get
        Set(ByVal Value As Integer)
            _LevelLow = Value
        End Set
    End Property

    Public Property LevelHigh() As Integer
        Get
            Return _LevelHigh
        End Get
        Set(ByVal Value As Integer)
            _LevelHigh = Value
        End Set
    End Property

    Public Property BorderShow() As Boolean
        Get
            Return _BorderShow
        End Get
        Set(ByVal Value As Boolean)
            _BorderShow = Value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
        End Set
    End Property

    Public Property ColorLowInactive() As Color
        Get
            Return _ColorLowInactive
        End Get
        Set(ByVal Value As Color)
            _ColorLowInactive = Value
        End Set
    End Property

    Public Property ColorLowActive() As Color
        Get
            Return _ColorLowActive
        End Get
        Set(ByVal Value As Color)
            _ColorLowActive = Value
        End Set
    End Property

    Public Property ColorMiddleInactive() As Color
        Get
            Return _ColorMiddleInactive
        End Get
        Set(ByVal Value As Color)
            _ColorMiddleInactive = Value
        End Set
    End Property

    Public Property ColorMiddleActive() As Color
        Get
            Return _ColorMiddleActive
        End Get
        Set(ByVal Value As Color)
            _ColorMiddleActive = Value
        End Set
    End Property

#End Region

#Region "OnPaint"

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        MyBase.OnPaint(e)
        Dim LevelWidth As Integer
        Dim LevelIndex As Integer
        Dim LevelMarginX As Integer
        Dim LevelMarginY As Integer
        Dim LevelLowPos As Integer
        Dim LevelHighPos As Integer
        Dim ValuePos As Integer
        Dim i As Integer
        Dim Brush1 As Brush
        Dim Brush2 As Brush
        Dim BrushActive As Brush
        Dim g As Graphics = e.Graphics


        g.SmoothingMode = SmoothingMode.AntiAlias
        If _BorderShow Then
            Using objPen As New Pen(_BorderColor)
                g.DrawRectangle(objPen, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If

        Dim WidthLevel As Integer = 6
        LevelMarginY = 1
        ' Each bar is 6 px wide with 1 px on each side, an 8 px pitch, so a 200 px control holds
        ' 200 \ 8 = 25 bars.
        LevelIndex = WidthLevel + 2 * LevelMarginY
        LevelWidth = Me.Width \ LevelIndex
        ' Band edges are bar indices: with 25 bars, 17.5 rounds to 18 (Math.Round rounds halves to
        ' even) and LevelHigh gives 20, so bars 0–17 are blue, 18–19 yellow and 20–24 red.
        LevelLowPos = CType(System.Math.Round((LevelWidth * _LevelLow) / 100.0), Integer)
        LevelHighPos = CType(System.Math.Round((LevelWidth * _LevelHigh / 100.0)), Integer)
        ' Value is scaled over LevelWidth+1 steps so that the minimum lights no bar and the
        ' maximum lights every bar; with 25 bars and a range of 0–255, Value 128 gives
        ' round(26*128/256) = 13, and Value 255 gives 26.
        ValuePos = CType(System.Math.Round(((LevelWidth + 1) * (iValue - iMin)) / (iMax - iMin + 1)), Integer)
        LevelMarginX = 0
        Brush2 = New SolidBrush(Color.FromArgb(0, 0, 128))
        Brush1 = New SolidBrush(Color.FromArgb(64, 64, 255))
        ' A band whose end index is not above its start, such as LevelHigh not greater than
        ' LevelLow, draws no bars.
        For i = 0 To LevelLowPos - 1
            If i < ValuePos Then
                BrushActive = Brush1
            Else
                BrushActive = Brush2
            End If
            ' The x position is 1 px plus 8 px per bar, and each bar is the control's height less
            ' 1 px at the top and bottom.
            g.FillRectangle(BrushActive, (i * LevelIndex + LevelMarginY), LevelMarginY, WidthLevel, Me.Height - 2 * LevelMarginY)
        Next i
        Brush1.Dispose()
        Brush2.Dispose()
        Brush2 = New SolidBrush(Color.FromArgb(128, 128, 0))
        Brush1 = New SolidBrush(Color.FromArgb(255, 255, 0))
        For i = LevelLowPos To LevelHighPos - 1
            If i < ValuePos Then
                BrushActive = Brush1
            Else
                BrushActive = Brush2
            End If
            g.FillRectangle(BrushActive, (i * LevelIndex + LevelMarginY), LevelMarginY, WidthLevel, Me.Height - 2 * LevelMarginY)
        Next i
        Brush1.Dispose()
        Brush2.Dispose()

        Brush2 = New SolidBrush(Color.FromArgb(128, 0, 0))
        Brush1 = New SolidBrush(Color.FromArgb(255, 0, 0))
        For i = LevelHighPos To LevelWidth - 1
            If i < ValuePos Then
                BrushActive = Brush1
            Else
                BrushActive = Brush2
            End If
            g.FillRectangle(BrushActive, (i * LevelIndex + LevelMarginY), LevelMarginY, WidthLevel, Me.Height - 2 * LevelMarginY)
        Next i
        Brush1.Dispose()
        Brush2.Dispose()

    End Sub

#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Together these styles render OnPaint into an off-screen buffer, which avoids flicker
        ' when Value changes often.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

    End Sub

End Class
