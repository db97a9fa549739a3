' Stand-in for the AES (the DMCC server) and the phone switch behind it, which can't be had here.
' Run it as: AES.exe <port> <application user> <password> <extension>=<password> ...
' It listens on 127.0.0.1 and speaks the text-line protocol of the DMCC SDK replacement in
' stubs/DMCC, printing each request with its answer. Typed commands:
'   call <extension> <caller number> <audio file>  a connected call from the caller on the
'       extension; the file holds the caller's 8 kHz mu-law audio, sent again and again
'   hangup <extension>                               ends that call
'   quit
' What reaches the caller is appended to <extension>-heard.raw in the working folder; recordings
' on the server go to its folder recordings.
Module StandIn
    Private applicationUser As String
    Private applicationPassword As String
    Private ReadOnly stationPasswords As New Dictionary(Of String, String)
    ''' <summary>The devices that GetDeviceId has handed out, by device ID.</summary>
    Private ReadOnly stations As New Dictionary(Of String, Station)
    Private ReadOnly calls As New List(Of PhoneCall)
    Private lastCallId As Integer
    Private lastRecording As Integer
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
        StartThread(AddressOf SendMedia)
        Dim command As String = Console.ReadLine()
        While command IsNot Nothing AndAlso command.Trim() <> "quit"
            SyncLock gate
                Try
                    Console.WriteLine(Perform(command.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)))
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End SyncLock
            command = Console.ReadLine()
        End While
        listener.Stop()
    End Sub

    Private Sub StartThread(ByVal work As ThreadStart)
        Dim thread As New Thread(work) With {.IsBackground = True}
        thread.Start()
    End Sub

    ''' <summary>
    ''' Carries out a typed command and returns what it did.
    ''' </summary>
    Private Function Perform(ByVal words() As String) As String
        If words.Length = 4 AndAlso words(0) = "call" Then
            If calls.Any(Function(c) c.Extension = words(1)) Then Return words(1) & " already has a call"
            Dim audio() As Byte = File.ReadAllBytes(words(3))
            If audio.Length = 0 Then Return words(3) & " holds no audio"
            lastCallId += 1
            Dim phoneCall As New PhoneCall With {.Id = CStr(lastCallId), .Extension = words(1), .Caller = words(2), .Audio = audio,
                .Heard = New FileStream(words(1) & "-heard.raw", FileMode.Append, FileAccess.Write, FileShare.Read)}
            calls.Add(phoneCall)
            Lamp(phoneCall, "FlashFast")
            Return "call " & phoneCall.Id & " from " & words(2) & " to " & words(1) & " connected"
        End If
        If words.Length = 2 AndAlso words(0) = "hangup" Then
            Dim phoneCall As PhoneCall = calls.FirstOrDefault(Function(c) c.Extension = words(1))
            If phoneCall Is Nothing Then Return "no call on " & words(1)
            Lamp(phoneCall, "FlashSlow")
            For Each member As Station In phoneCall.Members.ToList()
                Leave(member)
            Next
            calls.Remove(phoneCall)
            phoneCall.Heard.Close()
            Return "call " & phoneCall.Id & " ended"
        End If
        Return "unknown command: " & String.Join(" ", words)
    End Function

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
                Leave(station)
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
            Case "SingleStepConferenceCall"
                Dim joining As Station = Find(f(3))
                Dim phoneCall As PhoneCall = calls.FirstOrDefault(Function(c) c.Id = f(2))
                If Not joining.Registered Then Throw New InvalidOperationException("Device not registered")
                If Not joining.OnHook Then Throw New InvalidOperationException("Device is off-hook")
                If phoneCall Is Nothing Then Throw New InvalidOperationException("Unknown connection " & f(2))
                phoneCall.Members.Add(joining)
                joining.InCall = phoneCall
                SetHook(joining, False)
                If joining.MediaMode = "Client" Then
                    joining.Media = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                    Notify(joining, "MediaStartedEvent", "20", "127.0.0.1", CStr(CType(joining.Media.Client.LocalEndPoint, IPEndPoint).Port))
                End If
                Return {}
        End Select
        Dim station As Station = Find(f(2))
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
                Leave(station)
                station.Registered = False
            Case "SetHookswitchStatus"
                If CBool(f(3)) Then Leave(station) Else SetHook(station, False)
            Case "StartRecording"
                If station.InCall Is Nothing Then Throw New InvalidOperationException("Device is not in a call")
                If station.Recording IsNot Nothing Then Throw New InvalidOperationException("Device is already recording")
                Directory.CreateDirectory("recordings")
                Dim fileName As String
                Do
                    lastRecording += 1
                    fileName = Path.GetFullPath(Path.Combine("recordings", station.Extension & "-" & lastRecording & ".raw"))
                Loop While File.Exists(fileName)
                station.Recording = File.Create(fileName)
                Notify(station, "RecordingEvent", fileName)
            Case "StopRecording"
                StopRecording(station)
            Case "StartPlaying"
                If station.InCall Is Nothing Then Throw New InvalidOperationException("Device is not in a call")
                Dim missing As String = f.Skip(3).FirstOrDefault(Function(fileName) Not File.Exists(fileName))
                If missing IsNot Nothing Then Throw New InvalidOperationException("No file " & missing)
                StopPlaying(station)
                station.Playlist = New Queue(Of String)(f.Skip(3))
                Notify(station, "PlayingEvent")
            Case "StopPlaying"
                StopPlaying(station)
            Case "GetDisplay"
                Dim phoneCall As PhoneCall = calls.FirstOrDefault(Function(c) c.Extension = station.Extension)
                Return {If(phoneCall Is Nothing, "", "a=" & phoneCall.Caller).PadRight(40)}
            Case "SnapshotDevice"
                Dim snapshot As New List(Of String) From {station.Id}
                For Each phoneCall As PhoneCall In calls.Where(Function(c) c.Extension = station.Extension OrElse c.Members.Contains(station))
                    snapshot.Add(phoneCall.Id)
                    snapshot.Add(String.Join(",", Enumerable.Repeat("connected", 2 + phoneCall.Members.Count)))
                Next
                Return snapshot.ToArray()
            Case Else
                Throw New InvalidOperationException("Unknown request " & f(1))
        End Select
        Return {}
    End Function

    Private Function Find(ByVal deviceId As String) As Station
        Dim station As Station = Nothing
        If Not stations.TryGetValue(deviceId, station) Then Throw New InvalidOperationException("Unknown device " & deviceId)
        Return station
    End Function

    ''' <summary>
    ''' The call appearance lamp of the call's extension, red, goes to the extension's monitors.
    ''' </summary>
    Private Sub Lamp(ByVal phoneCall As PhoneCall, ByVal mode As String)
        For Each station As Station In stations.Values.Where(Function(s) s.Extension = phoneCall.Extension)
            Notify(station, "LampModeEvent", "263", mode, "Red")
        Next
    End Sub

    Private Sub SetHook(ByVal station As Station, ByVal onHook As Boolean)
        If station.OnHook = onHook Then Return
        station.OnHook = onHook
        Notify(station, "HookswitchEvent", onHook.ToString())
    End Sub

    ''' <summary>
    ''' Takes the device out of its call, ending its media, and puts it on-hook.
    ''' </summary>
    Private Sub Leave(ByVal station As Station)
        If station.InCall IsNot Nothing Then
            station.InCall.Members.Remove(station)
            station.InCall = Nothing
            StopRecording(station)
            StopPlaying(station)
            If station.Media IsNot Nothing Then
                station.Media.Close()
                station.Media = Nothing
                Notify(station, "MediaStoppedEvent")
            End If
        End If
        SetHook(station, True)
    End Sub

    Private Sub StopRecording(ByVal station As Station)
        If station.Recording Is Nothing Then Return
        station.Recording.Close()
        station.Recording = Nothing
        Notify(station, "RecordingStoppedEvent")
    End Sub

    Private Sub StopPlaying(ByVal station As Station)
        If station.Playlist Is Nothing Then Return
        station.Player?.Close()
        station.Player = Nothing
        station.Playlist = Nothing
        Notify(station, "PlayingStoppedEvent")
    End Sub

    ''' <summary>
    ''' Sends an event to the device's session when its monitor turned it on.
    ''' </summary>
    Private Sub Notify(ByVal station As Station, ByVal eventName As String, ByVal ParamArray fields() As String)
        If Not station.Monitored.Contains(If(eventName = "RecordingStoppedEvent", "RecordingEvent", eventName)) Then Return
        station.Session.Send({"E", station.Id, eventName}.Concat(fields).ToArray())
        Console.WriteLine("event " & eventName & " " & String.Join(" ", fields) & " to " & station.Id)
    End Sub

    ''' <summary>
    ''' Every 20 ms each call takes the caller's next 160 bytes to every device in it: as RTP to a
    ''' device that has its media on the PC (MediaMode Client), and into the recording of a device
    ''' that records on the server. What the devices send back or play is what the caller hears.
    ''' </summary>
    Private Sub SendMedia()
        While True
            Thread.Sleep(20)
            SyncLock gate
                For Each phoneCall As PhoneCall In calls
                    Dim frame(159) As Byte
                    For index As Integer = 0 To frame.Length - 1
                        frame(index) = phoneCall.Audio(phoneCall.Position)
                        phoneCall.Position = (phoneCall.Position + 1) Mod phoneCall.Audio.Length
                    Next
                    For Each member As Station In phoneCall.Members
                        If member.Media IsNot Nothing Then SendRtp(member, frame, phoneCall.Heard)
                        member.Recording?.Write(frame, 0, frame.Length)
                        If member.Playlist IsNot Nothing Then Play(member, phoneCall.Heard)
                    Next
                    phoneCall.Heard.Flush()
                Next
            End SyncLock
        End While
    End Sub

    Private Sub SendRtp(ByVal station As Station, ByVal frame() As Byte, ByVal heard As FileStream)
        station.Sequence += 1
        Dim packet(11 + frame.Length) As Byte
        packet(0) = &H80 ' RTP version 2; byte 1, payload type 0, is G.711 mu-law
        packet(2) = CByte((station.Sequence >> 8) And &HFF)
        packet(3) = CByte(station.Sequence And &HFF)
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(station.Sequence * frame.Length)).CopyTo(packet, 4)
        frame.CopyTo(packet, 12)
        Try
            station.Media.Send(packet, packet.Length, station.RtpAddress, CInt(station.RtpPort))
        Catch ex As SocketException
        End Try
        While station.Media.Available > 0
            Dim sender As IPEndPoint = Nothing
            Dim received() As Byte = station.Media.Receive(sender)
            heard.Write(received, 12, received.Length - 12)
        End While
    End Sub

    ''' <summary>
    ''' Plays the next 160 bytes of the device's files, each after its 32-byte .snd header if it
    ''' has one; when the files are done, playing stops.
    ''' </summary>
    Private Sub Play(ByVal station As Station, ByVal heard As FileStream)
        Dim frame(159) As Byte
        Dim count As Integer = 0
        While count < frame.Length
            If station.Player Is Nothing Then
                If station.Playlist.Count = 0 Then Exit While
                station.Player = File.OpenRead(station.Playlist.Dequeue())
                Dim magic(3) As Byte
                station.Player.Read(magic, 0, magic.Length)
                station.Player.Position = If(Text.Encoding.ASCII.GetString(magic) = ".snd", 32, 0)
            End If
            Dim read As Integer = station.Player.Read(frame, count, frame.Length - count)
            If read = 0 Then
                station.Player.Close()
                station.Player = Nothing
            End If
            count += read
        End While
        heard.Write(frame, 0, count)
        If count < frame.Length Then StopPlaying(station)
    End Sub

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
        Public OnHook As Boolean = True
        Public InCall As PhoneCall
        ''' <summary>The socket of the device's media while it is in a call in MediaMode Client.</summary>
        Public Media As UdpClient
        Public Sequence As Integer
        Public Recording As FileStream
        ''' <summary>The files still to play while the device plays into its call.</summary>
        Public Playlist As Queue(Of String)
        Public Player As FileStream
    End Class

    Private Class PhoneCall
        Public Id As String
        Public Extension As String
        Public Caller As String
        Public Audio() As Byte
        Public Position As Integer
        Public Heard As FileStream
        Public ReadOnly Members As New List(Of Station)
    End Class
End Module
