' Stand-in for the Media of the DMCC .NET SDK: asks the AES to record or play on a device that is
' registered with MediaMode Server, and raises the media, recording and playing events.
Public Class Media
    Public Enum MediaMode
        None
        Client
        Server
    End Enum

    Public Class PlayRepeatInfo
    End Class

    ''' <summary>
    ''' The media events that StartMonitor turns on; the constructor sets them all.
    ''' </summary>
    Public Class MediaEvents
        Public Property MediaStartedEvent As Boolean
        Public Property MediaStoppedEvent As Boolean
        Public Property PlayingEvent As Boolean
        Public Property PlayingStoppedEvent As Boolean
        Public Property PlayingSuspendedEvent As Boolean
        Public Property RecordingEvent As Boolean
        Public Property RecordingSuspendedEvent As Boolean
        Public Property TonesDetectedEvent As Boolean
        Public Property TonesRetrievedEvent As Boolean

        Public Sub New(ByVal allEvents As Boolean)
            MediaStartedEvent = allEvents
            MediaStoppedEvent = allEvents
            PlayingEvent = allEvents
            PlayingStoppedEvent = allEvents
            PlayingSuspendedEvent = allEvents
            RecordingEvent = allEvents
            RecordingSuspendedEvent = allEvents
            TonesDetectedEvent = allEvents
            TonesRetrievedEvent = allEvents
        End Sub
    End Class

    ''' <summary>
    ''' Media has started: the packet size and the address and port that RTP goes back to.
    ''' </summary>
    Public Class MediaStartedEventArgs
        Public Class RtpAddress
            Public ReadOnly Property getIpAddress As String
            Public ReadOnly Property getPort As Integer

            Friend Sub New(ByVal ipAddress As String, ByVal port As String)
                getIpAddress = ipAddress
                getPort = CInt(port)
            End Sub
        End Class

        Public ReadOnly Property getPacketSize As Integer
        Public ReadOnly Property getRtpIpAddress As RtpAddress

        Friend Sub New(ByVal f() As String)
            getPacketSize = CInt(f(3))
            getRtpIpAddress = New RtpAddress(f(4), f(5))
        End Sub
    End Class

    Public Class MediaStoppedEventArgs
    End Class

    Public Class RecordingEventArgs
        Public ReadOnly Property getFileName As String

        Friend Sub New(ByVal f() As String)
            getFileName = f(3)
        End Sub
    End Class

    Public Class RecordingStoppedEventArgs
    End Class

    Public Class PlayingEventArgs
    End Class

    Public Class PlayingStoppedEventArgs
    End Class

    Public Event OnMediaStartedEvent(ByVal sender As Object, ByVal e As MediaStartedEventArgs)
    Public Event OnMediaStoppedEvent(ByVal sender As Object, ByVal e As MediaStoppedEventArgs)
    Public Event OnRecordingEvent(ByVal sender As Object, ByVal e As RecordingEventArgs)
    Public Event OnRecordingStoppedEvent(ByVal sender As Object, ByVal e As RecordingStoppedEventArgs)
    Public Event OnPlayingEvent(ByVal sender As Object, ByVal e As PlayingEventArgs)
    Public Event OnPlayingStoppedEvent(ByVal sender As Object, ByVal e As PlayingStoppedEventArgs)

    Private ReadOnly device As Device

    Friend Sub New(ByVal device As Device)
        Me.device = device
    End Sub

    Public Function StartMonitor(ByVal events As MediaEvents, ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "StartMonitor", device.getDeviceIdAsString, ServiceProvider.EnabledNames(events))
    End Function

    ''' <summary>
    ''' Asks the AES to record the device's call into a file of its own naming; the name, the
    ''' length limit and the option that the caller gives are not sent.
    ''' </summary>
    Public Function StartRecording(ByVal fileName As String, ByVal maxDuration As Integer, ByVal unusedOption As Boolean, ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "StartRecording", device.getDeviceIdAsString)
    End Function

    Public Function StopRecording(ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "StopRecording", device.getDeviceIdAsString)
    End Function

    ''' <summary>
    ''' Asks the AES to play the files, one after the other, into the device's call; the repeat
    ''' settings are not sent.
    ''' </summary>
    Public Function StartPlaying(ByVal fileList As List(Of String), ByVal unusedOption As Boolean, ByVal repeatInfo As PlayRepeatInfo, ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, {"StartPlaying", device.getDeviceIdAsString}.Concat(fileList).ToArray())
    End Function

    Public Function StopPlaying(ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "StopPlaying", device.getDeviceIdAsString)
    End Function

    Friend Sub Raise(ByVal eventName As String, ByVal f() As String)
        Select Case eventName
            Case "MediaStartedEvent"
                RaiseEvent OnMediaStartedEvent(Me, New MediaStartedEventArgs(f))
            Case "MediaStoppedEvent"
                RaiseEvent OnMediaStoppedEvent(Me, New MediaStoppedEventArgs())
            Case "RecordingEvent"
                RaiseEvent OnRecordingEvent(Me, New RecordingEventArgs(f))
            Case "RecordingStoppedEvent"
                RaiseEvent OnRecordingStoppedEvent(Me, New RecordingStoppedEventArgs())
            Case "PlayingEvent"
                RaiseEvent OnPlayingEvent(Me, New PlayingEventArgs())
            Case "PlayingStoppedEvent"
                RaiseEvent OnPlayingStoppedEvent(Me, New PlayingStoppedEventArgs())
        End Select
    End Sub
End Class
