''' <summary>
''' Shows a trial nag panel whose text follows TimeRemaining. Setting that property runs a change
''' callback, which writes a rounded, readable TimeRemainingStr. When under 30 seconds remain, the
''' callback swaps the in-trial panel for the trial-over panel and relabels the free button. The two
''' buttons reach listeners as the BtnPayClicked and BtnFreeClicked events.
''' </summary>
Public Class NagScreenControl

    Public Event BtnFreeClicked()
    Public Event BtnPayClicked()

    Public Shared TimeRemainingProperty As DependencyProperty = _
    DependencyProperty.Register("TimeRemaining", GetType(TimeSpan), GetType(NagScreenControl), New UIPropertyMetadata(TimeSpan.MinValue, AddressOf TimeRemaining_Changed))
    Public Shared TimeRemainingStrProperty As DependencyProperty = _
    DependencyProperty.Register("TimeRemainingStr", GetType(String), GetType(NagScreenControl), New UIPropertyMetadata(String.Empty))
    Public Property TimeRemaining() As TimeSpan
        Get
            Return CType(MyBase.GetValue(TimeRemainingProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            MyBase.SetValue(TimeRemainingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' WPF runs this callback only when the value really changes, so assigning the default
    ''' TimeSpan.MinValue again triggers nothing.
    ''' </summary>
    Private Shared Sub TimeRemaining_Changed(ByVal o As DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim cntrl As NagScreenControl = CType(o, NagScreenControl)
        Dim newTs = CType(e.NewValue, TimeSpan)

        'build up the string
        If newTs.Days > 0 Then
            Dim iDays As Integer = newTs.Days
            ' A partial day rounds up only if hours are left over. For example, 2 days 3 hours
            ' shows "3 days", but 2 days 0 hours 50 minutes stays "2 days".
            If newTs.Hours > 0 Then iDays += 1
            cntrl.TimeRemainingStr = CStr(iDays & " day" & IIf(iDays > 1, "s", ""))
        ElseIf newTs.Hours > 0 Then
            Dim iHours As Integer = newTs.Hours
            If newTs.Minutes > 0 Then iHours += 1
            cntrl.TimeRemainingStr = CStr(iHours & " hour" & IIf(iHours > 1, "s", ""))
        ElseIf newTs.Minutes > 0 OrElse newTs.Seconds >= 30 Then
            Dim iMins As Integer
            iMins = IIf(newTs.Minutes = 0, 1, newTs.Minutes)
            If newTs.Minutes > 0 AndAlso newTs.Seconds > 0 Then iMins += 1
            cntrl.TimeRemainingStr = CStr(iMins & " minute" & IIf(iMins > 1, "s", ""))
        Else
            ' A zero span lands here, as do spans under 30 seconds and negative spans.
            cntrl.TimeRemainingStr = "Trial Expired"
            cntrl.txtTimeSub.Visibility = Visibility.Collapsed
        End If

        ' This check is separate from the text branches, and a negative span also passes it.
        If newTs.TotalSeconds < 30 Then
            cntrl.InTrial.Visibility = Visibility.Collapsed
            cntrl.TrialOver.Visibility = Visibility.Visible
            cntrl.btnFree.Content = "Continue"
        End If
    End Sub

    Public Property TimeRemainingStr() As String
        Get
            Return CStr(MyBase.GetValue(TimeRemainingStrProperty))
        End Get
        Set(ByVal value As String)
            MyBase.SetValue(TimeRemainingStrProperty, value)
        End Set
    End Property

    Private Sub btnBuy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBuy.Click
        RaiseEvent BtnPayClicked()
    End Sub

    Private Sub btnFree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnFree.Click
        ' DialogResult is set before the event is raised, so subscribers run after the result is
        ' already False.
        HomeWindow2.Instance.ChildWindow_NagScreen.DialogResult = False
        RaiseEvent BtnFreeClicked()
    End Sub
End Class
