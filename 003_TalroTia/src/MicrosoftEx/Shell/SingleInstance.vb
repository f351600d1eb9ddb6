' Keeps one running copy of the app: the first start owns a named mutex and listens on a named pipe; a later start hands its command line there and exits.
Imports System.IO
Imports System.IO.Pipes
Imports System.Threading

Namespace MicrosoftEx.Shell
    Public Interface ISingleInstanceApp
        ''' <summary>
        ''' Listen calls this on the UI thread with one string per line the later instance wrote,
        ''' and discards the returned Boolean.
        ''' </summary>
        Function SignalExternalCommandLineArgs(ByVal args As IList(Of String)) As Boolean
    End Interface

    Friend Enum WM
        NULL = &H0
    End Enum

    Public NotInheritable Class SingleInstance(Of TApplication As {Application, ISingleInstanceApp})
        Private Shared singleInstanceMutex As Mutex
        Private Shared channelName As String

        Public Shared Function InitializeAsFirstInstance(ByVal uniqueName As String) As Boolean
            ' Adding the Windows user name gives each user their own mutex and pipe, so two users
            ' on one machine each keep a running copy.
            channelName = uniqueName & ":" & Environment.UserName
            Dim firstInstance As Boolean
            ' The mutex is requested as owned, and firstInstance comes back True only if this call
            ' created it, so only the first start listens.
            singleInstanceMutex = New Mutex(True, channelName, firstInstance)
            If firstInstance Then
                Dim listener As New Thread(AddressOf Listen) With {.IsBackground = True}
                listener.Start()
            Else
                Try
                    ' Any failure here, such as the 3000 ms connect timeout or a broken pipe, is
                    ' swallowed, and the method still returns False.
                    Using client As New NamedPipeClientStream(".", channelName, PipeDirection.Out)
                        client.Connect(3000)
                        Using writer As New StreamWriter(client)
                            ' Each argument goes out on its own line, so Listen can rebuild the
                            ' list by reading lines until the pipe closes.
                            For Each arg As String In NativeMethods.CommandLineToArgvW(Environment.CommandLine)
                                writer.WriteLine(arg)
                            Next
                        End Using
                    End Using
                Catch ex As Exception
                End Try
            End If
            Return firstInstance
        End Function

        Public Shared Sub Cleanup()
            If singleInstanceMutex Is Nothing Then Return
            ' A mutex is owned by the thread that acquired it, so call this from the thread that
            ' called InitializeAsFirstInstance; setting the field to Nothing makes a second call
            ' do nothing.
            singleInstanceMutex.ReleaseMutex()
            singleInstanceMutex.Close()
            singleInstanceMutex = Nothing
        End Sub

        Private Shared Sub Listen()
            Do
                ' A pipe server instance serves one connection, so each pass of the endless loop
                ' makes a new one and handles one later start at a time.
                Using server As New NamedPipeServerStream(channelName, PipeDirection.In)
                    server.WaitForConnection()
                    Dim args As New List(Of String)
                    Using reader As New StreamReader(server)
                        Do Until reader.EndOfStream
                            args.Add(reader.ReadLine)
                        Loop
                    End Using
                    Dim app As TApplication = TryCast(Application.Current, TApplication)
                    ' The loop runs on a background thread, so the app is reached through its
                    ' Dispatcher; each pass makes a new args list for the lambda to capture.
                    If app IsNot Nothing Then app.Dispatcher.BeginInvoke(Sub() app.SignalExternalCommandLineArgs(args))
                End Using
            Loop
        End Sub
    End Class
End Namespace
