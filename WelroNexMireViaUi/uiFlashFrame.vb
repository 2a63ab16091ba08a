' Draws a blinking rectangular frame around or inside a chosen Windows Forms control. Two timers
' drive the blink: the main timer shows the frame and starts the short timer, which hides it
' again, so the frame is visible for FlashLong milliseconds out of every FlashIntervall. The frame
' is drawn in the Paint event of either the control itself or its parent, as chosen by
' InsideConotrol. The frame rectangle is recomputed whenever the control or that paint target
' moves or resizes. Setup waits until the control has a parent or top-level control, and until
' then bInitialized keeps all timer and handler work switched off.
Option Explicit
Option Strict

Imports System.Drawing
Imports System.Drawing.Drawing2D


Partial Public Class uiFlashFrame
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' cntrl is the highlighted control; cntrlFlash is the control whose Paint event draws the
    ''' frame, either cntrl or its parent.
    ''' </summary>
    Private cntrl, cntrlFlash As Control
    ''' <summary>
    ''' tmFlash shows the frame every FlashIntervall ms; tmFlashLong hides it FlashLong ms later and
    ''' then stops itself.
    ''' </summary>
    Private tmFlash, tmFlashLong As Timer
    Private colBorder As Color = Color.Red
    Private iBorderWidth As Integer = 2
    Private iFlashIntervall As Integer = 500
    Private bFlashEnabled As Boolean
    Private iFlashLong As Integer = 150
    Private bInsideControl As Boolean = False

    Private rectFrame As Rectangle
    ''' <summary>
    ''' Only the two timer ticks change this flag, and the Paint handler draws the frame only while
    ''' it is True.
    ''' </summary>
    Private bPaintFrame As Boolean = False
    ''' <summary>
    ''' Until InitParent sets this, property setters only store their values and no timer or event
    ''' is touched.
    ''' </summary>
    Private bInitialized As Boolean = False
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Sub New()
        MyBase.New()
        bInitialized = False
        SetDisposeHandler()

    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Sub New(ByVal ControlObject As Control)
        Me.New()
        Init(ControlObject)
    End Sub

    Private Sub SetDisposeHandler()
        AddHandler Me.Disposed, AddressOf uiFlashFrame_Disposed
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub Init(ByVal ControlObject As Control)
        ' Unhooks the previous control, paint target and timers first, so that assigning a new
        ' control neither leaves the old one calling in nor doubles the handlers.
        [RemoveHandler]()

        cntrl = ControlObject
        If cntrl IsNot Nothing Then
            InitFlashTimer()
            ' A control that is not yet placed on a form cannot pick its paint target, so setup
            ' waits for ParentChanged; otherwise it completes now.
            If (cntrl.Parent Is Nothing) AndAlso (cntrl.TopLevelControl Is Nothing) Then
                AddHandler cntrl.ParentChanged, AddressOf cntrl_ParentChanged
            Else
                InitParent()
            End If
        End If

    End Sub

    Private Sub InitParent()
        ' Must come first, because InitFlashControl, InitHandler and the setters run by
        ' SetProperties all skip their work while it is False.
        bInitialized = True
        InitFlashControl()
        InitHandler()
        SetRectangle()
        SetProperties()
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub InitFlashControl()
        If bInitialized Then
            ' The old target's handlers are removed before a new one is chosen, so toggling
            ' InsideConotrol does not draw the frame twice.
            If cntrlFlash IsNot Nothing Then
                RemoveHandler cntrlFlash.SizeChanged, AddressOf cntrlFlash_SizeChanged
                RemoveHandler cntrlFlash.Paint, AddressOf cntrlFlash_Paint
            End If
            ' The parent is used only when one exists and inside mode is off; with no parent the
            ' frame falls back to cntrl, and bInsideControl is set to True to match.
            If (cntrl.Parent IsNot Nothing) And Not bInsideControl Then
                cntrlFlash = cntrl.Parent
                bInsideControl = False
                AddHandler cntrlFlash.SizeChanged, AddressOf cntrlFlash_SizeChanged
            Else
                cntrlFlash = cntrl
                bInsideControl = True
            End If
            AddHandler cntrlFlash.Paint, AddressOf cntrlFlash_Paint
        End If
    End Sub

    Private Sub InitFlashTimer()
        ' Any earlier timers are disposed, so reassigning Control does not leave extra timers
        ' behind.
        If tmFlash IsNot Nothing Then tmFlash.Dispose()
        If tmFlashLong IsNot Nothing Then tmFlashLong.Dispose()
        tmFlash = New Timer
        tmFlash.Interval = iFlashIntervall

        tmFlashLong = New Timer
        tmFlashLong.Interval = iFlashLong
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub InitHandler()
        If bInitialized Then
            AddHandler tmFlash.Tick, AddressOf tmFlash_Tick
            AddHandler tmFlashLong.Tick, AddressOf tmFlashLong_Tick
            AddHandler cntrl.SizeChanged, AddressOf cntrl_SizeChanged
            AddHandler cntrl.Move, AddressOf cntrl_Move
        End If
    End Sub

    Private Sub [RemoveHandler]()
        If cntrlFlash IsNot Nothing Then
            RemoveHandler cntrlFlash.SizeChanged, AddressOf cntrlFlash_SizeChanged
            RemoveHandler cntrlFlash.Paint, AddressOf cntrlFlash_Paint
        End If
        If tmFlash IsNot Nothing Then
            RemoveHandler tmFlash.Tick, AddressOf tmFlash_Tick
        End If
        If tmFlashLong IsNot Nothing Then
            RemoveHandler tmFlashLong.Tick, AddressOf tmFlashLong_Tick
        End If
        If cntrl IsNot Nothing Then
            RemoveHandler cntrl.ParentChanged, AddressOf cntrl_ParentChanged
            RemoveHandler cntrl.SizeChanged, AddressOf cntrl_SizeChanged
            RemoveHandler cntrl.Move, AddressOf cntrl_Move
        End If
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub SetProperties()
        ' Each property is assigned to itself to re-run its setter now that bInitialized is True,
        ' which pushes values stored before initialisation into the timers.
        FlashEnabled = FlashEnabled
        FlashIntervall = FlashIntervall
        FlashLong = FlashLong
    End Sub
    ''' <summary>
    ''' The frame in cntrlFlash's coordinates: along the inside of cntrl's client area, or around
    ''' cntrl's bounds on its parent. The pen is centred on the line, hence the half width.
    ''' </summary>
    Private Sub SetRectangle()
        If cntrl Is Nothing Then Return
        Dim iHalf As Integer = iBorderWidth \ 2
        If bInsideControl Then
            rectFrame = New Rectangle(iHalf, iHalf, cntrl.ClientSize.Width - iBorderWidth, cntrl.ClientSize.Height - iBorderWidth)
        Else
            rectFrame = Rectangle.Inflate(cntrl.Bounds, iHalf, iHalf)
        End If
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Public Property Control() As Control
        Get
            Return cntrl
        End Get
        Set(ByVal Value As Control)
            Init(Value)
        End Set
    End Property

    Public Property InsideConotrol() As Boolean
        Get
            Return bInsideControl
        End Get
        Set(ByVal Value As Boolean)
            bInsideControl = Value
            ' Switches the paint target and recomputes the frame for the new mode; before
            ' initialisation only the rectangle changes.
            InitFlashControl()
            SetRectangle()
        End Set
    End Property

    Public Property FlashLong() As Integer
        Get
            Return iFlashLong
        End Get
        Set(ByVal Value As Integer)
            ' FlashLong must stay below FlashIntervall so the frame is hidden before the next
            ' show; other values are ignored. With an interval of 500, setting 600 leaves
            ' FlashLong at 150.
            If Value < iFlashIntervall Then
                iFlashLong = Value
                If bInitialized Then tmFlashLong.Interval = iFlashLong
            End If
        End Set
    End Property

    Public Property FlashEnabled() As Boolean
        Get
            Return bFlashEnabled
        End Get
        Set(ByVal Value As Boolean)
            bFlashEnabled = Value
            If bInitialized Then tmFlash.Enabled = bFlashEnabled
        End Set
    End Property

    Public Property FlashIntervall() As Integer
        Get
            Return iFlashIntervall
        End Get
        Set(ByVal Value As Integer)
            ' FlashIntervall follows the same rule in reverse: with FlashLong at 150, setting 100
            ' keeps the current interval.
            If Value > iFlashLong Then
                iFlashIntervall = Value
                If bInitialized Then tmFlash.Interval = iFlashIntervall
            End If
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return colBorder
        End Get
        Set(ByVal Value As Color)
            ' The new colour appears on the next paint, because no refresh is requested here.
            colBorder = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return iBorderWidth
        End Get
        Set(ByVal Value As Integer)
            iBorderWidth = Value
            ' The frame's inset and inflation both depend on the width, so the rectangle is
            ' recomputed at once; for example, a width of 4 inflates cntrl's bounds by 2 px on
            ' each side.
            SetRectangle()
        End Set
    End Property
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub DeInit()
        If tmFlash IsNot Nothing Then
            tmFlash.Enabled = False
            tmFlash.Dispose()
        End If
        If tmFlashLong IsNot Nothing Then
            tmFlashLong.Enabled = False
            tmFlashLong.Dispose()
        End If
        [RemoveHandler]()
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub tmFlash_Tick(ByVal sender As Object, ByVal e As EventArgs)
        bPaintFrame = True

        ' Refresh paints synchronously, so the frame is on screen before the hide timer starts.
        cntrlFlash.Refresh()
        tmFlashLong.Enabled = True
    End Sub

    Private Sub tmFlashLong_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Disabling the short timer first makes it fire only once per flash, until tmFlash starts
        ' it again.
        tmFlashLong.Enabled = False
        bPaintFrame = False
        cntrlFlash.Refresh()
    End Sub
    '------------------------------------------------------------------------
    '------------------------------------------------------------------------
    Private Sub cntrl_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetRectangle()
        cntrl.Refresh()
    End Sub

    Private Sub cntrl_Move(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the position has changed, which matters in outside mode, where rectFrame is in
        ' parent coordinates.
        SetRectangle()
    End Sub


    Private Sub cntrlFlash_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetRectangle()
        cntrlFlash.Refresh()
    End Sub

    Private Sub cntrlFlash_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Using pen As Pen = New Pen(colBorder, iBorderWidth)
            ' Paint runs on every repaint of the target; while bPaintFrame is False nothing is
            ' drawn, so the normal repaint erases the frame.
            If bPaintFrame Then
                With e.Graphics
                    .DrawRectangle(pen, rectFrame)
                End With
            End If
        End Using
    End Sub

    Private Sub cntrl_ParentChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Unhooked first so that later parent changes do not run InitParent again and add
        ' duplicate handlers.
        RemoveHandler cntrl.ParentChanged, AddressOf cntrl_ParentChanged
        InitParent()
    End Sub

    Private Sub uiFlashFrame_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        ' Stops and releases both timers and unhooks every event, so the controls no longer call
        ' into this component after disposal.
        DeInit()
    End Sub


End Class
