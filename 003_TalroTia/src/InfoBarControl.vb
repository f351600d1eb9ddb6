' Shows stacked text messages in a templated WPF bar that opens, grows and can close itself.
' Callers use ShowError, ShowWarning, ShowInfo or ShowSuccess, which set InfoType, append a
' MessageText to Lines and set IsOpen. Each change to Lines recomputes a target height and
' animates the template's border, and switches to a scrollbar once MaxLines is exceeded. A single
' DispatcherTimer closes the bar after Delay when AutoClose is set; hovering stops it, leaving
' restarts it, and closing clears Lines. IgnoreMouse is set by the close command and reset when
' the control becomes invisible, and it keeps the hover handlers from reopening the bar.
Imports System
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Linq
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Media.Animation

<TemplatePart(Name:=InfoBarControl.PART_Border, Type:=GetType(Border))>
Public Class InfoBarControl
    Inherits Control


    ''' <summary>
    ''' One countdown shared by IsOpen_Changed, the mouse handlers and the Show methods; each
    ''' restart does Stop, set Interval, Start so the full Delay runs again from that moment.
    ''' </summary>
    Private WithEvents timer As New DispatcherTimer
    ''' <summary>
    ''' Set by the close command and cleared only when IsVisible turns False; while True the
    ''' MouseEnter and MouseLeave handlers do nothing.
    ''' </summary>
    Private IgnoreMouse As Boolean = False

    ''' <summary>
    ''' Name the template must give the Border whose Tag is animated; a template without it leaves
    ''' Border Nothing and height animation is skipped.
    ''' </summary>
    Friend Const PART_Border As String = "PART_Border"

    Private Property Border As Border

    ''' <summary>
    ''' Looked up by the fixed name "lBox"; used to toggle the vertical scrollbar and to freeze the
    ''' list's MaxHeight.
    ''' </summary>
    Private Property lBox As ListBox

    ''' <summary>
    ''' find the template part(s) that we need
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()

        MyBase.OnApplyTemplate()

        ' TryCast yields Nothing when the template lacks a part of that name or type.
        Border = TryCast(GetTemplateChild(InfoBarControl.PART_Border), Border)
        lBox = TryCast(GetTemplateChild("lBox"), ListBox)

    End Sub


