Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading


Imports Avaya.ApplicationEnablement.DMCC


''' <summary>
''' This application is meant to indicate the usage of some of the call control and media
''' functions as provided by the DMCC.Net 2.x/CMAPI 2.x API, specifically: ThirdPartyCallController, Device,
''' Phone, Media.
''' 
''' This simple record application simulates the recording provided by an existing call recorder
''' such as Aspect or Verint. 
''' 
''' 
''' </summary>
Partial Friend Class Form1
    Inherits System.Windows.Forms.Form
    ' This is the DMCC ServiceProvider object.

    ' The SDK user should create a ServiceProvider object with each pair
    ' of DMCC AES endpoints that is used by the application. In our case
    ' we're only accessing a single AES.
    '
    ' Common resources used by all parts of the application DMCC SDK (ServiceProvider,
    ' Device, and Phone objects and the underlying connection used for communicating
    ' with the server) are managed by instances of the ServiceProvider class. There should
    ' be one instance of ServiceProvider for each server/port combination that your
    ' application uses. Thus, objects such as Phone and Device that use the same
    ' underlying resources should specify the same ServiceProvider instance in their
    ' constructor.
    '
    Dim dmccServiceProvider As New ServiceProvider()
    ''' <summary>
    ''' Set only when every connection of the snapshot is connected; read when building the
    ''' conference target and when retrying a failed conference.
    ''' </summary>
    Private lastSnapshotDeviceResponseArgsReceived As ThirdPartyCallController.SnapshotDeviceResponseArgs = Nothing

    ' The DMCC.Net Device and Phone (these are both created by the GetNewDevice, as the Phone
    ' is contained within the Device object.) object both represent the originator extension 
    ' of the simulated recorded call. The Device object handles registration of the extension 
    ' HDU (via the Phone object). 
    ' 
    Dim ownerDevice As Device = Nothing

    ' This DMCC.Net Device and Phone (both created by GetNewDevice) and Media object represent the recording
    ' extension of the simulated recording device.

    Dim recordingDevice As Device = Nothing

    ' This boolean indicates whether or not this application is currently recording.
    Dim currentlyRecording As Boolean = False

    ' This string variable indicates what extension is currently being recorded
    Dim currentDisplay As String = ""

    ' This boolean indicates whether or not the recording extension is currently on-hook.
    ' A new recording is only set up while the recorder is on-hook.

    Dim recorderOnHook As Boolean = True

    ' This boolean indicates that the caller placing the call has hung up. Only after we
    ' see this will we initiate a new recording
    Dim originatorIdle As Boolean = True

    Dim packetSize As Integer = 0

    Dim mediaStartedRtpIpAddress As String = ""
    Dim mediaStartedRtpPort As Integer = 0
    Dim rtpPort As Integer = 4725
    Dim rtcpPort As Integer = 4726

    Dim rtpReceiver As System.Net.Sockets.UdpClient = Nothing
    Dim rtcpReceiver As System.Net.Sockets.UdpClient = Nothing
    Dim shuttingDown As Boolean = False

    Dim instanceRtpReceiver As System.Threading.Thread
    Dim instanceRtcpReceiver As System.Threading.Thread

    Public Sub New()
        InitializeComponent()
        ' rtpReceiverThread writes recordedFileSizeTextBox from a worker thread, and the SDK
        ' handlers change controls directly. With this check on, such calls throw
        ' InvalidOperationException under the debugger.
        Form.CheckForIllegalCrossThreadCalls = False

        ' Disable buttons which user would not want to use right away
        playRecordingButton.Enabled = False
        recordButton.Enabled = False
        ' Only if user chooses to save recording to PC will the file size textbox be of interest
        recordedFileSizeTextBox.Visible = False
        recordedFileSizeLabel.Visible = False

        InitializeCallbacks(Me.dmccServiceProvider)

        Dim localhostInfo As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
        ' Take the first IP in the list of reported IP addresses.
        If (localhostInfo.AddressList.Length > 0) Then
            localIpAddressTextbox.Text = localhostInfo.AddressList(0).ToString
        End If
        If (localhostInfo.AddressList.Length > 1) Then
            Dim message As String = "Multiple NICs found ( "
            For index As Integer = 0 To localhostInfo.AddressList.Length - 1
                message = message + localhostInfo.AddressList(index).ToString() + " "
            Next
            message = message + " ). " + localIpAddressTextbox.Text + "  will be used to receive the media. If this is not correct then you can override via the configuration screen."
            MessageBox.Show(message, "")
        End If

    End Sub


    Private Sub registerButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles registerButton.Click
        Try
            ' First disable all stuff so when user attempts to do some unseasonable actions such as re-register the system
            ' does not behave abnormally.
            globalHandleTextbox.Enabled = False
            GlobalPasswordTextBox.Enabled = False
            AesIpAddr.Enabled = False
            cmIpAddr.Enabled = False
            extension.Enabled = False
            password.Enabled = False
            recordingExtension.Enabled = False
            recordingPassword.Enabled = False
            registerButton.Enabled = False
            RecordtoPcCheckBox.Enabled = False
            ' The PC option is locked once registration starts. The recorder's media mode is
            ' chosen from this checkbox at registration, and later handlers read the same checkbox
            ' to pick PC or server recording.
            If RecordtoPcCheckBox.Checked Then
                playRecordingButton.Enabled = True
                recordedFileSizeTextBox.Visible = True
                recordedFileSizeLabel.Visible = True
            Else
                recordedFileSizeTextBox.Visible = False
                recordedFileSizeLabel.Visible = False
            End If

            ' 
            ' Although it is possible to start multiple SDK Application sessions we have chosen
            ' to illustrate the application functionality with a single Application session.
            '
            ' Open a new connection to AES
            ' 
            If (Me.dmccServiceProvider.StartApplicationSession(AesIpAddr.Text, 4721, "Simple Record", globalHandleTextbox.Text, GlobalPasswordTextBox.Text, 5, 180, "3.0", False, Nothing, True, True) = -1) Then
                MessageBox.Show("Start Application Failed")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This is called from the constructor, so the handlers are attached before registerButton can
    ''' start a session.
    ''' </summary>
    Public Sub InitializeCallbacks(ByVal ServiceProvider As ServiceProvider)
        ' Indicate that we want to receive the event that starting a DMCC application
        ' session has resulted in.

        AddHandler ServiceProvider.OnStartApplicationSessionResponse, AddressOf ServiceProvider_OnStartApplicationSessionResponse

        ' Indicate that we want to receive the event that providing details as to the 
        ' setting up of a conference in a single step has resulted in.
        AddHandler ServiceProvider.getThirdPartyCallController.OnSingleStepConferenceCallResponse, AddressOf getThirdPartyCallController_OnSingleStepConferenceCallResponse

        ' Indicate that we want to receive the event that is delivered when a 
        ' DMCC Third Party CallController Snapshot Device request is processed
        AddHandler ServiceProvider.getThirdPartyCallController.OnSnapshotDeviceResponse, AddressOf getThirdPartyCallController_OnSnapshotDeviceResponse

    End Sub

    ''' <summary>
    ''' This method is called when an event is received, in response to a snapshot request,
    ''' that provides information of what calls are associated with the snapshotted extension.
    ''' 
    ''' </summary>
    ''' <param name="sender">The "sender" object provided allows the callback methods to identify which device has generated
    ''' the response.
    ''' </param>
    ''' <param name="e">The information provided in the response to a Snapshot Device request. It is 
    ''' necessary to first check for any error indications and then, in the absence of an error, 
    ''' check for what calls are currently being handled by this device.
    ''' </param>
    ''' <remarks>
    ''' The Snapshot response for a device will provide information as to all
    ''' calls associated with the device. The connection states of these calls
    ''' are checked before the recording is set up.
    ''' </remarks>
    Public Sub getThirdPartyCallController_OnSnapshotDeviceResponse(ByVal sender As Object, ByVal e As ThirdPartyCallController.SnapshotDeviceResponseArgs)
        Try
            ' Only if there was an extension lamp that indicates an active call will we be interested
            ' in proceeding, otherwise we simply do not show this response.
            If originatorIdle Then
                ' No need to even parse this information now as the caller has already hung up
                Return
            End If

            If (e.getError <> "") Then
                ' Display error information but don't halt this application. The application would
                ' normally be expected to continue to perform other functions so don't want to
                ' assume that all DMCC sessions are now useless.
                MessageBox.Show(e.getError, "getThirdPartyCallController_OnSnapshotDeviceResponse")
                Return
            End If
            'Monitor the recorder device's hookswitch status - we will not proceed unless the
            'recorder is on-hook
            If (recorderOnHook = False) Then
                Return
            Else
                ' Make sure that every connection of the call is in the connected state.
                ' If another state is found then wait and request a new snapshot without
                ' proceeding to the rest of the processing.
                Dim deviceIndex As Integer
                Dim stateIndex As Integer
                For deviceIndex = 0 To e.getDeviceInfoList.Count - 1
                    Dim deviceInfo As ThirdPartyCallController.SnapshotDeviceResponseArgs.DeviceInfo = e.getDeviceInfoList(deviceIndex)
                    For stateIndex = 0 To deviceInfo.getLocalConnectionStateList.Count - 1
                        If deviceInfo.getLocalConnectionStateList(stateIndex).ToString = "null" Then Continue For
                        If deviceInfo.getLocalConnectionStateList(stateIndex).ToString <> "connected" Then
                            Thread.Sleep(1000)
                            ' A connection that is neither "null" nor "connected" blocks this
                            ' event thread for one second and requests a fresh snapshot. The
                            ' handler repeats until every connection is connected, the caller goes
                            ' idle, or the recorder is found off-hook.
                            dmccServiceProvider.getThirdPartyCallController.SnapshotDevice(ownerDevice.getDeviceIdAsString, Nothing)
                            Return
                        End If
                    Next
                Next
            End If

            If (e.getError.Length > 0) Then
                MessageBox.Show(e.getError)
                Return
            End If

            ' The snapshot is saved only after all its connections are connected. The display
            ' handler builds the conference target from it, and the conference failure handler
            ' replays it.
            lastSnapshotDeviceResponseArgsReceived = e
            Me.ownerDevice.getPhone.GetDisplay(Nothing)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Handler for the response to the SingleStepConferenceCall request which adds the
    ''' recording extension to the call.
    '''  
    ''' </summary>
    ''' <param name="sender">The object that sent the response.</param>
    ''' <param name="e">Indicates whether or not the SingleStepConferenceCall request has
    ''' been successful.
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Public Sub getThirdPartyCallController_OnSingleStepConferenceCallResponse(ByVal sender As Object, ByVal e As ThirdPartyCallController.SingleStepConferenceCallResponseArgs)

        If (e.getError.Length > 0) Then
            recorderOnHook = True
            recordingDevice.getPhone.SetHookswitchStatus(True, Nothing)
            Thread.Sleep(1000)
            ' Process the last snapshot again.
            getThirdPartyCallController_OnSnapshotDeviceResponse(sender, lastSnapshotDeviceResponseArgsReceived)
            Return
        End If
        '
        ' Depending on whether a file is to be played or the call is to be recorded
        ' we asynchronously invoke any Phone or Media functions.
        ' 
        If (fileNameToBePlayed.Text <> "") Then
            Dim filesToPlay As New List(Of String)

            filesToPlay.Add(fileNameToBePlayed.Text)

            Dim playRepeatInfo As New Media.PlayRepeatInfo

            recordingDevice.getPhone.getMedia.StartPlaying(filesToPlay, False, playRepeatInfo, Nothing)
        Else
            recordButton.Text = "Stop Recording"
            If (RecordtoPcCheckBox.Checked = False) Then
                ' When recording to the PC nothing is started here; getMedia_OnMediaStartedEvent
                ' starts the receiver threads instead.
                recordingDevice.getPhone.getMedia.StartRecording("", -1, False, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Service Provider event handler invoked when started a session with a DMCC
    ''' service has completed the sending of the string request - or failed.
    ''' 
    ''' This method is called to indicate whether or not a DMCC session was
    ''' successfully started with AES/DMCC.
    ''' </summary>
    Public Sub ServiceProvider_OnStartApplicationSessionResponse(ByVal sender As Object, ByVal e As ServiceProvider.StartApplicationSessionResponseArgs)
        Try
            ' Generic parameters (ServiceProvider param and AES Ip Address) are not needed when
            ' getting a new device.
            ownerDevice = Me.dmccServiceProvider.GetNewDevice()

            ' Indicate that we want to receive the event that providing the DMCC deviceId indicating the 
            ' extension specified has resulted in. This deviceId is needed
            ' for sending all device oriented requests.
            AddHandler ownerDevice.OnGetDeviceIdResponse, AddressOf ownerDevice_OnGetDeviceIdResponse

            ' Indicate that we want to receive the event that registering for a set of phone
            ' operations deviceId indicating the extension specified has resulted in.
            AddHandler ownerDevice.getPhone.OnRegisterTerminalResponse, AddressOf ownerDevice_getPhone_OnRegisterTerminalResponse


            AddHandler ownerDevice.getPhone.OnLampUpdatedEvent, AddressOf ownerDevice_getPhone_OnLampUpdatedEvent

            AddHandler ownerDevice.getPhone.OnGetDisplayResponse, AddressOf getPhone_OnGetDisplayResponse
            ' Start by first asynchronously requesting the DMCC deviceId for "Our extension". The same extension 
            ' must be resident at the CM nodeId specified.
            ' 
            ownerDevice.GetDeviceId(extension.Text, cmIpAddr.Text, "", False, ownerDevice)

            ' Generic parameters (ServiceProvider param and AES Ip Address) are not needed when
            ' getting a new device.
            recordingDevice = Me.dmccServiceProvider.GetNewDevice()

            ' Indicate that we want to receive the event that providing the DMCC deviceId indicating the 
            ' extension specified has resulted in. This deviceId is needed
            ' for sending all device oriented requests.

            AddHandler recordingDevice.OnGetDeviceIdResponse, AddressOf recordingDevice_OnGetDeviceIdResponse

            ' Indicate that we want to receive the event that registering for a set of phone
            ' operations deviceId indicating the extension specified has resulted in.
            AddHandler recordingDevice.getPhone.OnRegisterTerminalResponse, AddressOf recordingDevice_getPhone_OnRegisterTerminalResponse

            ' In this case we track unsolicited recording event items sent by the AES
            ' 
            AddHandler recordingDevice.getPhone.getMedia.OnRecordingEvent, AddressOf recordingDevice_getMedia_OnRecordingEvent

            ' Additional information as to current file being recorded.
            ' 
            AddHandler recordingDevice.getPhone.getMedia.OnRecordingStoppedEvent, AddressOf recordingDevice_getMedia_OnRecordingStoppedEvent

            ' In this case we track unsolicited play event items sent by the AES.
            AddHandler recordingDevice.getPhone.getMedia.OnPlayingStoppedEvent, AddressOf recordingDevice_getMedia_OnPlayingStoppedEvent
            AddHandler recordingDevice.getPhone.getMedia.OnPlayingEvent, AddressOf recordingDevice_getMedia_OnPlayingEvent

            AddHandler recordingDevice.getPhone.getMedia.OnMediaStartedEvent, AddressOf getMedia_OnMediaStartedEvent
            AddHandler recordingDevice.getPhone.getMedia.OnMediaStoppedEvent, AddressOf getMedia_OnMediaStoppedEvent

            AddHandler recordingDevice.getPhone.OnHookswitchUpdatedEvent, AddressOf recordingDevice_getPhone_OnHookswitchUpdatedEvent

            ' Then asynchronously request the DMCC deviceId for the recording extension. The same extension 
            ' must be resident at the CM nodeId specified.
            ' 
            recordingDevice.GetDeviceId(recordingExtension.Text, cmIpAddr.Text, "", False, recordingDevice)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Public Sub getPhone_OnGetDisplayResponse(ByVal sender As Object, ByVal e As Phone.GetDisplayResponseArgs)
        Try
            ' A display showing a conference is passed over: currentDisplay keeps its old value
            ' and no further SingleStepConferenceCall is sent.
            If ((e.getContentsOfDisplay.Contains("Conference")) Or (e.getContentsOfDisplay.Contains("CONFERENCE"))) Then
                Return
            End If

            ' save for later use (name of file as well as extension used for naming recorded voice files

            ' First - save what was retrieved from the GetDisplay
            currentDisplay = e.getContentsOfDisplay


            ' Trim trailing white space - it looks better just to display a file name, as opposed
            ' to file name followed by a set of spaces

            currentDisplay = currentDisplay.TrimEnd(Nothing)

            ' Remove any consecutive spaces (this can sometimes happen in a display from Aspect
            ' and other standard protocol adjunct systems.
            While (currentDisplay.Contains("  "))
                currentDisplay = currentDisplay.Replace("  ", " ")
            End While

            ' Remove any "a=" that appears in the display format
            currentDisplay = currentDisplay.Replace("a=", "")

            ' Replace spaces with underscore - so that we don't get lost with spaces etc
            ' in file names.
            currentDisplay = currentDisplay.Replace(" ", "_")

            ' Replace any character that cannot appear in a file name (such as path
            ' separators) with an underscore as well.
            For Each invalidChar As Char In Path.GetInvalidFileNameChars()
                ' Taken together, these steps turn a display of "a=1003 Sales  Queue   " into
                ' "1003_Sales_Queue", which startMediaThreads puts into the file name.
                currentDisplay = currentDisplay.Replace(invalidChar, "_"c)
            Next

            ' The display is used as a code in the names of the recorded files.
            ' This recorder only records a single conversation at a time. This is a simple,
            ' not production grade, recording application.
            Dim extensionBeingRecorded As String

            extensionBeingRecorded = lastSnapshotDeviceResponseArgsReceived.getDeviceIdAsString
            ' This keeps everything from the first ":" onward and puts the recording extension in
            ' front. An ID of "1003:cm:0" with recorder 1025 becomes "1025:cm:0". Without a ":",
            ' Substring(-1) throws into the empty Catch below and no conference is requested.
            extensionBeingRecorded = extensionBeingRecorded.Substring(extensionBeingRecorded.IndexOf(":"))
            extensionBeingRecorded = recordingDevice.getExtension + extensionBeingRecorded
            Dim deviceInfo As ThirdPartyCallController.SnapshotDeviceResponseArgs.DeviceInfo
            ' Only the first call in the snapshot is conferenced. An empty list throws into the
            ' same empty Catch.
            deviceInfo = lastSnapshotDeviceResponseArgsReceived.getDeviceInfoList(0)

            Me.dmccServiceProvider.getThirdPartyCallController.SingleStepConferenceCall(deviceInfo.getConnectionId, extensionBeingRecorded, ThirdPartyCallController.SingleStepConferenceCallParticipationType.Active, Nothing)

            ' Next Step is to wait for result of SingleStepConferenceCall and start recording
        Catch ex As Exception

        End Try

    End Sub

    Public Sub getMedia_OnMediaStoppedEvent(ByVal sender As Object, ByVal e As Media.MediaStoppedEventArgs)
        stopMediaThreads()
        ' Clearing the display makes the next MediaStarted event fetch it again before any
        ' recording starts.
        currentDisplay = ""
    End Sub


    Public Sub getMedia_OnMediaStartedEvent(ByVal sender As Object, ByVal e As Media.MediaStartedEventArgs)
        packetSize = e.getPacketSize
        ' The address and port reported here are where rtpReceiverThread sends the tone packets
        ' back.
        mediaStartedRtpIpAddress = e.getRtpIpAddress.getIpAddress
        mediaStartedRtpPort = e.getRtpIpAddress.getPort
        ' Threads start only once currentDisplay is known, because the file name needs it.
        ' Otherwise the display is fetched again, and its handler sets currentDisplay and sends a
        ' conference request instead of starting the threads.
        If (currentDisplay <> "") Then
            startMediaThreads()
        Else
            ownerDevice.getPhone.GetDisplay(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Keeps recorderOnHook in step with the recorder. The snapshot handler sets up no recording
    ''' while it is False.
    ''' </summary>
    Private Sub recordingDevice_getPhone_OnHookswitchUpdatedEvent(ByVal sender As Object, ByVal e As Phone.HookswitchUpdatedEventArgs)
        recorderOnHook = e.getOnHookState
    End Sub

    ''' <summary>
    ''' A lamp of the originator extension has changed. The call appearance lamp
    ''' indicates whether a call is active or the originator is idle.
    ''' </summary>
    Public Sub ownerDevice_getPhone_OnLampUpdatedEvent(ByVal sender As Object, ByVal e As Phone.LampUpdatedEventArgs)
        Dim phoneLampModeItem As Phone.PhoneLampModeItem = e.getLampModeItem


        If (phoneLampModeItem.getLampColor = Phone.LampColor.Green) Then
            ' Green lamps are not tracked.
            Return
        End If


        ' Only track calls that have been answered - the lamp is solid red or solid green (which all the agent sets
        ' use for calls on auto Answer.


        If (Integer.Parse(phoneLampModeItem.getLampId) <> 263) Then
            Return
        End If

        ' On lamp 263, FlashFast marks the call active and FlashSlow marks the caller idle. Any
        ' other mode only repaints the button.
        If (phoneLampModeItem.getLampMode = Phone.LampState.FlashFast) Then
            originatorIdle = False
            ' currentlyRecording keeps a repeated FlashFast from starting a second recording.
            If currentlyRecording Then
                ' We should be out of here - already recording.
                Return
            End If
            playRecordingButton.Enabled = True
            recordButton.Enabled = True
            If (autoRecordCheckBox.Checked) Then
                ' Simulate that the user pressed the record button 
                recordButton_Click(Nothing, Nothing)
            End If
        ElseIf (phoneLampModeItem.getLampMode = Phone.LampState.FlashSlow) Then
            originatorIdle = True
            currentDisplay = ""
            ' The button text is read here and at the StopRecording check, before stopMediaThreads
            ' at the end of this branch resets it to "Start Recording". Calling stopMediaThreads
            ' earlier would skip both the file name copy and StopRecording.
            If (recordButton.Text = "Stop Recording") Then
                fileNameToBePlayed.Text = recordedFileName.Text
            End If
            If (RecordtoPcCheckBox.Checked = False) Then
                playRecordingButton.Enabled = False
                If (recordButton.Text = "Stop Recording") Then
                    ' Only explicitly stop recording if we are not preserving audio to a file on the PC.
                    recordingDevice.getPhone.getMedia.StopRecording(Nothing)
                End If
            Else
                playRecordingButton.Enabled = True
            End If
            recordButton.Enabled = False
            ' This also puts the recorder back on-hook so the next call can be conferenced.
            stopMediaThreads()
        End If

        recordButton.Invalidate()
    End Sub

    Public Sub ownerDevice_getPhone_OnRegisterTerminalResponse(ByVal sender As Object, ByVal e As Phone.RegisterTerminalResponseArgs)
        ' Code "1" is the only accepted success code, and any error text also counts as failure.
        If (e.getError <> "") Or (e.getCode <> "1") Then
            MessageBox.Show("Error on originator device registration: " + e.getError + " " + e.getCode + " " + e.getReason)
        Else
            MessageBox.Show("Originator registered!")
        End If
    End Sub

    Public Sub ownerDevice_OnGetDeviceIdResponse(ByVal sender As Object, ByVal e As Device.GetDeviceIdResponseArgs)
        MsgBox(e.getInvokeId)
        Try
            If (e.getError <> "") Then
                MessageBox.Show("Did not get a Device ID.")
                Return
            End If

            ' First indicate that we need to monitor for any hookswitch state (to indicate
            ' that the conversation is ended).
            Dim phoneEvents As New Phone.PhoneEvents(False)
            phoneEvents.DisplayUpdatedEvent = False
            phoneEvents.HookswitchEvent = True
            ' Lamp events drive ownerDevice_getPhone_OnLampUpdatedEvent, which starts and stops
            ' recordings.
            phoneEvents.LampModeEvent = True
            phoneEvents.RingerStatusEvent = False

            ' Indicate that we need to start receiving events such as hookswitch related events.
            ' Only these are relevant, for phone extension events.
            ownerDevice.getPhone.StartMonitor(phoneEvents, "Phone")

            ' Now request registration of the deviceId as a softphone extension.
            Dim loginInfo As New Phone.LoginInfo
            Dim mediaInfo As New Phone.MediaInfo

            loginInfo.ExtensionPassword = password.Text

            loginInfo.ForceLogin = True

            '  For simplicity do not allow any sound to be played at the monitored extension.
            mediaInfo.MediaControl = Media.MediaMode.None

            ownerDevice.getPhone.RegisterTerminal(loginInfo, mediaInfo, extension.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The Phone service to register for a set of phone services and as a phone callback returned a response. This implies that the request
    ''' has been - successful or has failed.
    ''' </summary>
    Public Sub recordingDevice_getPhone_OnRegisterTerminalResponse(ByVal sender As Object, ByVal e As Phone.RegisterTerminalResponseArgs)
        If (e.getError <> "") Or (e.getCode <> "1") Then
            MessageBox.Show("Error on recording device registration: " + e.getError + " " + e.getReason)
        Else
            MessageBox.Show("Recorder registered, reason:" + e.getReason + "code: " + e.getCode)
            If (RecordtoPcCheckBox.Checked = False) Then
                recordingDevice.getPhone.getMedia.StopRecording(Nothing)
            End If
            ' recorderOnHook is set locally as well as on the device. The snapshot handler can
            ' then accept the first recording without waiting for a hookswitch event.
            recorderOnHook = True
            recordingDevice.getPhone.SetHookswitchStatus(True, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Names the PC recording file and starts the RTP and RTCP receiver threads. currentlyRecording
    ''' is set first so the lamp handler will not start a second recording.
    ''' </summary>
    Private Sub startMediaThreads()
        Try
            currentlyRecording = True
            ' The date parts are not zero-padded, so minute 5 appears as "5". A second recording
            ' with the same display in the same second overwrites the first through
            ' FileMode.Create. c:\PhoneLog must already exist, with conferenceTone.wav inside it.
            recordedFileName.Text = "c:\PhoneLog\" & Date.Now.Month & "_" & Date.Now.Day & _
               "_" & Date.Now.Year & "_" & Date.Now.Hour & "_" & Date.Now.Minute & "_" & _
               Date.Now.Second & "_" & currentDisplay & ".wav"

            ' Setup sending and recording buffers and create threads to handle them
            shuttingDown = False

            ' If recording directly to PC then currently enable view of how many packets have been recorded
            recordedFileSizeTextBox.Enabled = True

            ' Start threads to empty recording buffer and also send data back to agent
            instanceRtpReceiver = New System.Threading.Thread(AddressOf rtpReceiverThread)
            instanceRtcpReceiver = New System.Threading.Thread(AddressOf rtcpReceiverThread)

            instanceRtpReceiver.Start()
            instanceRtcpReceiver.Start()
        Catch ex As Exception
            MessageBox.Show("Exception in startMediaThreads: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ends PC recording by closing both sockets, then puts the recorder on-hook and resets the
    ''' record button. Exceptions are ignored, so a partial stop still clears the flags.
    ''' </summary>
    Public Sub stopMediaThreads()
        Try
            currentlyRecording = False
            recordedFileSizeTextBox.Enabled = False
            ' shuttingDown is set before the sockets are closed. Closing makes a blocked Receive
            ' throw, and the receiver loops exit only if they then find shuttingDown already True.
            ' Both loops swallow that exception and rely on this flag alone.
            shuttingDown = True
            Try
                If rtpReceiver IsNot Nothing Then
                    rtpReceiver.Close()
                End If
            Catch
            Finally
                rtpReceiver = Nothing
            End Try

            Try
                If (rtcpReceiver IsNot Nothing) Then
                    rtcpReceiver.Close()
                End If
            Catch
            Finally
                rtcpReceiver = Nothing
            End Try
            recordButton.Text = "Start Recording"
            recorderOnHook = True
            recordingDevice.getPhone.SetHookswitchStatus(True, Nothing)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Receives RTP on rtpPort and writes each payload to recordedFileName. When playToneCheckbox
    ''' is checked it also sends the packet back carrying tone audio.
    ''' </summary>
    Public Sub rtpReceiverThread()

        Dim binaryWriter As BinaryWriter = Nothing
        Dim recordedByteCount As Integer = 0
        Try
            'open the recorded file for writing
            Try
                binaryWriter = New BinaryWriter(File.Open(recordedFileName.Text, FileMode.Create))
            Catch ex As Exception
                MessageBox.Show("Exception while trying to create " + _
                 recordedFileName.Text + ". Exception: " + ex.Message)
                Return
            End Try

            '
            ' Opening the conferenceTone.wav file. This file has 32 bytes of 
            ' header which we need to skip, and in the event that the replay buffer is exhausted then
            ' the playing beep will be reset to the beginning of the file's content (beyond the 32 bytes
            ' header)
            ' 
            Dim playBinaryReader As BinaryReader = Nothing
            Try
                ' The tone file is opened even when playToneCheckbox is off, so without this file
                ' no PC recording is made.
                playBinaryReader = New BinaryReader(File.Open("c:\PhoneLog\conferenceTone.wav", FileMode.Open))
            Catch ex As Exception
                MessageBox.Show("Exception while trying to open " + _
                 "c:\PhoneLog\conferenceTone.wav" + ". Exception: " + ex.Message)
                binaryWriter.Close()
                Return
            End Try

            ' These 32 bytes are written unchanged at the start of every PC recording. Their count
            ' is also the offset skipped in conferenceTone.wav, so changing the array length moves
            ' where the tone loop starts.
            Dim wavHeader As Byte() = _
            {&H2E, &H73, &H6E, &H64, &H0, &H0, &H0, _
            &H20, &HFF, &HFF, &HFF, &HFF, &H0, &H0, _
            &H0, &H1, &H0, &H0, &H1F, &H40, &H0, _
            &H0, &H0, &H1, &H0, &H0, &H0, &H0, &H0, _
            &H0, &H0, &H0}

            ' Skip the 32bytes of the wav header file (since we are playing Raw data, this will be sent in "clear text".
            playBinaryReader.BaseStream.Seek(wavHeader.Length, SeekOrigin.Begin)

            ' Send wav file header to recording file at the beginning.
            binaryWriter.Write(wavHeader)

            ' Initialize rtpReceiver to listen on the port specified by the member rtpPort 
            ' (4725 in the default configuration). The AES will have agreed to send
            ' RTP packets to this port. Should the port be unavailable then an exception will
            ' be thrown by virtue of this instruction and the thread will terminate.
            rtpReceiver = New UdpClient(rtpPort)

            ' The remote endpoint variable receives the address of the sender of each packet.
            Dim remoteEndPoint As New IPEndPoint(IPAddress.Any, mediaStartedRtpPort)

            ' Count of the bytes sent back to the agent.
            Dim numberOfBytesSuccessfullySent As Integer = 0

            ' All RTP packets should be received until such time that we receive an interrupt. The
            ' stopMedia command must make reference of this interrupt so that the shuttingDown
            ' variable is set to true.
            While (Not shuttingDown)
                Try
                    Dim rtpPacket As Byte() = Nothing

                    Try
                        ' Read a single packet of RTP data in the current buffer
                        rtpPacket = rtpReceiver.Receive(remoteEndPoint)
                    Catch
                        Continue While
                    End Try

                    Dim rtpPacketIndex As Integer

                    '
                    ' Extract all of the audio media from the rtp packets received and 
                    ' write to the recording file. The first 12 bytes of each packet are the
                    ' RTP header (see RFC 3550).
                    '
                    For rtpPacketIndex = 0 To rtpPacket.Length - 1
                        ' Bytes 0 to 11 are neither written nor replaced. A 172-byte packet puts
                        ' 160 bytes in the file and adds 160 to recordedByteCount.
                        If (rtpPacketIndex >= 12) Then
                            recordedByteCount = recordedByteCount + 1
                            ' Each payload byte is written to the file first and then replaced
                            ' with the next byte of conferenceTone.wav. The packet sent back keeps
                            ' its RTP header but carries tone audio.
                            binaryWriter.Write(rtpPacket(rtpPacketIndex))
                            ' When the tone runs out it rewinds to just past its 32-byte header,
                            ' so it loops for as long as the call lasts.
                            If (playBinaryReader.BaseStream.Position >= playBinaryReader.BaseStream.Length) Then
                                playBinaryReader.BaseStream.Seek(wavHeader.Length, SeekOrigin.Begin)
                            End If
                            rtpPacket(rtpPacketIndex) = playBinaryReader.ReadByte
                        End If
                    Next


                    '
                    ' Send back to extension a playing tone from the conferenceTone.wav file
                    '
                    If (playToneCheckbox.Checked = True) Then
                        Try
                            ' The tone is sent from the bound RTP socket, so it leaves from
                            ' rtpPort. Send errors are ignored so the recording goes on.
                            numberOfBytesSuccessfullySent = numberOfBytesSuccessfullySent + rtpReceiver.Send(rtpPacket, rtpPacket.Length, mediaStartedRtpIpAddress, mediaStartedRtpPort)
                        Catch
                        End Try
                    End If
                    '
                    'Note that this in fact provides the current size of the current
                    ' recording so it is also useful for tracking progress, without
                    ' the need to invoke custom code for that purpose.

                    recordedFileSizeTextBox.Text = String.Format("{0}", recordedByteCount)
                Catch ex As Exception
                    ' A failed receive goes back to the While, which ends once stopMediaThreads
                    ' has set shuttingDown. Any other failure ends the loop here, and the Finally
                    ' below closes the file.
                    Exit While
                End Try
            End While
            'this section releases instantiated object and closes the file. 
            If playBinaryReader IsNot Nothing Then
                playBinaryReader.Close()
                playBinaryReader = Nothing
            End If
        Catch ex As Exception

            'Implies stopMedia has been invoked - safe to just return here as we
            'still have to close the open PC recording file
        Finally
            If binaryWriter IsNot Nothing Then
                binaryWriter.Close()
                binaryWriter = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Binds rtcpPort and drains it until shuttingDown is set.
    ''' </summary>
    Public Sub rtcpReceiverThread()
        Try
            ' Initialize rtcpReceiver to listen on the port specified by the member rtcpPort 
            ' (4726 in the default configuration).
            rtcpReceiver = New UdpClient(rtcpPort)

            ' The remote endpoint variable receives the address of the sender of each packet.
            Dim remoteEndPoint As New IPEndPoint(IPAddress.Any, rtcpPort)

            ' All Rtcp packets should be received until such time that we receive an interrupt. The
            ' stopMedia command must make reference of this interrupt so that the shuttingDown
            ' variable is set to true.
            While (Not shuttingDown)
                ' Read a single packet of Rtcp data in the current buffer
                Try
                    ' After stopMediaThreads closes the socket, Receive throws and is ignored, and
                    ' the loop ends on the shuttingDown check. RTCP packets are read and
                    ' discarded, and nothing is sent back.
                    rtcpReceiver.Receive(remoteEndPoint)
                Catch
                End Try
                ' Ignore all RTCP packets obtained
            End While

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Handler for the event returned when an attempt to perform a get DeviceId for a Recording device has been submitted.
    ''' Note that in the case of the device and phone (both) objects "registration", even in the absence of failures,
    ''' actually consists of both a request and a response.
    ''' </summary>
    Public Sub recordingDevice_OnGetDeviceIdResponse(ByVal sender As Object, ByVal e As Device.GetDeviceIdResponseArgs)
        ' On success the recorder is monitored for hookswitch and media events, then registered in
        ' PC or server media mode.
        Try
            If (e.getError <> "") Then
                MessageBox.Show("Did not get a Device ID.")
                Return
            End If


            ' First indicate that we want to monitor the recording extension's hookswitch.
            Dim phoneEvents As New Phone.PhoneEvents(False)
            phoneEvents.DisplayUpdatedEvent = False
            phoneEvents.HookswitchEvent = True
            phoneEvents.LampModeEvent = False
            phoneEvents.RingerStatusEvent = False

            recordingDevice.getPhone.StartMonitor(phoneEvents, "Phone")
            '
            ' Now tell the recording extension to monitor the events relevant to media 
            ' that it can play or receive.
            Dim mediaEvents As New Media.MediaEvents(False)

            mediaEvents.MediaStartedEvent = True
            mediaEvents.MediaStoppedEvent = True
            mediaEvents.PlayingEvent = True
            mediaEvents.PlayingStoppedEvent = True
            mediaEvents.PlayingSuspendedEvent = False
            mediaEvents.RecordingEvent = True
            mediaEvents.RecordingSuspendedEvent = False
            mediaEvents.TonesDetectedEvent = False
            mediaEvents.TonesRetrievedEvent = False

            recordingDevice.getPhone.getMedia.StartMonitor(mediaEvents, "Media")
            Try
                ' Now request registration of the deviceId as a softphone extension.
                Dim loginInfo As New Phone.LoginInfo
                Dim mediaInfo As New Phone.MediaInfo

                loginInfo.ExtensionPassword = recordingPassword.Text

                loginInfo.ForceLogin = True

                '
                ' If RTP is to be sent directly to the same PC where the SDK application is running
                ' then it is important to set the IP address of the NIC.  
                '
                If (RecordtoPcCheckBox.Checked = True) Then
                    ' Since we wish to record directly on a file on the PC this application is running on
                    ' let's indicate the ip address of the current NIC and the RTP and RTCP ports
                    ' the audio is to be received on.
                    mediaInfo.RtcpIpAddress = localIpAddressTextbox.Text
                    ' These are the ports the receiver threads bind, 4726 and 4725 by default;
                    ' change them together.
                    mediaInfo.RtcpIpPort = String.Format("{0}", rtcpPort)

                    mediaInfo.RtpIpAddress = localIpAddressTextbox.Text
                    mediaInfo.RtpIpPort = String.Format("{0}", rtpPort)

                    ' Networks and Caveats
                    ' We explicitly set a codec here - to avoid potential problems with failure of "loose 
                    ' coupling" negotiation through session description protocol at some of the security 
                    ' network elements. Defining the codec provides the necessary bandwidth reservation
                    ' "up - front" during the call setup phase.

                    mediaInfo.CodecList = New List(Of String)
                    ' g711U is the only codec offered.
                    mediaInfo.CodecList.Add("g711U")

                    mediaInfo.MediaControl = Media.MediaMode.Client
                Else
                    ' The media is handled on the server.

                    mediaInfo.MediaControl = Media.MediaMode.Server
                End If

                recordingDevice.getPhone.RegisterTerminal(loginInfo, mediaInfo, extension.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ' The server reports the file that is being recorded to.

    Public Sub recordingDevice_getMedia_OnRecordingEvent(ByVal sender As Object, ByVal e As Media.RecordingEventArgs)
        ' The server names the file, and that name becomes the default for Play Recording.
        currentlyRecording = True
        recordedFileName.Text = e.getFileName
        fileNameToBePlayed.Text = recordedFileName.Text
    End Sub


    Public Sub recordingDevice_getMedia_OnRecordingStoppedEvent(ByVal sender As Object, ByVal e As Media.RecordingStoppedEventArgs)
        currentlyRecording = False
        recordedFileName.Text = ""
        playRecordingButton.Enabled = True
        recordButton.Enabled = True
    End Sub

    Public Sub recordingDevice_getMedia_OnPlayingEvent(ByVal sender As Object, ByVal e As Media.PlayingEventArgs)
        playRecordingButton.Text = "Stop Playing"
        recordButton.Enabled = False
    End Sub

    Public Sub recordingDevice_getMedia_OnPlayingStoppedEvent(ByVal sender As Object, ByVal e As Media.PlayingStoppedEventArgs)
        currentDisplay = ""
        recorderOnHook = True
        ' Putting the recorder on-hook after playback lets the next snapshot conference it again.
        recordingDevice.getPhone.SetHookswitchStatus(True, Nothing)
        playRecordingButton.Text = "Play Recording"
        recordButton.Enabled = True
    End Sub

    Private Sub recordButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles recordButton.Click
        Try
            ' The button captions double as state. "Stop Recording" is compared here and in the
            ' lamp handler, and "Play Recording" in playRecording_Click, so a caption changed in
            ' one place breaks those checks.
            If (recordButton.Text = "Stop Recording") Then
                fileNameToBePlayed.Text = recordedFileName.Text
                If (RecordtoPcCheckBox.Checked = True) Then
                    stopMediaThreads()
                Else
                    ' Only explicitly stop recording if we currently are not preserving audio to a file
                    ' on the PC.
                    recordingDevice.getPhone.getMedia.StopRecording(Nothing)
                End If
                playRecordingButton.Enabled = True
                recorderOnHook = True
                recordingDevice.getPhone.SetHookswitchStatus(True, Nothing)
                recordButton.Text = "Start Recording"
            Else
                ' This button also functions as a re-record.
                playRecordingButton.Enabled = False
                ' Clearing this makes the conference response start a recording instead of
                ' playback.
                fileNameToBePlayed.Text = ""

                'Make a request to see which calls the originator device is currently on
                dmccServiceProvider.getThirdPartyCallController.SnapshotDevice(ownerDevice.getDeviceIdAsString, Nothing)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A recording in progress is stopped, and registrations are released before the session is
    ''' shut down. Exceptions are ignored, for example when no device was ever created.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If currentlyRecording Then stopMediaThreads()
            ' Close the recording terminal registration session in AES
            recordingDevice.getPhone.UnregisterTerminal(Nothing)

            ' Close the simulated originating terminal registration session in AES
            ownerDevice.getPhone.UnregisterTerminal(Nothing)

            ' Close the AES connection for this Application Session
            dmccServiceProvider.ShutDown(ServiceProvider.ServiceProviderObjectDeactivatedEventArgs.ServiceProviderObjectDeactivatedReason.ApplicationShuttingDown, "Application shutting down")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Plays the recording. A recording on the PC is opened in the media player; otherwise
    ''' the recording extension is conferenced into the call and plays the file, and the
    ''' Playing and PlayingStopped events update the buttons. While playing, this button
    ''' stops the playing.
    ''' </summary>
    Private Sub playRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles playRecordingButton.Click
        ' A PC recording is opened in the media player; otherwise playback runs through the same
        ' snapshot and conference chain as recording.
        If (playRecordingButton.Text = "Play Recording") Then
            If (RecordtoPcCheckBox.Checked) Then
                System.Diagnostics.Process.Start("C:\Program Files\Windows Media Player\wmplayer.exe ", fileNameToBePlayed.Text)
            Else
                ' Request a snapshot of the originator device; the recording extension is then
                ' conferenced into the call and starts playing the file.
                dmccServiceProvider.getThirdPartyCallController.SnapshotDevice(ownerDevice.getDeviceIdAsString, Nothing)
            End If
        Else
            ' If the user is currently playing then we stop the playing.
            recordingDevice.getPhone.getMedia.StopPlaying(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Turning PC recording on also unchecks the tone option each time.
    ''' </summary>
    Private Sub RecordtoPcCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecordtoPcCheckBox.CheckedChanged
        If (RecordtoPcCheckBox.Checked) Then
            playToneCheckbox.Enabled = True
            playToneCheckbox.Visible = True
            playToneCheckbox.Checked = False
        Else
            playToneCheckbox.Enabled = False
            playToneCheckbox.Visible = False
        End If
    End Sub

    Private Sub localIpAddressTextbox_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles localIpAddressTextbox.MouseHover
        Dim localhostInfo As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
        If (localhostInfo.AddressList.Length > 1) Then
            Dim message As String = " Multiple NICs found ( "
            For index As Integer = 0 To localhostInfo.AddressList.Length - 1
                message = message & localhostInfo.AddressList(index).ToString() & " "
            Next
            message = message & " ). "
            toolTip1.SetToolTip(localIpAddressTextbox, toolTip1.GetToolTip(localIpAddressTextbox).Replace(message, "") + message)
        End If
    End Sub
End Class
