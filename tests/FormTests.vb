<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of the program, each through Form1 and the DMCC SDK replacement as the program joins
''' them, against the AES stand-in.
''' </summary>
Public Class FormTests
    <Fact>
    Public Sub StartOpensTheWindowWithItsDefaults()
        Using app As New FormRunner()
            Dim addresses = Dns.GetHostEntry(Dns.GetHostName()).AddressList.Select(Function(a) a.ToString())
            Assert.Contains(app.Text("localIpAddressTextbox"), addresses)
            Assert.Equal("192.168.5.230", app.Text("AesIpAddr"))
            Assert.Equal("1003", app.Text("extension"))
            Assert.Equal("1025", app.Text("recordingExtension"))
            Assert.Equal("dmccuser", app.Text("globalHandleTextbox"))
            Assert.False(app.Enabled("recordButton"))
        End Using
    End Sub

    <Fact>
    Public Sub RegisterRegistersBothExtensions()
        Using aes As New AesStandIn(), app As New FormRunner()
            app.Register()
            app.WaitForMessage("Originator registered!")
            app.WaitForMessage("Recorder registered")
            aes.WaitForLine("RegisterTerminal 1003:", "None", "-> ok 1")
            aes.WaitForLine("RegisterTerminal 1025:", "Client 127.0.0.1 4725 127.0.0.1 4726", "-> ok 1")
        End Using
    End Sub

    <Fact>
    Public Sub RegisterShowsTheMistakesThatItChecks()
        Using app As New FormRunner()
            app.Register()
            app.WaitForMessage("Start Application Failed")
        End Using
        Using aes As New AesStandIn()
            Using app As New FormRunner()
                app.OnUi(Sub() app.Control("extension").Text = "1999")
                app.Register()
                app.WaitForMessage("Did not get a Device ID.")
                app.WaitForMessage("Recorder registered")
                aes.WaitForLine("GetDeviceId 1999", "error: Unknown extension")
            End Using
            Using app As New FormRunner()
                app.OnUi(Sub() app.Control("recordingPassword").Text = "WRONG")
                app.Register()
                app.WaitForMessage("Error on recording device registration: Invalid extension password")
                app.WaitForMessage("Originator registered!")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RecordToPcBoxShowsAndHidesTheToneBox()
        Using app As New FormRunner()
            ' Toggling both ways shows that the tone box follows the checkbox, not merely that it
            ' starts in one state.
            app.Check("RecordtoPcCheckBox", False)
            Assert.False(app.Control("playToneCheckbox").Visible)
            app.Check("RecordtoPcCheckBox", True)
            Assert.True(app.Control("playToneCheckbox").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub HoverOverLocalIpAddressListsTheAddresses()
        Dim addresses = Dns.GetHostEntry(Dns.GetHostName()).AddressList
        ' With a single address the tooltip could not show that it lists them all, so the test
        ' fails early and names the script that provides a second address.
        Assert.True(addresses.Length > 1, "the tests need a host with two addresses: run them with tests/run")
        Using app As New FormRunner()
            Dim box As Control = app.Control("localIpAddressTextbox")
            ' OnMouseHover is protected, so it is called by reflection, on the UI thread, as a
            ' real hover would be.
            app.OnUi(Sub() GetType(Control).GetMethod("OnMouseHover", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty}))
            ' GetValue returns Object, so GetToolTip on the form's private tooltip field is
            ' resolved late-bound.
            Dim tip As String = app.Form.GetType().GetField("_toolTip1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app.Form).GetToolTip(box)
            Assert.StartsWith("This is the IP Address of the NIC where media will be sent to.", tip)
            Assert.All(addresses, Sub(a) Assert.Contains(a.ToString(), tip))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingUnregistersBothExtensionsAndShutsDown()
        Using aes As New AesStandIn()
            ' Disposing the runner closes the form, which must unregister both extensions and shut
            ' the session down; WaitForLine finds lines in any order, so no order between the two
            ' unregistrations is checked.
            Using app As New FormRunner()
                app.Register()
                app.WaitForMessage("Recorder registered")
                app.WaitForMessage("Originator registered!")
            End Using
            aes.WaitForLine("UnregisterTerminal 1025:", "-> ok")
            aes.WaitForLine("UnregisterTerminal 1003:", "-> ok")
            aes.WaitForLine("ShutDown ApplicationShuttingDown", "-> ok")
            aes.WaitForLine("session ended")
        End Using
        ' Closed while recording to the PC, once the server has gone: the recording is closed.
        Dim recording As String
        Using app As New FormRunner()
            Using aes As New AesStandIn()
                RecordToThePc(aes, app)
            End Using
            recording = app.Text("recordedFileName")
        End Using
        ' Skip(32) drops the recording's header; ReadWhenClosed retries until the program has
        ' released the file.
        AssertLoopOf(AesStandIn.CallerAudio, ReadWhenClosed(recording).Skip(32).ToArray())
    End Sub

    <Fact>
    Public Sub CallIsRecordedToThePcAutomatically()
        Using aes As New AesStandIn(), app As New FormRunner()
            RecordToThePc(aes, app)
            aes.HangUp()
            ' The name is built from the c:\PhoneLog folder and ends with the caller's number,
            ' 5551234.
            FormFilled(app, "fileNameToBePlayed", Function(name) name.StartsWith("c:\PhoneLog\") AndAlso name.EndsWith("_5551234.wav"))
            Dim recording() As Byte = ReadWhenClosed(app.Text("fileNameToBePlayed"))
            ' The header of a PC recording matches the first 32 bytes of conferenceTone.wav.
            Assert.Equal(File.ReadAllBytes("c:\PhoneLog\conferenceTone.wav").Take(32), recording.Take(32))
            AssertLoopOf(AesStandIn.CallerAudio, recording.Skip(32).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub StartAndStopRecordingRecordsToThePc()
        Using aes As New AesStandIn(), app As New FormRunner()
            ' With automatic recording off, the call arrives unrecorded and Start Recording must
            ' become enabled before it can be clicked.
            app.Check("autoRecordCheckBox", False)
            app.RegisterBoth()
            aes.CallExtension()
            FormRunner.WaitFor(Function() app.Enabled("recordButton"), "Start Recording")
            app.Click("recordButton")
            ' 1600 bytes is a fifth of a second at the 8000 bytes a second that the media player
            ' test assumes.
            FormFilled(app, "recordedFileSizeTextBox", Function(size) CInt(size) >= 1600)
            app.Click("recordButton")
            ' The stop is seen at the server as a hookswitch event on the recording extension,
            ' after which the button must read Start Recording again.
            aes.WaitForLine("event HookswitchEvent True to 1025:")
            Assert.Equal("Start Recording", app.Text("recordButton"))
            AssertLoopOf(AesStandIn.CallerAudio, ReadWhenClosed(app.Text("fileNameToBePlayed")).Skip(32).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ToneIsPlayedToTheCallerWhileRecordingToThePc()
        Using aes As New AesStandIn(), app As New FormRunner()
            ' Record to PC is on by default, so only the tone box needs checking.
            app.Check("playToneCheckbox", True)
            app.RegisterBoth()
            aes.CallExtension()
            Dim heardFile As String = aes.WaitUntilHeard()
            aes.HangUp()
            Dim heard() As Byte = File.ReadAllBytes(heardFile)
            ' Start 0: the caller hears the tone's audio from its first data byte, so the heard
            ' bytes, which carry no header, must line up with the tone's data at offset 0.
            AssertLoopOf(ReadWhenClosed("c:\PhoneLog\conferenceTone.wav").Skip(32).ToArray(), heard, 0)
        End Using
    End Sub

    <Fact>
    Public Sub CallIsRecordedOnTheServer()
        Using aes As New AesStandIn(), app As New FormRunner()
            ' The call is still up, so clicking the button is what stops the server's recording.
            Dim recording As String = RecordOnTheServer(aes, app)
            app.Click("recordButton")
            aes.WaitForLine("event RecordingStoppedEvent")
            Assert.Equal(recording, app.Text("fileNameToBePlayed"))
            ' A server recording is raw audio with no header, so the whole file is compared.
            AssertLoopOf(AesStandIn.CallerAudio, File.ReadAllBytes(recording))
        End Using
    End Sub

    <Fact>
    Public Sub RecordingIsPlayedIntoALaterCallOnTheServer()
        Using aes As New AesStandIn(), app As New FormRunner()
            Dim recording As String = RecordOnTheServer(aes, app)
            aes.HangUp()
            ' Hanging up ends the recording, after which the form offers that file for playing.
            aes.WaitForLine("event RecordingStoppedEvent")
            FormFilled(app, "fileNameToBePlayed", Function(name) name = recording)
            ' Automatic recording is turned off so that the second call is not recorded as well.
            app.Check("autoRecordCheckBox", False)
            aes.CallExtension()
            aes.WaitForLine("call 2 from 5551234 to 1003 connected")
            FormRunner.WaitFor(Function() app.Enabled("playRecordingButton"), "Play Recording")
            app.Click("playRecordingButton")
            FormFilled(app, "playRecordingButton", Function(text) text = "Stop Playing")
            Dim heard As String = aes.WaitUntilHeard()
            app.Click("playRecordingButton")
            aes.WaitForLine("StopPlaying 1025:")
            FormFilled(app, "playRecordingButton", Function(text) text = "Play Recording")
            Dim played() As Byte = File.ReadAllBytes(heard)
            ' The caller hears the recording from its start: the heard bytes equal the same number
            ' of bytes from the front of the recording.
            Assert.Equal(File.ReadAllBytes(recording).Take(played.Length), played)
        End Using
    End Sub

    <Fact>
    Public Sub PcRecordingIsOpenedInTheMediaPlayer()
        ' The replacement player is copied to where the program starts it, and the old log is
        ' deleted so that the wait below sees only this run's line.
        Dim player As String = "/Program Files/Windows Media Player/wmplayer.exe "
        Directory.CreateDirectory(Path.GetDirectoryName(player))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wmplayer.exe"), player, True)
        File.Delete("wmplayer.log")
        Using aes As New AesStandIn(), app As New FormRunner()
            RecordToThePc(aes, app)
            aes.HangUp()
            FormFilled(app, "fileNameToBePlayed", Function(name) name.EndsWith(".wav"))
            Dim recording As String = app.Text("fileNameToBePlayed")
            Dim bytes As Integer = ReadWhenClosed(recording).Length
            app.Click("playRecordingButton")
            ' The log is read only once it ends with a line feed, so a partly written line is
            ' never compared.
            FormRunner.WaitFor(Function() File.Exists("wmplayer.log") AndAlso File.ReadAllText("wmplayer.log").EndsWith(vbLf), "the media player")
            ' The player writes the path with '/' separators and the seconds as (bytes - 32) /
            ' 8000; for example 16032 bytes gives 2.00.
            Assert.Equal(recording.Replace("\", "/") & " " & bytes & " bytes " & ((bytes - 32) / 8000).ToString("0.00", CultureInfo.InvariantCulture) & " seconds" & vbLf, File.ReadAllText("wmplayer.log"))
        End Using
    End Sub

    ''' <summary>
    ''' Registers to record on the server, puts a call on 1003 and waits for its recording to hold
    ''' a second of audio.
    ''' </summary>
    Private Shared Function RecordOnTheServer(ByVal aes As AesStandIn, ByVal app As FormRunner) As String
        ' Recording on the server needs Record to PC unchecked.
        app.Check("RecordtoPcCheckBox", False)
        app.RegisterBoth()
        aes.CallExtension()
        FormFilled(app, "recordedFileName", Function(name) name.StartsWith(Path.Combine(aes.Folder, "recordings", "1025-")))
        Dim recording As String = app.Text("recordedFileName")
        ' The file is raw audio, so 8000 bytes is one second.
        FormRunner.WaitFor(Function() New FileInfo(recording).Length >= 8000, "a second of recording")
        Return recording
    End Function

    ''' <summary>Registers, puts a call on 1003 and waits for 1600 bytes of it on the PC.</summary>
    Private Shared Sub RecordToThePc(ByVal aes As AesStandIn, ByVal app As FormRunner)
        app.RegisterBoth()
        aes.CallExtension()
        FormFilled(app, "recordedFileSizeTextBox", Function(size) CInt(size) >= 1600)
    End Sub

    Private Shared Sub FormFilled(ByVal app As FormRunner, ByVal name As String, ByVal condition As Func(Of String, Boolean))
        FormRunner.WaitFor(Function()
                               Dim value As String = app.Text(name)
                               ' An empty text counts as not filled, so a condition such as
                               ' CInt(size) is never applied to "" (which would throw).
                               Return value <> "" AndAlso condition(value)
                           End Function, name & " to be filled")
    End Sub

    ''' <summary>Reads a recording once the program has closed it.</summary>
    Private Shared Function ReadWhenClosed(ByVal fileName As String) As Byte()
        ' Any IOException counts as not yet closed and is retried until WaitFor's 30-second limit;
        ' other exceptions end the test.
        Dim data() As Byte = Nothing
        FormRunner.WaitFor(Function()
                               Try
                                   data = File.ReadAllBytes(fileName)
                                   Return True
                               Catch ex As IOException
                                   Return False
                               End Try
                           End Function, fileName & " to be closed")
        Return data
    End Function

    ''' <summary>
    ''' Asserts that data is audio played over and over, from start on (by default, from wherever
    ''' the first byte of data stands in audio).
    ''' </summary>
    Private Shared Sub AssertLoopOf(ByVal audio() As Byte, ByVal data() As Byte, Optional ByVal start As Integer = -1)
        ' Empty data would pass the loop below without checking anything, so it must hold at least
        ' one byte.
        Assert.NotEmpty(data)
        ' CallerAudio's 250 bytes are distinct, so IndexOf finds the one place where data begins;
        ' if data(0) is 7, start is 7 and data(243) must equal audio((7 + 243) Mod 250) =
        ' audio(0).
        If start < 0 Then start = Array.IndexOf(audio, data(0))
        For index As Integer = 0 To data.Length - 1
            Assert.Equal(audio((start + index) Mod audio.Length), data(index))
        Next
    End Sub
End Class
