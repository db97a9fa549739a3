' Stand-in for the ThirdPartyCallController of the DMCC .NET SDK: its requests go out through the
' ServiceProvider's connection, and their answers come back as the On...Response events.
Public Class ThirdPartyCallController
    Public Enum SingleStepConferenceCallParticipationType
        Active
    End Enum

    Public Class SingleStepConferenceCallResponseArgs
        Public ReadOnly Property getError As String

        Friend Sub New(ByVal f() As String)
            getError = f(1)
        End Sub
    End Class

    ''' <summary>
    ''' The snapshotted device and the calls on it: fields 2 on are the device ID, then for each
    ''' call its connection ID and the comma-separated states of its connections.
    ''' </summary>
    Public Class SnapshotDeviceResponseArgs
        Public Class DeviceInfo
            Public ReadOnly Property getConnectionId As String
            Public ReadOnly Property getLocalConnectionStateList As List(Of String)

            Friend Sub New(ByVal connectionId As String, ByVal states As String)
                getConnectionId = connectionId
                getLocalConnectionStateList = states.Split(","c).ToList()
            End Sub
        End Class

        Public ReadOnly Property getError As String
        Public ReadOnly Property getDeviceIdAsString As String
        Public ReadOnly Property getDeviceInfoList As New List(Of DeviceInfo)

        Friend Sub New(ByVal f() As String)
            getError = f(1)
            getDeviceIdAsString = f(2)
            For index As Integer = 3 To f.Length - 2 Step 2
                If f(index) IsNot Nothing Then getDeviceInfoList.Add(New DeviceInfo(f(index), f(index + 1)))
            Next
        End Sub
    End Class

    Public Event OnSingleStepConferenceCallResponse(ByVal sender As Object, ByVal e As SingleStepConferenceCallResponseArgs)
    Public Event OnSnapshotDeviceResponse(ByVal sender As Object, ByVal e As SnapshotDeviceResponseArgs)

    Private ReadOnly provider As ServiceProvider

    Friend Sub New(ByVal provider As ServiceProvider)
        Me.provider = provider
    End Sub

    Public Function SnapshotDevice(ByVal deviceId As String, ByVal userState As Object) As Integer
        Return provider.Send(Sub(f) RaiseEvent OnSnapshotDeviceResponse(Me, New SnapshotDeviceResponseArgs(f)), "SnapshotDevice", deviceId)
    End Function

    Public Function SingleStepConferenceCall(ByVal connectionId As String, ByVal deviceToJoin As String, ByVal participationType As SingleStepConferenceCallParticipationType, ByVal userState As Object) As Integer
        Return provider.Send(Sub(f) RaiseEvent OnSingleStepConferenceCallResponse(Me, New SingleStepConferenceCallResponseArgs(f)), "SingleStepConferenceCall", connectionId, deviceToJoin, participationType.ToString())
    End Function
End Class
