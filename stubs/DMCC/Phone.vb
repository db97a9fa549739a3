' Stand-in for the Phone of the DMCC .NET SDK: registers its device as a softphone and raises the
' lamp and hookswitch events of the device; the other events go on to its Media.
Public Class Phone
    Public Enum LampColor
        Red
        Green
    End Enum

    Public Enum LampState
        FlashFast
        FlashSlow
    End Enum

    Public Class PhoneLampModeItem
        Public ReadOnly Property getLampId As String
        Public ReadOnly Property getLampMode As LampState
        Public ReadOnly Property getLampColor As LampColor

        Friend Sub New(ByVal f() As String)
            getLampId = f(3)
            ' Enum.Parse throws for any mode or colour name other than the two in each enum above,
            ' and ReadLines only logs that error, so this stub drops such a lamp event instead of
            ' raising OnLampUpdatedEvent.
            getLampMode = CType([Enum].Parse(GetType(LampState), f(4)), LampState)
            getLampColor = CType([Enum].Parse(GetType(LampColor), f(5)), LampColor)
        End Sub
    End Class

    Public Class LampUpdatedEventArgs
        Public ReadOnly Property getLampModeItem As PhoneLampModeItem

        Friend Sub New(ByVal f() As String)
            getLampModeItem = New PhoneLampModeItem(f)
        End Sub
    End Class

    Public Class HookswitchUpdatedEventArgs
        Public ReadOnly Property getOnHookState As Boolean

        Friend Sub New(ByVal f() As String)
            getOnHookState = CBool(f(3))
        End Sub
    End Class

    Public Class GetDisplayResponseArgs
        Public ReadOnly Property getContentsOfDisplay As String

        Friend Sub New(ByVal f() As String)
            getContentsOfDisplay = f(2)
        End Sub
    End Class

    Public Class RegisterTerminalResponseArgs
        Public ReadOnly Property getError As String
        Public ReadOnly Property getCode As String
        Public ReadOnly Property getReason As String

        Friend Sub New(ByVal f() As String)
            getError = f(1)
            getCode = f(2)
            getReason = f(3)
        End Sub
    End Class

    ''' <summary>
    ''' The phone events that StartMonitor turns on; the constructor sets them all.
    ''' </summary>
    Public Class PhoneEvents
        Public Property DisplayUpdatedEvent As Boolean
        Public Property HookswitchEvent As Boolean
        Public Property LampModeEvent As Boolean
        Public Property RingerStatusEvent As Boolean

        Public Sub New(ByVal allEvents As Boolean)
            DisplayUpdatedEvent = allEvents
            HookswitchEvent = allEvents
            LampModeEvent = allEvents
            RingerStatusEvent = allEvents
        End Sub
    End Class

    Public Class LoginInfo
        Public Property ExtensionPassword As String
        Public Property ForceLogin As Boolean
    End Class

    Public Class MediaInfo
        Public Property MediaControl As Media.MediaMode
        Public Property RtpIpAddress As String
        Public Property RtpIpPort As String
        Public Property RtcpIpAddress As String
        Public Property RtcpIpPort As String
        Public Property CodecList As List(Of String)
    End Class

    Public Event OnRegisterTerminalResponse(ByVal sender As Object, ByVal e As RegisterTerminalResponseArgs)
    Public Event OnGetDisplayResponse(ByVal sender As Object, ByVal e As GetDisplayResponseArgs)
    Public Event OnLampUpdatedEvent(ByVal sender As Object, ByVal e As LampUpdatedEventArgs)
    Public Event OnHookswitchUpdatedEvent(ByVal sender As Object, ByVal e As HookswitchUpdatedEventArgs)

    Public ReadOnly Property getMedia As Media
    Private ReadOnly device As Device

    Friend Sub New(ByVal device As Device)
        Me.device = device
        getMedia = New Media(device)
    End Sub

    Public Function StartMonitor(ByVal events As PhoneEvents, ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "StartMonitor", device.getDeviceIdAsString, ServiceProvider.EnabledNames(events))
    End Function

    ''' <summary>
    ''' Registers the device with the extension's password and the media mode, RTP and RTCP
    ''' addresses of mediaInfo; the codec is not sent, as the AES stand-in takes only g711U.
    ''' </summary>
    Public Function RegisterTerminal(ByVal loginInfo As LoginInfo, ByVal mediaInfo As MediaInfo, ByVal userState As Object) As Integer
        Return device.provider.Send(Sub(f) RaiseEvent OnRegisterTerminalResponse(Me, New RegisterTerminalResponseArgs(f)), "RegisterTerminal", device.getDeviceIdAsString, loginInfo.ExtensionPassword, mediaInfo.MediaControl.ToString(), mediaInfo.RtpIpAddress, mediaInfo.RtpIpPort, mediaInfo.RtcpIpAddress, mediaInfo.RtcpIpPort)
    End Function

    Public Function UnregisterTerminal(ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "UnregisterTerminal", device.getDeviceIdAsString)
    End Function

    Public Function GetDisplay(ByVal userState As Object) As Integer
        Return device.provider.Send(Sub(f) RaiseEvent OnGetDisplayResponse(Me, New GetDisplayResponseArgs(f)), "GetDisplay", device.getDeviceIdAsString)
    End Function

    Public Function SetHookswitchStatus(ByVal onHook As Boolean, ByVal userState As Object) As Integer
        Return device.provider.Send(Nothing, "SetHookswitchStatus", device.getDeviceIdAsString, onHook.ToString())
    End Function

    Friend Sub Raise(ByVal eventName As String, ByVal f() As String)
        Select Case eventName
            Case "LampModeEvent"
                RaiseEvent OnLampUpdatedEvent(Me, New LampUpdatedEventArgs(f))
            Case "HookswitchEvent"
                RaiseEvent OnHookswitchUpdatedEvent(Me, New HookswitchUpdatedEventArgs(f))
            Case Else
                getMedia.Raise(eventName, f)
        End Select
    End Sub
End Class
