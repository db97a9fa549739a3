' Stand-in for the ServiceProvider of the DMCC .NET SDK, which no registry serves. It holds the
' TCP connection to the AES (here the AES stand-in in stubs/AES) and carries every request as one
' tab-separated text line, "<invoke ID> <request> <fields...>". The server answers a request with
' "<invoke ID> <error> <fields...>" (the error is empty on success) and sends unsolicited events as
' "E <device ID> <event> <fields...>". Answers and events are raised on the reader thread.
Public Class ServiceProvider
    Public Class StartApplicationSessionResponseArgs
    End Class

    Public Class ServiceProviderObjectDeactivatedEventArgs
        Public Enum ServiceProviderObjectDeactivatedReason
            ApplicationShuttingDown
        End Enum
    End Class

    Public Event OnStartApplicationSessionResponse(ByVal sender As Object, ByVal e As StartApplicationSessionResponseArgs)

    Public ReadOnly Property getThirdPartyCallController As New ThirdPartyCallController(Me)

    Private ReadOnly answerHandlers As New Dictionary(Of Integer, Action(Of String()))
    Private ReadOnly devicesById As New Dictionary(Of String, Device)
    Private writer As StreamWriter
    Private lastInvokeId As Integer

    ''' <summary>
    ''' Connects to the AES and asks it for an application session. Returns -1 when no connection
    ''' can be made, else the invoke ID of the request. The session and certificate options after
    ''' the password are taken and not used.
    ''' </summary>
    Public Function StartApplicationSession(ByVal serverIpAddress As String, ByVal serverPort As Integer, ByVal applicationName As String, ByVal userName As String, ByVal userPassword As String, ByVal sessionCleanupDelay As Integer, ByVal sessionDuration As Integer, ByVal protocolVersion As String, ByVal secureSocket As Boolean, ByVal userState As Object, ByVal firstUnusedOption As Boolean, ByVal secondUnusedOption As Boolean) As Integer
        Try
            Dim client As New TcpClient()
            client.Connect(serverIpAddress, serverPort)
            writer = New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbLf}
            Dim reader As New StreamReader(client.GetStream())
            Dim readerThread As New Thread(Sub() ReadLines(reader)) With {.IsBackground = True}
            readerThread.Start()
        Catch ex As Exception
            Return -1
        End Try
        Return Send(Sub(f) RaiseEvent OnStartApplicationSessionResponse(Me, New StartApplicationSessionResponseArgs()), "StartApplicationSession", applicationName, userName, userPassword)
    End Function

    Public Function GetNewDevice() As Device
        Return New Device(Me)
    End Function

    Public Function ShutDown(ByVal reason As ServiceProviderObjectDeactivatedEventArgs.ServiceProviderObjectDeactivatedReason, ByVal message As String) As Integer
        Return Send(Nothing, "ShutDown", reason.ToString(), message)
    End Function

    ''' <summary>
    ''' Sends one request; onAnswer, if any, gets the answer's fields: invoke ID, error, then the rest.
    ''' </summary>
    Friend Function Send(ByVal onAnswer As Action(Of String()), ByVal ParamArray request() As String) As Integer
        Dim invokeId As Integer = Interlocked.Increment(lastInvokeId)
        SyncLock answerHandlers
            answerHandlers(invokeId) = onAnswer
        End SyncLock
        SyncLock writer
            writer.WriteLine(invokeId & vbTab & String.Join(vbTab, request))
        End SyncLock
        Return invokeId
    End Function

    Friend Sub AddDevice(ByVal device As Device)
        SyncLock devicesById
            devicesById(device.getDeviceIdAsString) = device
        End SyncLock
    End Sub

    ''' <summary>
    ''' Hands each answer to the handler of its request and each event to its device. A line is
    ''' padded with empty fields, so a field that the server left out reads as Nothing.
    ''' </summary>
    Private Sub ReadLines(ByVal reader As StreamReader)
        Dim line As String = reader.ReadLine()
        While line IsNot Nothing
            Dim f() As String = line.Split(ControlChars.Tab)
            ReDim Preserve f(Math.Max(f.Length, 8) - 1)
            Try
                If f(0) = "E" Then
                    Dim device As Device = Nothing
                    SyncLock devicesById
                        devicesById.TryGetValue(f(1), device)
                    End SyncLock
                    device?.getPhone.Raise(f(2), f)
                Else
                    Dim onAnswer As Action(Of String()) = Nothing
                    SyncLock answerHandlers
                        answerHandlers.TryGetValue(CInt(f(0)), onAnswer)
                        answerHandlers.Remove(CInt(f(0)))
                    End SyncLock
                    onAnswer?.Invoke(f)
                End If
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            End Try
            line = reader.ReadLine()
        End While
    End Sub

    ''' <summary>
    ''' The names of the Boolean options that are turned on, as StartMonitor sends them.
    ''' </summary>
    Friend Shared Function EnabledNames(ByVal options As Object) As String
        Return String.Join(",", From p In options.GetType().GetProperties() Where CBool(p.GetValue(options)) Select p.Name)
    End Function
End Class
