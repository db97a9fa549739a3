' Stand-in for the Device of the DMCC .NET SDK: one extension on the switch, known by the device ID
' that GetDeviceId gets from the AES. Its Phone, and the Phone's Media, take its events.
Public Class Device
    Public Class GetDeviceIdResponseArgs
        Public ReadOnly Property getInvokeId As Integer
        Public ReadOnly Property getError As String

        Friend Sub New(ByVal f() As String)
            getInvokeId = CInt(f(0))
            getError = f(1)
        End Sub
    End Class

    Public Event OnGetDeviceIdResponse(ByVal sender As Object, ByVal e As GetDeviceIdResponseArgs)

    Public ReadOnly Property getPhone As Phone
    Friend ReadOnly provider As ServiceProvider
    Private deviceId As String = ""
    Private extension As String = ""

    Friend Sub New(ByVal provider As ServiceProvider)
        Me.provider = provider
        getPhone = New Phone(Me)
    End Sub

    Public Function getDeviceIdAsString() As String
        Return deviceId
    End Function

    Public Function getExtension() As String
        Return extension
    End Function

    Public Function GetDeviceId(ByVal extension As String, ByVal switchName As String, ByVal switchIpInterface As String, ByVal controllableByOtherSessions As Boolean, ByVal userState As Object) As Integer
        Me.extension = extension
        Return provider.Send(Sub(f)
                                 If f(1) = "" Then
                                     deviceId = f(2)
                                     provider.AddDevice(Me)
                                 End If
                                 RaiseEvent OnGetDeviceIdResponse(Me, New GetDeviceIdResponseArgs(f))
                             End Sub, "GetDeviceId", extension, switchName, switchIpInterface)
    End Function
End Class
