Imports System.Diagnostics.FileVersionInfo
Imports System.IO

''' <summary>
''' An installed browser, and whether its file version meets the minimum listed for its name in the
''' constructor.
''' </summary>
Public Class Browser

    Private browserVersions As Hashtable = New Hashtable
    Public Property Name() As String = ""
    Public ExePath As String = ""
    Public IconPath As String = ""
    Private _ProductVersion As String = ""

    Public ReadOnly Property ProductVersion() As String
        Get
            If Not String.IsNullOrEmpty(_ProductVersion) Then
                Return _ProductVersion
            Else
                If String.IsNullOrEmpty(ExePath) Then
                    Return ""
                Else
                    ' Read once from the executable's file version info and then cached. An empty
                    ' ExePath returns "" without caching anything.
                    Dim x As System.Diagnostics.FileVersionInfo = GetVersionInfo(ExePath)
                    _ProductVersion = SanitizeVersionString(x.ProductVersion & "")
                    Return _ProductVersion
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property Compatible() As Boolean
        Get
            Return IsVersionSameOrNewer(StringToBrowserVersion(Name), ProductVersion)
        End Get
    End Property

#Region "Private Functions"
    Private Function SanitizeVersionString(ByVal verStr As String) As String
        Dim i As Integer
        For i = verStr.Length - 1 To 0 Step -1
            If Not IsNumeric(verStr(i)) And Not verStr(i) = ("."c) Then
                verStr = verStr.Remove(i, 1)
            End If
        Next

        Dim vSplit As String() = verStr.Split(New Char() {"."c})
        If vSplit.Length > 4 Then
            verStr = vSplit(0) & "." & vSplit(1) & "." & vSplit(2) & "." & vSplit(3)
        End If

        Return verStr
    End Function

    ''' <summary>
    ''' A key matches if Name contains it, ignoring case. Hashtable order is not fixed, so a name
    ''' holding two keys may match either one. Returns "" when nothing matches, which makes
    ''' Compatible False.
    ''' </summary>
    Private Function StringToBrowserVersion( _
      ByVal str As String) As String
        For Each s As String In browserVersions.Keys
            If str.ToLower.Contains(s.ToLower) Then
                Return CStr(browserVersions(s))
            End If
        Next
        Return ""
    End Function
#End Region

    ''' <summary>
    ''' Checks product version strings for compatibility: the current
    ''' version must be the same as or newer than the base version.
    ''' It should properly handle leading zeros (ie, "05.00").
    ''' </summary>
    ''' <param name="baseVer">The version you want against which to check.</param>
    ''' <param name="curVer">The string that the base will be against.</param>
    ''' <returns>True if curVer is the same as or newer than baseVer.</returns>
    ''' <remarks>Returns False if either string is empty or cannot be
    ''' parsed as a version.</remarks>
    Private Function IsVersionSameOrNewer( _
      ByVal baseVer As String, ByVal curVer As String) As Boolean
        Try
            'Actually define a negative if we can't define these strings.
            If String.IsNullOrEmpty(baseVer) OrElse _
              String.IsNullOrEmpty(curVer) Then
                Return False
            End If

            Dim blnRet As Boolean = False
            Dim v1 As New Version(baseVer)
            Dim v2 As New Version(curVer)
            ' Equal versions count as compatible. For example, base "9.0" against "9.0.8112.16421"
            ' gives True.
            blnRet = IIf(v1 > v2, False, True)

            'Return the new return code. False means what is says.
            Return blnRet
        Catch ex As Exception
            ' Version throws on malformed or out-of-range parts, and any such failure reads as not
            ' compatible.
            Return False
        End Try
    End Function

    Public Overrides Function ToString() As String
        Return "** " & Name & _
               vbCrLf & vbTab & "--> File Path  <<>> " & ExePath & _
               vbCrLf & vbTab & "--> Icon Path  <<>> " & IconPath & _
               vbCrLf & vbTab & "--> Version    <<>> " & ProductVersion & _
               vbCrLf & vbTab & "--> Compatible <<>> " & Compatible
    End Function

    Sub New()
        browserVersions = New Hashtable
        browserVersions.Add("Google Chrome", "15.0")
        browserVersions.Add("Internet Explorer", "9.0")
        browserVersions.Add("Mozilla FireFox", "8.0")
        browserVersions.Add("Opera", "11.1")
        browserVersions.Add("Safari", "5.1")
    End Sub

    Public Sub OpenBrowser()
        Dim Browser As New System.Diagnostics.Process
        With Browser.StartInfo
            .FileName = ExePath
            ' The project id is escaped so it stays a single query value. Appending "" turns
            ' Nothing into an empty string.
            .Arguments = "http://portal.example/widget/?rf=no&key=" & Uri.EscapeDataString(GlobalFunctions.ProjectUniqueId & "")
            ' ExePath must contain a directory, because the browser starts in its own folder.
            .WorkingDirectory = Path.GetDirectoryName(ExePath)
        End With

        Browser.Start()
        Browser.Dispose()
    End Sub
End Class