#Region "INFOBAR TYPE"


    ' InfoBar type setting

    Public Property InfoType As InfoBarType

        Get
            Return GetValue(InfoTypeProperty)
        End Get
        Set(value As InfoBarType)
            SetValue(InfoTypeProperty, value)
        End Set

    End Property

    Public Shared InfoTypeProperty As DependencyProperty = DependencyProperty.Register(
                                                            "InfoType",
                                                            GetType(InfoBarType),
                                                            GetType(InfoBarControl),
                                                            New UIPropertyMetadata(InfoBarType.Information))

    ' IsOpen Property

    Public Property IsOpen As Boolean

        Get
            Return GetValue(IsOpenProperty)

        End Get
        Set(value As Boolean)
            SetValue(IsOpenProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' The changed callback runs only when the value really changes, so setting IsOpen to True on
    ''' an open bar does not restart the timer; the Show methods do that themselves.
    ''' </summary>
    Public Shared IsOpenProperty As DependencyProperty = DependencyProperty.Register(
                                                            "IsOpen",
                                                            GetType(Boolean),
                                                            GetType(InfoBarControl),
                                                            New UIPropertyMetadata(False, AddressOf IsOpen_Changed))

    ''' <summary>
    ''' Stop and start timer
    ''' if delay = 0 -> keep open until closed by click
    ''' </summary>
    Private Shared Sub IsOpen_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim infoBar As InfoBarControl = o

        ' In the designer the bar never starts its countdown.
        If Not DesignerProperties.GetIsInDesignMode(infoBar) Then

            ' Start timer to close the bar
            If (e.NewValue AndAlso infoBar.AutoClose AndAlso Not infoBar.Delay = TimeSpan.Zero _
                AndAlso Not infoBar.IsMouseOver) Then

                ' Auto-close starts only when opening with AutoClose on, a non-zero Delay and the
                ' pointer not over the bar; a hovered bar waits for MouseLeave to start counting.
                infoBar.timer.Stop()
                infoBar.timer.Interval = infoBar.Delay
                infoBar.timer.Start()

            End If

        End If

        ' clear the list if IsOpen = false and theres any elements in the lines collection
        If (Not e.NewValue AndAlso Not IsNothing(infoBar.Lines) AndAlso infoBar.Lines.Count > 0) Then

            ' The resulting CollectionChanged sees zero lines, sets IsOpen False again (no change,
            ' so no callback) and hides the scrollbar.
            infoBar.Lines.Clear()

        End If


    End Sub

    ' AutoClose setting

    Public Property AutoClose As Boolean

        Get
            Return GetValue(AutoCloseProperty)
        End Get
        Set(value As Boolean)
            SetValue(AutoCloseProperty, value)
        End Set

    End Property

    Public Shared AutoCloseProperty As DependencyProperty = DependencyProperty.Register(
                                                  "AutoClose",
                                                  GetType(Boolean),
                                                  GetType(InfoBarControl),
                                                  New UIPropertyMetadata(False))

    ' Delay setting

    Public Property Delay As TimeSpan

        Get
            Return GetValue(DelayProperty)
        End Get
        Set(value As TimeSpan)
            SetValue(DelayProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' Zero, the default, means the timer never closes the bar and it stays open until a command
    ''' closes it.
    ''' </summary>
    Public Shared DelayProperty As DependencyProperty = DependencyProperty.Register(
                                                   "Delay",
                                                   GetType(TimeSpan),
                                                   GetType(InfoBarControl),
                                                   New UIPropertyMetadata(TimeSpan.Zero))

#End Region

#Region "INFOBAR HEIGHT,LINES,MAX LINES AND COMMANDS"

    ' BORDER HEIGHT (setting this height when theres only one line of text in the bar)

    Public Property DesiredHeight As Double

        Get
            Return GetValue(DesiredHeightProperty)
        End Get
        Set(value As Double)
            SetValue(DesiredHeightProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' Height for a single line; Lines_CollectionChanged adds fixed increments to it for more
    ''' lines.
    ''' </summary>
    Public Shared DesiredHeightProperty As DependencyProperty = DependencyProperty.Register(
                                                   "DesiredHeight",
                                                   GetType(Double),
                                                   GetType(InfoBarControl),
                                                   New UIPropertyMetadata(33.0))


    '' LINES THAT THIS INFOBAR WILL DISPLAY
    Public Property Lines As ObservableCollection(Of MessageText)

        Get
            Return GetValue(LinesProperty)
        End Get
        Set(value As ObservableCollection(Of MessageText))
            SetValue(LinesProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' The metadata default is one collection shared by every InfoBarControl; the constructor
    ''' replaces it per instance.
    ''' </summary>
    Public Shared LinesProperty As DependencyProperty = DependencyProperty.Register(
                                                   "Lines",
                                                   GetType(ObservableCollection(Of MessageText)),
                                                   GetType(InfoBarControl),
                                                   New UIPropertyMetadata(New ObservableCollection(Of MessageText)))

    '' MAX LINES TO DISPLAY (IN THIS CASE THE LIST WILL SCROLL WHEN THE MAX NUMBER OF LINES IS EXCEEDED)
    Public Property MaxLines As Double

        Get
            Return GetValue(MaxLinesProperty)

        End Get
        Set(value As Double)
            SetValue(MaxLinesProperty, value)
        End Set

    End Property

    ''' <summary>
    ''' NaN, the default, or any value at or below zero disables the line limit in
    ''' Lines_CollectionChanged.
    ''' </summary>
    Public Shared MaxLinesProperty As DependencyProperty = DependencyProperty.Register(
                                                   "MaxLines",
                                                   GetType(Double),
                                                   GetType(InfoBarControl),
                                                   New UIPropertyMetadata(Double.NaN))


#End Region

#Region "COMMANDS"

    Private _OnCloseClicked As RelayCommand

    Public ReadOnly Property OnCloseClicked() As ICommand
        Get
            If (_OnCloseClicked Is Nothing) Then
                _OnCloseClicked = New RelayCommand(AddressOf OnCloseClickedExecute, AddressOf OnCloseClickedCanExecute)
            End If
            Return _OnCloseClicked
        End Get
    End Property

    Private Function OnCloseClickedCanExecute() As Boolean
        Return True
    End Function

    Private Sub OnCloseClickedExecute()
        ' Set before closing so the pointer, still over the bar, cannot reopen it through
        ' MouseEnter; it stays set until the control becomes invisible.
        IgnoreMouse = True
        IsOpen = False
    End Sub

    Private _CustCommand As RelayCommand

    Public ReadOnly Property CustCommand() As ICommand
        Get
            If (_CustCommand Is Nothing) Then
                _CustCommand = New RelayCommand(AddressOf CustCommandExecute, AddressOf CustCommandCanExecute)
            End If
            Return _CustCommand
        End Get
    End Property

    Private Function CustCommandCanExecute() As Boolean
        Return True
    End Function

    Private Sub CustCommandExecute(val As Object)
        ' Closes without setting IgnoreMouse, so the mouse handlers stay active; the argument is
        ' not used.
        IsOpen = False
    End Sub

#End Region

#Region "HANDLERS"

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick

        ' Stopping makes each start fire once; IsOpen False then clears Lines through
        ' IsOpen_Changed.
        DirectCast(sender, DispatcherTimer).Stop()
        IsOpen = False

    End Sub

    Private Sub InfoBarControl_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

        ' Becoming invisible re-enables the mouse handlers after a close click.
        If e.NewValue = False Then
            IgnoreMouse = False
        End If

    End Sub

    Private Sub InfoBarControl_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter

        If IgnoreMouse = True Then Return

        ' A bar with zero height ignores the pointer and is not reopened by hovering.
        If Me.ActualHeight = 0.0 Then Return

        ' Hovering holds the bar open: the countdown stops and IsOpen is kept True.
        timer.Stop()
        IsOpen = True

    End Sub

    Private Sub InfoBarControl_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave

        If IgnoreMouse = True Then Return

        ' Leaving restarts the full Delay rather than resuming the time that was left.
        If IsOpen AndAlso AutoClose AndAlso Not Delay = TimeSpan.Zero Then
            timer.Stop()
            timer.Interval = Delay
            timer.Start()
        End If

    End Sub

#End Region

#Region "API"

    Public Sub ShowError(msg As String)

        InfoType = InfoBarType.Error

        ' State before this call decides between starting fresh and appending.
        Dim op As Boolean = IsOpen
        If (Not op) Then
            ' A closed bar starts over with only the new message; Clear fires CollectionChanged
            ' with zero lines before Addline regrows the border.
            Lines.Clear()
            Addline(msg)
            ' Also starts the first line's own timer with Delay; among the Show methods only
            ' ShowError does this.
            Lines(0).StartTimer(Delay)
        Else
            Addline(msg)
            ' When already open, setting IsOpen True below changes nothing and IsOpen_Changed does
            ' not run, so the countdown is restarted here and each new message gets the full
            ' Delay.
            If AutoClose AndAlso Not Delay = TimeSpan.Zero Then
                timer.Stop()
                timer.Interval = Delay
                timer.Start()
            End If
        End If

        ' For a closed bar this fires IsOpen_Changed, which starts the countdown if AutoClose
        ' applies.
        IsOpen = True

    End Sub

    ''' <summary>
    ''' Same flow as ShowError with the Warning type, without a per-line timer.
    ''' </summary>
    Public Sub ShowWarning(msg As String)

        InfoType = InfoBarType.Warning

        Dim op As Boolean = IsOpen
        If (Not op) Then
            Lines.Clear()
            Addline(msg)
        Else
            Addline(msg)
            If AutoClose AndAlso Not Delay = TimeSpan.Zero Then
                timer.Stop()
                timer.Interval = Delay
                timer.Start()
            End If
        End If

        IsOpen = True

    End Sub

    Public Sub ShowInfo(msg As String)

        InfoType = InfoBarType.Information

        Dim op As Boolean = IsOpen
        If (Not op) Then
            Lines.Clear()
            Addline(msg)
        Else
            Addline(msg)
            If AutoClose AndAlso Not Delay = TimeSpan.Zero Then
                timer.Stop()
                timer.Interval = Delay
                timer.Start()
            End If
        End If

        IsOpen = True

    End Sub

    Public Sub ShowSuccess(msg As String)

        InfoType = InfoBarType.Done

        Dim op As Boolean = IsOpen
        If (Not op) Then
            Lines.Clear()
            Addline(msg)
        Else
            Addline(msg)
            If AutoClose AndAlso Not Delay = TimeSpan.Zero Then
                timer.Stop()
                timer.Interval = Delay
                timer.Start()
            End If
        End If

        IsOpen = True

    End Sub

    Private Sub Addline(msg As String)

        ' Each Add fires Lines_CollectionChanged, which animates the border to the new height.
        Lines.Add(New MessageText(msg))

    End Sub

#End Region

#Region "CONSTRUCTOR"

    Shared Sub New()

        ' Makes WPF use the default style keyed by this type, which must supply PART_Border and
        ' lBox.
        FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(GetType(InfoBarControl), New FrameworkPropertyMetadata(GetType(InfoBarControl)))

    End Sub

    Public Sub New()

        ' Gives each instance its own collection instead of the shared metadata default; the
        ' handler is attached to this collection only.
        SetValue(LinesProperty, New ObservableCollection(Of MessageText))
        AddHandler Lines.CollectionChanged, AddressOf Lines_CollectionChanged

    End Sub
#End Region


#Region "LINES ANIMATION"

    ''' <summary>
    ''' Toggle the visibility of the scrollbar in the list when the contents exceed the MaxLines Height
    ''' and animate the border height when the lines are added and fits within the limits given
    ''' </summary>
    Private Sub Lines_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

        ' With DesiredHeight 33, one line gives 33, two give 41.92, and four give 33 + 8.92 +
        ' 15.96 × 2 = 73.84.
        Dim desired As Double = 0.0

        ' if no lines, keep close
        If Lines.Count = 0 Then

            ' An empty list forces the bar closed; if it was open, IsOpen_Changed runs but skips
            ' Clear because Count is already zero.
            IsOpen = False
            If lBox IsNot Nothing Then ScrollViewer.SetVerticalScrollBarVisibility(lBox, ScrollBarVisibility.Hidden)
            Return

        ElseIf Lines.Count < 2 Then

            ' default height is 33
            desired = Me.DesiredHeight

        ElseIf Lines.Count = 2 Then

            desired = Me.DesiredHeight + 8.92

        Else

            desired = (Me.DesiredHeight + 8.92) + (15.96 * (Lines.Count - 2.0))

        End If

        ' Past MaxLines the height stays where it is and the list scrolls instead; e.g. with
        ' MaxLines 3, a fourth line shows the scrollbar and skips the animation.
        If Not Double.IsNaN(MaxLines) AndAlso MaxLines > 0.0 AndAlso Lines.Count > MaxLines Then

            ScrollViewer.SetVerticalScrollBarVisibility(lBox, ScrollBarVisibility.Visible)
            Return

        End If

        If Border Is Nothing Then Return
        ' The animation starts from the Border's current Tag, converted from Object; a Nothing Tag
        ' converts to 0.
        Dim asd As Double = Border.Tag

        ' Create a DoubleAnimation to animate the border Height
        Dim myDoubleAnimation As New DoubleAnimation()

        ' When the count reaches MaxLines exactly, the list height is frozen after the animation,
        ' so later lines scroll within it.
        If Not Double.IsNaN(MaxLines) AndAlso MaxLines > 0.0 AndAlso Lines.Count = MaxLines Then

            AddHandler myDoubleAnimation.Completed, AddressOf myDoubleAnimation_Completed

        End If


        ' Animate the line additions/deletion
        myDoubleAnimation.From = asd
        myDoubleAnimation.To = desired
        myDoubleAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.3))
        myDoubleAnimation.AutoReverse = False
        ' Animates Tag rather than Height over 0.3 seconds; a new BeginAnimation on the same
        ' property replaces a running one.
        Border.BeginAnimation(FrameworkElement.TagProperty, myDoubleAnimation)

    End Sub

    Private Sub myDoubleAnimation_Completed(sender As Object, e As EventArgs)
        ' Caps the list at the height it reached while holding MaxLines lines.
        lBox.MaxHeight = lBox.ActualHeight
    End Sub

#End Region

End Class

''' <summary>
''' Text is the XAML content property, so element content sets Text.
''' </summary>
<ContentProperty("Text")>
Public Class MessageText
    Implements INotifyPropertyChanged

    Public Sub New()

    End Sub


    Public Sub New(t As String)

        Text = t

    End Sub

    ''' <summary>
    ''' Only this constructor sets parent, the collection the line removes itself from when its
    ''' timer fires.
    ''' </summary>
    Public Sub New(txt As String, p As ObservableCollection(Of MessageText))

        Text = txt
        parent = p

    End Sub

    ''' <summary>
    ''' Because the field is WithEvents, reassigning it moves the Tick handler to the new timer.
    ''' </summary>
    Private WithEvents AutoHideTimer As New DispatcherTimer


    Public Sub StartTimer(t As TimeSpan)

        ' Each call replaces the timer; an earlier one is not stopped here, and its ticks no
        ' longer reach AutoHideTimer_Tick.
        AutoHideTimer = New DispatcherTimer()
        AutoHideTimer.Interval = t
        AutoHideTimer.Start()

    End Sub

    Public Sub StopTimer()

        If Not IsNothing(AutoHideTimer) Then
            AutoHideTimer.Stop()
        End If

    End Sub

    Private Sub AutoHideTimer_Tick(sender As Object, e As EventArgs) Handles AutoHideTimer.Tick

        ' Fires once, then removes this line from parent, which raises that collection's
        ' CollectionChanged; without a parent the tick only stops the timer.
        DirectCast(sender, DispatcherTimer).Stop()
        If parent IsNot Nothing Then
            parent.Remove(Me)
        End If

    End Sub

    Private parent As ObservableCollection(Of MessageText)

    Private _Text As String = ""

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as empty, so setting Nothing on an empty Text
            ' changes nothing; only real changes raise PropertyChanged.
            If (_Text <> value) Then
                _Text = value
                OnPropertyChanged("Text")
            End If

        End Set
    End Property


    Private Sub OnPropertyChanged(ByVal propertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
