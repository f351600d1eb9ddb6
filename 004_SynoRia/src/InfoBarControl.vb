' Implements a WPF templated info bar that shows a stack of MessageText lines and slides its
' border to a height derived from the line count. The Show methods set the bar type, add lines and
' open the bar. Opening starts a one-shot DispatcherTimer that closes it when AutoClose and a
' non-zero Delay are set. Hovering stops that timer and leaving restarts it. Closing clears Lines,
' and any change to Lines recalculates and animates the height; an empty list closes the bar.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Markup

''' <summary>
''' Declares PART_Border as the animated container; the ListBox part is looked up by the name "lBox"
''' only, so both must exist in the template for height and scrolling to work.
''' </summary>
<TemplatePart(Name:="PART_Border", Type:=GetType(Border))>
Public Class InfoBarControl
    Inherits Control

    ''' <summary>
    ''' One-shot auto-close timer shared by IsOpen_Changed, the Show methods and the mouse handlers;
    ''' each restart stops it first so the full Delay counts again.
    ''' </summary>
    Private WithEvents timer As New DispatcherTimer
    ''' <summary>
    ''' Set when the close button is used, so the pointer over the shrinking bar cannot reopen it or
    ''' restart the timer; cleared only when the control becomes invisible.
    ''' </summary>
    Private IgnoreMouse As Boolean = False

    'start main ctl -------------
    Private Const PART_Border As String = "PART_Border"        'main border
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' Both parts are Nothing until the template is applied. The line-change handler below
        ' skips them until then.
        Border = TryCast(GetTemplateChild(PART_Border), Border)
        lBox = TryCast(GetTemplateChild("lBox"), ListBox)

    End Sub

#Region " mainBorder & Lines "
    Private Property Border As Border
    Private Property lBox As ListBox
#End Region

#Region "  Static Constructor "
    ''' <summary>
    ''' Makes WPF look up the default style keyed on this type, which supplies the template with
    ''' PART_Border and lBox.
    ''' </summary>
    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(InfoBarControl), New FrameworkPropertyMetadata(GetType(InfoBarControl)))
    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        ' The metadata default is one collection shared by every instance, so each control assigns
        ' its own; the assignment also runs Lines_Changed, which hooks CollectionChanged.
        Lines = New ObservableCollection(Of MessageText)
    End Sub


