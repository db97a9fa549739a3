' Stand-in for the AES (the DMCC server) and the phone switch behind it, which can't be had here.
' Run it as: AES.exe <port> <application user> <password> <extension>=<password> ...
' It listens on 127.0.0.1 and speaks the text-line protocol of the DMCC SDK replacement in
' stubs/DMCC, printing each request with its answer. Typed commands: quit.
Module StandIn
    Private applicationUser As String
    Private applicationPassword As String
    Private ReadOnly stationPasswords As New Dictionary(Of String, String)
    ''' <summary>The devices that GetDeviceId has handed out, by device ID.</summary>
    Private ReadOnly stations As New Dictionary(Of String, Station)
    ''' <summary>Every request, command and event is served under this lock.</summary>
    Private ReadOnly gate As New Object()

    Sub Main(ByVal args() As String)
        applicationUser = args(1)
        applicationPassword = args(2)
        For Each station As String In args.Skip(3)
            stationPasswords(station.Split("="c)(0)) = station.Split("="c)(1)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("AES stand-in listening on 127.0.0.1:" & args(0) & " for stations " & String.Join(" ", stationPasswords.Keys))
        StartThread(Sub()
                        While True
                            Dim client As TcpClient = listener.AcceptTcpClient()
                            StartThread(Sub() Serve(client))
                        End While
                    End Sub)
        Dim command As String = Console.ReadLine()
        While command IsNot Nothing AndAlso command.Trim() <> "quit"
            Console.WriteLine("unknown command: " & command)
            command = Console.ReadLine()
        End While
        listener.Stop()
    End Sub

    Private Sub StartThread(ByVal work As ThreadStart)
        Dim thread As New Thread(work) With {.IsBackground = True}
        thread.Start()
    End Sub

    ''' <summary>
    ''' Answers each request line of one connection until ShutDown or the end of the connection,
    ''' then ends its session.
    ''' </summary>
    Private Sub Serve(ByVal client As TcpClient)
        Dim session As New Session(client)
        Try
            Dim reader As New StreamReader(client.GetStream())
            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                Dim f() As String = line.Split(ControlChars.Tab)
                SyncLock gate
                    Dim reply As String
                    Try
                        reply = vbTab & String.Join(vbTab, Answer(session, f))
                    Catch ex As Exception
                        reply = ex.Message
                    End Try
                    Console.WriteLine(String.Join(" ", f.Skip(1)) & " -> " & If(reply.StartsWith(vbTab), "ok" & reply.Replace(vbTab, " "), "error: " & reply))
                    session.Send(f(0) & vbTab & reply)
                End SyncLock
                If f(1) = "ShutDown" Then Exit While
                line = reader.ReadLine()
            End While
        Catch ex As IOException
        End Try
        SyncLock gate
            For Each station As Station In stations.Values.Where(Function(s) s.Session Is session).ToList()
                stations.Remove(station.Id)
            Next
        End SyncLock
        client.Close()
        Console.WriteLine("session ended")
    End Sub

    ''' <summary>
    ''' Serves one request: f holds the invoke ID, the request's name and its fields. Returns the
    ''' fields of the answer; a refusal is thrown, and its message is the answer's error.
    ''' </summary>
    Private Function Answer(ByVal session As Session, ByVal f() As String) As String()
        If f(1) = "StartApplicationSession" Then
            If f(3) <> applicationUser OrElse f(4) <> applicationPassword Then Throw New InvalidOperationException("Invalid user or password")
            session.Started = True
            Return {}
        End If
        If Not session.Started Then Throw New InvalidOperationException("No application session")
        Select Case f(1)
            Case "GetDeviceId"
                If Not stationPasswords.ContainsKey(f(2)) Then Throw New InvalidOperationException("Unknown extension " & f(2))
                Dim id As String = f(2) & ":" & f(3) & ":" & f(4) & ":0"
                If Not stations.ContainsKey(id) Then stations(id) = New Station With {.Id = id, .Extension = f(2)}
                stations(id).Session = session
                Return {id}
            Case "ShutDown"
                Return {}
        End Select
        Dim station As Station = Nothing
        If Not stations.TryGetValue(f(2), station) Then Throw New InvalidOperationException("Unknown device " & f(2))
        Select Case f(1)
            Case "StartMonitor"
                station.Monitored.UnionWith(f(3).Split(","c))
            Case "RegisterTerminal"
                If f(3) <> stationPasswords(station.Extension) Then Throw New InvalidOperationException("Invalid extension password")
                station.Registered = True
                station.MediaMode = f(4)
                station.RtpAddress = f(5)
                station.RtpPort = f(6)
                station.RtcpAddress = f(7)
                station.RtcpPort = f(8)
                Return {"1", "Registered"}
            Case "UnregisterTerminal"
                station.Registered = False
            Case Else
                Throw New InvalidOperationException("Unknown request " & f(1))
        End Select
        Return {}
    End Function

    Private Class Session
        Public Started As Boolean
        Private ReadOnly writer As StreamWriter

        Public Sub New(ByVal client As TcpClient)
            writer = New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbLf}
        End Sub

        Public Sub Send(ByVal ParamArray fields() As String)
            Try
                writer.WriteLine(String.Join(vbTab, fields))
            Catch ex As IOException
            End Try
        End Sub
    End Class

    Private Class Station
        Public Id As String
        Public Extension As String
        Public Session As Session
        Public ReadOnly Monitored As New HashSet(Of String)
        Public Registered As Boolean
        Public MediaMode As String
        Public RtpAddress As String
        Public RtpPort As String
        Public RtcpAddress As String
        Public RtcpPort As String
    End Class
End Module
