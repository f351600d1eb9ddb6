' Describes one installed web browser and checks it against a minimum version. The version is read
' from the executable's file version info, cut down to digits and dots, and cached. Name is
' matched case-insensitively against a table filled in New to find the required minimum, and
' Compatible compares the two as System.Version values.
Imports System.Diagnostics.FileVersionInfo

Public Class Browser
    Dim browserVersions As New Hashtable

    Public Property Name As String = ""
    Public ExePath As String = ""
    Public IconPath As String = ""

    Private _ProductVersion As String = ""
    ''' <summary>
    ''' The first non-empty result is cached. An empty ExePath returns an empty string and caches
    ''' nothing, and appending an empty string turns a Nothing version into one.
    ''' </summary>
    Public ReadOnly Property ProductVersion As String
        Get
            If Not String.IsNullOrEmpty(_ProductVersion) Then
                Return _ProductVersion
            End If

            If String.IsNullOrEmpty(ExePath) Then
                Return ""
            End If

            Dim inf As FileVersionInfo = GetVersionInfo(ExePath)
            _ProductVersion = SanitizeVersionString(inf.ProductVersion & "")
            Return _ProductVersion
        End Get
    End Property

    Public ReadOnly Property Compatible As Boolean
        Get
            Return IsVersionSameOrNewer(StringToBrowserVersion(Name), ProductVersion)
        End Get
    End Property

    Private Function SanitizeVersionString(ByVal verStr As String) As String
        'remove spaces, letters, added commas, etc...

        'If vb.NET looks at the FileVersionInfo class, it adds commas instead of periods to the version number, 
        'so an Application with an actual version of 1.0.0.1 shows up as 1,0,0,1.  

        Dim i As Integer

        For i = (verStr.Length() - 1) To 0 Step -1
            If Not IsNumeric(verStr(i)) Then
                If verStr(i) <> "." Then
                    verStr = verStr.Remove(i, 1)
                End If
            End If
        Next

        Dim vers() As String = verStr.Split(".")

        If vers.Length > 4 Then
            'Get rid of the last bit.
            verStr = vers(0) & "." & vers(1) & "." & vers(2) & "." & vers(3)
        End If

        Return verStr
    End Function

    Private Function StringToBrowserVersion(ByVal str As String) As String
        ' Returns the version for the first key found inside the name in any casing. Hashtable
        ' order is unspecified, so which key wins when several match is not fixed. No match gives
        ' an empty string, and Compatible is then False.
        For Each key As String In browserVersions.Keys

            If str.ToLower.Contains(key.ToLower) Then
                Return browserVersions.Item(key)
            End If

        Next

        Return ""
    End Function

    Public Overrides Function ToString() As String
        Dim str As String = "** " & Name
        str &= vbCrLf & vbTab & "--> File Path  <<>> " & ExePath
        str &= vbCrLf & vbTab & "--> Icon Path  <<>> " & IconPath
        str &= vbCrLf & vbTab & "--> Version    <<>> " & ProductVersion
        str &= vbCrLf & vbTab & "--> Compatible <<>> " & Compatible
        Return str
    End Function


    Private Function IsVersionSameOrNewer(ByVal baseVer As String, ByVal curVer As String) As Boolean

        'Test to see whether the currently running version is the same or newer than the baseVersion parameter.

        Try

            If String.IsNullOrEmpty(baseVer) OrElse String.IsNullOrEmpty(curVer) Then
                Return False
            End If

            Dim baseVersion As New Version(baseVer)
            Dim currentVersion As New Version(curVer)
            Return (IIf(baseVersion > currentVersion, False, True))
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Sub New()
        browserVersions = New Hashtable
        Me.Name = ""
        Me.ExePath = ""
        Me.IconPath = ""
        _ProductVersion = ""
        browserVersions = New Hashtable

        browserVersions.Add("Google Chrome", "15.0")
        browserVersions.Add("Internet Explorer", "9.0")
        browserVersions.Add("Mozilla FireFox", "8.0")
        browserVersions.Add("Opera", "11.1")
        browserVersions.Add("Safari", "5.1")
    End Sub

    Public Sub OpenBrowser()
        Dim browser As Process = New Process()
        With browser.StartInfo
            .FileName = ExePath
            .Arguments = "http://preview.example/projectpreview/?ProjectUniqueId=" & GlobalFunctions.ProjectUniqueId
            .WorkingDirectory = IO.Path.GetDirectoryName(ExePath)
        End With
        ' Dispose only frees this Process object; the started browser keeps running.
        browser.Start()
        browser.Dispose()
        'go to your project.
    End Sub

End Class