#Region "start IsOpen "
    Public Shared InfoTypeProperty As DependencyProperty = DependencyProperty.Register("InfoType", GetType(InfoBarType),
                                                                                 GetType(InfoBarControl),
                                                                                 New UIPropertyMetadata(InfoBarType.Information))
    Public Property InfoType() As InfoBarType
        Get
            Return GetValue(InfoTypeProperty)
        End Get
        Set(value As InfoBarType)
            SetValue(InfoTypeProperty, value)
        End Set
    End Property

    Public Shared IsOpenProperty As DependencyProperty = DependencyProperty.Register("IsOpen", GetType(Boolean),
                                                                                 GetType(InfoBarControl),
                                                                                 New UIPropertyMetadata(False, AddressOf IsOpen_Changed))
    Public Property IsOpen() As Boolean
        Get
            Return GetValue(IsOpenProperty)
        End Get

        Set(value As Boolean)
            SetValue(IsOpenProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Runs whenever IsOpen changes value; setting it to its current value does not call it, which
    ''' is why the Show methods restart the timer themselves when the bar is already open.
    ''' </summary>
    Private Shared Sub IsOpen_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Control As InfoBarControl = DirectCast(o, InfoBarControl)

        If DesignerProperties.GetIsInDesignMode(Control) = False Then
            'If the control should auto close, start the timer:
            If e.NewValue AndAlso Control.AutoClose AndAlso Control.Delay <> TimeSpan.Zero AndAlso Not Control.IsMouseOver Then
                Control.timer.Stop()
                Control.timer.Interval = Control.Delay
                Control.timer.Start()
            End If
        End If

        ' Clearing on close raises CollectionChanged with zero lines, which hides the scrollbar;
        ' the IsOpen = False it sets is already the current value.
        If Not e.NewValue AndAlso Not IsNothing(Control.Lines) AndAlso Control.Lines.Count > 0 Then
            'clear lines
            Control.Lines.Clear()
        End If

    End Sub


#End Region

#Region " AutoClose & Delay "
    Public Shared AutoCloseProperty As DependencyProperty = DependencyProperty.Register("AutoClose", GetType(Boolean),
                                                                                 GetType(InfoBarControl),
                                                                                 New UIPropertyMetadata(False))

    Public Shared DelayProperty As DependencyProperty = DependencyProperty.Register("Delay", GetType(TimeSpan),
                                                                                 GetType(InfoBarControl),
                                                                                 New UIPropertyMetadata(TimeSpan.Zero))
    ''' <summary>
    ''' Gets or sets whether the InfoBarControl should close automatically after the time specified in Delay property elapses.
    ''' </summary>
    Public Property AutoClose() As Boolean
        Get
            Return GetValue(AutoCloseProperty)
        End Get
        Set(value As Boolean)
            SetValue(AutoCloseProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the delay time before the InfoBarControl closes automatically. 
    ''' </summary>
    Public Property Delay() As TimeSpan
        Get
            Return GetValue(DelayProperty)
        End Get
        Set(value As TimeSpan)
            SetValue(DelayProperty, value)
        End Set
    End Property
#End Region

#Region " DesiredHeight & Lines (TextBlocks) & MaxLines "
    Public Shared DesiredHeightProperty As DependencyProperty = DependencyProperty.Register("DesiredHeight", GetType(Double),
                                                                              GetType(InfoBarControl),
                                                                              New UIPropertyMetadata(33.0R))
    ''' <summary>
    ''' Gets or sets the height of panel (part_border)
    ''' </summary>
    Public Property DesiredHeight() As Double
        Get
            Return GetValue(DesiredHeightProperty)
        End Get
        Set(value As Double)
            SetValue(DesiredHeightProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The callback moves the CollectionChanged handler from the old collection to the new one, so
    ''' height tracking follows whichever collection Lines holds.
    ''' </summary>
    Public Shared LinesProperty As DependencyProperty = DependencyProperty.Register("Lines", GetType(ObservableCollection(Of MessageText)), GetType(InfoBarControl), New UIPropertyMetadata(New ObservableCollection(Of MessageText), AddressOf Lines_Changed))
    Private Shared Sub Lines_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Control As InfoBarControl = DirectCast(o, InfoBarControl)
        Dim oldLines As ObservableCollection(Of MessageText) = TryCast(e.OldValue, ObservableCollection(Of MessageText))
        If oldLines IsNot Nothing Then RemoveHandler oldLines.CollectionChanged, AddressOf Control.Lines_CollectionChanged
        Dim newLines As ObservableCollection(Of MessageText) = TryCast(e.NewValue, ObservableCollection(Of MessageText))
        If newLines IsNot Nothing Then AddHandler newLines.CollectionChanged, AddressOf Control.Lines_CollectionChanged
    End Sub
    ''' <summary>
    ''' Gets or sets the ObservableCollection of MessageText controls.
    ''' </summary>
    Public Property Lines() As ObservableCollection(Of MessageText)
        Get

            Return CType(GetValue(LinesProperty), ObservableCollection(Of MessageText))
        End Get

        Set(value As ObservableCollection(Of MessageText))
            SetValue(LinesProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' NaN, zero or a negative value means no line limit; a positive value caps the growth of the
    ''' border and lets the list scroll.
    ''' </summary>
    Public Shared MaxLinesProperty As DependencyProperty = DependencyProperty.Register("MaxLines", GetType(Double), GetType(InfoBarControl), New UIPropertyMetadata(Double.NaN))
    ''' <summary>
    ''' Gets or sets the maximum amount of shown lines. (And enables scrollbars)
    ''' </summary>
    Public Property MaxLines() As Double
        Get

            Return CType(GetValue(MaxLinesProperty), Double)
        End Get

        Set(value As Double)
            SetValue(MaxLinesProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Created on first access and reused, so bindings always see the same command instance.
    ''' </summary>
    Public ReadOnly Property OnCloseClicked As ICommand
        Get
            If _OnCloseClicked Is Nothing Then
                _OnCloseClicked = New RelayCommand(AddressOf OnCloseClickedExecute, AddressOf OnCloseClickedCanExecute)
            End If
            Return _OnCloseClicked
        End Get
    End Property
    Private _OnCloseClicked As ICommand
    Private Function OnCloseClickedCanExecute() As Boolean
        Return True
    End Function

    Private Sub OnCloseClickedExecute()
        ' Set before closing so the MouseEnter and MouseLeave that follow as the bar shrinks are
        ' ignored.
        IgnoreMouse = True
        Me.IsOpen = False
    End Sub

    Public ReadOnly Property CustCommand As ICommand
        Get
            If _CustCommand Is Nothing Then
                _CustCommand = New RelayCommand(AddressOf CustCommandExecute, AddressOf CustCommandCanExecute)
            End If
            Return _CustCommand
        End Get
    End Property
    Private _CustCommand As ICommand

    Private Function CustCommandCanExecute() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Closes the bar and ignores the command parameter; unlike the close button it leaves mouse
    ''' handling on.
    ''' </summary>
    Private Sub CustCommandExecute(val As Object)
        Me.IsOpen = False
    End Sub

    ''' <summary>
    ''' Stopping first makes the timer fire once per Start; closing then clears all lines through
    ''' IsOpen_Changed.
    ''' </summary>
    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim tickTimer As DispatcherTimer = CType(sender, DispatcherTimer)

        tickTimer.Stop()
        Me.IsOpen = False

    End Sub

#Region " MouseEvents "
    ''' <summary>
    ''' Resets the mouse block once the bar is hidden, so the next time it is shown hovering works
    ''' again.
    ''' </summary>
    Private Sub InfoBarControl_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If e.NewValue = False Then
            IgnoreMouse = False
        End If
    End Sub

    Private Sub InfoBarControl_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If IgnoreMouse = True Then Exit Sub
        ' A zero height means the bar is collapsed, so a pointer crossing it must not open it.
        If Me.ActualHeight = 0 Then Exit Sub
        timer.Stop()
        ' Hovering keeps the bar open, and the timer stays stopped until MouseLeave.
        Me.IsOpen = True
    End Sub
    Private Sub InfoBarControl_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If IgnoreMouse = True Then Exit Sub

        ' Restarts the full Delay each time the pointer leaves an open auto-closing bar.
        If Me.IsOpen AndAlso Me.AutoClose AndAlso Me.Delay <> TimeSpan.Zero Then
            timer.Stop()
            timer.Interval = Me.Delay
            timer.Start()
        End If
    End Sub
#End Region

#Region " Messages "
    ''' <summary>
    ''' Error on a closed bar starts fresh; on an open bar the message is appended and the type
    ''' switches to Error for every shown line.
    ''' </summary>
    Public Sub ShowError(ByVal msg As String)
        InfoType = InfoBarType.Error
        If IsOpen = False Then

            Lines.Clear()

            Addline(msg)

            ' Only the first line gets its own hide timer; when it fires the line removes itself,
            ' and if it was the last one the empty collection closes the bar.
            Lines(0).StartTimer(Delay)
        Else
            ' IsOpen is already True here, so IsOpen_Changed will not run and the auto-close
            ' countdown is restarted by hand.
            Addline(msg)
            timer.Stop()
            If AutoClose AndAlso Delay <> TimeSpan.Zero Then
                timer.Interval = Delay
                timer.Start()
            End If
        End If
        IsOpen = True
    End Sub

    Public Sub ShowWarning(ByVal msg As String)
        InfoType = InfoBarType.Warning
        If IsOpen = False Then
            Lines.Clear()
            ' Each vbNewLine-separated part becomes its own line, so a two-part message adds two
            ' lines and raises the height by 8.92.
            If msg.Contains(vbNewLine) Then
                For Each s In msg.Split(New String() {vbNewLine}, StringSplitOptions.None)
                    Addline(s)
                Next
            Else
                Addline(msg)
            End If
        Else
            If msg.Contains(vbNewLine) Then
                For Each s In msg.Split(New String() {vbNewLine}, StringSplitOptions.None)
                    Addline(s)
                Next
            Else
                Addline(msg)
            End If

            timer.Stop()
            If AutoClose AndAlso Delay <> TimeSpan.Zero Then
                timer.Interval = Delay
                timer.Start()
            End If
        End If

        IsOpen = True
    End Sub
    ''' <summary>
    ''' Same open or append pattern as ShowError, without splitting and without a per-line hide
    ''' timer.
    ''' </summary>
    Public Sub ShowInfo(ByVal msg As String)
        InfoType = InfoBarType.Information
        If IsOpen = False Then
            Lines.Clear()

            Addline(msg)
        Else
            Addline(msg)
            timer.Stop()
            If AutoClose AndAlso Delay <> TimeSpan.Zero Then
                timer.Interval = Delay
                timer.Start()
            End If
        End If
        IsOpen = True
    End Sub
    Public Sub ShowSuccess(ByVal msg As String)
        InfoType = InfoBarType.Done
        If IsOpen = False Then
            Lines.Clear()

            Addline(msg)
        Else
            Addline(msg)
            timer.Stop()
            If AutoClose AndAlso Delay <> TimeSpan.Zero Then
                timer.Interval = Delay
                timer.Start()
            End If
        End If
        IsOpen = True
    End Sub

    ''' <summary>
    ''' The line keeps a reference to Lines so its own hide timer can remove it later.
    ''' </summary>
    Private Sub Addline(ByVal msg As String)
        Lines.Add(New MessageText(msg, Lines))
    End Sub
#End Region

    ''' <summary>
    ''' Runs on every add, remove or clear of the current Lines collection, and turns the line count
    ''' into a target border height.
    ''' </summary>
    Private Sub Lines_CollectionChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs)
        Dim Height As Double = 0
        ' An empty list closes the bar and hides the scrollbar, and no height animation is
        ' started.
        If Lines.Count = 0 Then
            IsOpen = False
            If lBox IsNot Nothing Then ScrollViewer.SetVerticalScrollBarVisibility(lBox, ScrollBarVisibility.Hidden)
            Exit Sub
        End If

        'calc desired height
        If Lines.Count < 2 Then
            Height = Me.DesiredHeight

        ElseIf Lines.Count = 2 Then

            ' For example, with the default DesiredHeight of 33, one line gives 33, two give 41.92
            ' and four give 33 + 8.92 + 2 × 15.96 = 73.84.
            Height = Me.DesiredHeight + 8.92
        Else
            ' 2 lines + all additional lines x the height of 15.96
            Height = Me.DesiredHeight + 8.92 + ((Lines.Count - 2) * 15.96)
        End If

        'v2.0300 - MaxLines
        If Not Double.IsNaN(MaxLines) AndAlso MaxLines > 0 AndAlso Lines.Count > MaxLines Then
            ' Past the limit the border keeps its height and the list shows a scrollbar instead;
            ' with MaxLines 3 the fourth line only makes the list scrollable.
            ScrollViewer.SetVerticalScrollBarVisibility(lBox, ScrollBarVisibility.Visible)
            Exit Sub
        End If

        If Border Is Nothing Then Exit Sub
        ' The height is animated through the border's Tag, so the last animated value in Tag is
        ' the starting point and a new animation continues from it.
        Dim CurrentHeight As Double = CType(Border.Tag, Double)

        Dim myDoubleAnimation As New DoubleAnimation

        ' When the count reaches exactly the limit, the list height is fixed once the animation
        ' ends, so later lines scroll inside that height.
        If Not Double.IsNaN(MaxLines) AndAlso MaxLines > 0 AndAlso Lines.Count = MaxLines Then
            'the next message should be scrolled into view!
            AddHandler myDoubleAnimation.Completed, AddressOf myDoubleAnimation_Completed
        End If

        myDoubleAnimation.From = CurrentHeight
        myDoubleAnimation.To = Height
        myDoubleAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.3))
        myDoubleAnimation.AutoReverse = False

        ' Starting a new animation on Tag replaces any one still running, and it begins from the
        ' value Tag had when it was read above.
        Border.BeginAnimation(FrameworkElement.TagProperty, myDoubleAnimation)

    End Sub

    Private Sub myDoubleAnimation_Completed(sender As Object, e As EventArgs)
        ' Pins the list to the height reached at MaxLines lines, so lines added later scroll
        ' instead of stretching it.
        lBox.MaxHeight = lBox.ActualHeight
    End Sub

End Class

''' <summary>
''' Observable message line; the ContentProperty attribute lets XAML element content set Text, and
''' an optional owning collection lets the line remove itself after a delay.
''' </summary>
<ContentProperty("Text")>
Public Class MessageText
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' WithEvents keeps Tick wired to AutoHideTimer_Tick even after StartTimer assigns a new timer
    ''' to this field.
    ''' </summary>
    Private WithEvents AutoHideTimer As New DispatcherTimer
    ''' <summary>
    ''' Set only by the two-argument constructor; it is the collection the line removes itself from
    ''' when its hide timer fires.
    ''' </summary>
    Private parent As ObservableCollection(Of MessageText)

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ByVal t As String)
        MyBase.New
        Text = t
    End Sub
    Public Sub New(ByVal txt As String, ByVal p As ObservableCollection(Of MessageText))
        MyBase.New

        Text = txt
        parent = p
    End Sub

    Private _Text As String = ""
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' Setting the same text raises no PropertyChanged, so bindings do not refresh for
            ' unchanged values.
            If _Text = value Then
                Return
            End If
            _Text = value
            OnPropertyChanged("Text")
        End Set
    End Property

    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#Region " MessageText AutoHide "
    ''' <summary>
    ''' Each call replaces the timer, so only the most recent interval applies.
    ''' </summary>
    Public Sub StartTimer(ByVal t As TimeSpan)
        AutoHideTimer = New DispatcherTimer
        AutoHideTimer.Interval = t
        AutoHideTimer.Start()
    End Sub
    Public Sub StopTimer()
        If Not IsNothing(AutoHideTimer) Then
            AutoHideTimer.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Stops so the tick runs once; removing the line raises CollectionChanged on the owning
    ''' collection, which resizes or closes the bar.
    ''' </summary>
    Private Sub AutoHideTimer_Tick(sender As Object, e As EventArgs) Handles AutoHideTimer.Tick

        Dim Timer As DispatcherTimer = CType(sender, DispatcherTimer)

        Timer.Stop()

        parent.Remove(Me)

    End Sub
#End Region

End Class
