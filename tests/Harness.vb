''' <summary>
''' Runs Form1 as the program does, on a UI thread of its own, and closes every message box that
''' the program shows, keeping its text in Messages. Like the start command, it first puts
''' conferenceTone.wav into c:\PhoneLog, which MONO_IOMAP=all maps into the working folder.
''' </summary>
Friend Class FormRunner
    Implements IDisposable

    Public Form As Form1
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly uiThread As Thread
    Private stopped As Boolean

    ''' <summary>
    ''' Mono's Windows Forms at times fails to paint a control that two threads draw on at once
    ''' (the program's handlers change controls from the SDK's thread). The program goes on, as a
    ''' user would click Continue; the failure is only logged.
    ''' </summary>
    Shared Sub New()
        AddHandler Application.ThreadException, Sub(sender, e) Console.Error.WriteLine(e.Exception)
    End Sub

    Public Sub New()
        Directory.CreateDirectory("c:/PhoneLog")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "conferenceTone.wav"), "c:\PhoneLog\conferenceTone.wav", True)
        Dim closer As New Thread(AddressOf CloseMessageBoxes) With {.IsBackground = True}
        closer.Start()
        Dim shown As New ManualResetEventSlim()
        ' The test host drops what other threads throw, so the UI thread keeps it for the failure;
        ' and it runs in the background, so that a window that hangs never keeps the run alive.
        Dim failure As Exception = Nothing
        uiThread = New Thread(Sub()
                                  Try
                                      Form = New Form1()
                                      AddHandler Form.Shown, Sub() shown.Set()
                                      Application.Run(Form)
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                              End Sub) With {.IsBackground = True}
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        Assert.True(shown.Wait(30000), "the window did not open " & If(failure Is Nothing, "", failure.ToString()))
    End Sub

    Public Function Control(ByVal name As String) As Control
        Return Form.Controls(name)
    End Function

    Public Function Text(ByVal name As String) As String
        Return OnUi(Function() Control(name).Text)
    End Function

    Public Function Enabled(ByVal name As String) As Boolean
        Return OnUi(Function() Control(name).Enabled)
    End Function

    ''' <summary>
    ''' Runs read on the UI thread and returns its result; fails when the window does not answer.
    ''' </summary>
    Public Function OnUi(Of T)(ByVal read As Func(Of T)) As T
        Dim result As IAsyncResult = Form.BeginInvoke(read)
        Assert.True(result.AsyncWaitHandle.WaitOne(30000), "the window did not answer")
        Return CType(Form.EndInvoke(result), T)
    End Function

    Public Sub OnUi(ByVal action As Action)
        OnUi(Function()
                 action()
                 Return True
             End Function)
    End Sub

    Public Sub Click(ByVal name As String)
        OnUi(Sub() CType(Control(name), Button).PerformClick())
    End Sub

    Public Sub Check(ByVal name As String, ByVal value As Boolean)
        OnUi(Sub() CType(Control(name), CheckBox).Checked = value)
    End Sub

    ''' <summary>Types 127.0.0.1 into both address fields, then clicks Register.</summary>
    Public Sub Register()
        OnUi(Sub()
                 Control("AesIpAddr").Text = "127.0.0.1"
                 Control("localIpAddressTextbox").Text = "127.0.0.1"
             End Sub)
        Click("registerButton")
    End Sub

    ''' <summary>Registers and waits until both extensions are registered.</summary>
    Public Sub RegisterBoth()
        Register()
        WaitForMessage("Originator registered!")
        WaitForMessage("Recorder registered")
    End Sub

    Public Sub WaitForMessage(ByVal fragment As String)
        WaitFor(Function() SyncLocked(Function() Messages.Any(Function(m) m.Contains(fragment))), "message " & fragment & " in " & String.Join(" | ", Messages))
    End Sub

    Public Function SyncLocked(Of T)(ByVal read As Func(Of T)) As T
        SyncLock Messages
            Return read()
        End SyncLock
    End Function

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String)
        Dim deadline As Date = Date.Now.AddSeconds(30)
        While Not condition()
            If Date.Now > deadline Then Assert.Fail("timed out waiting for " & what)
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' Keeps the text of each message box and closes it, trying again each second while it stays.
    ''' </summary>
    Private Sub CloseMessageBoxes()
        Dim lastTry As New Dictionary(Of Form, Date)
        While Not stopped
            For Each box As Form In OpenMessageBoxes().Where(Function(f) f.IsHandleCreated)
                If Not lastTry.ContainsKey(box) Then
                    Dim message As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    SyncLock Messages
                        Messages.Add(If(message Is Nothing, box.Text, CStr(message.GetValue(box))))
                    End SyncLock
                ElseIf lastTry(box) > Date.Now.AddSeconds(-1) Then
                    Continue For
                End If
                lastTry(box) = Date.Now
                Try
                    box.BeginInvoke(New Action(Sub() If Not box.IsDisposed Then box.Close()))
                Catch ex As Exception
                End Try
            Next
            Thread.Sleep(50)
        End While
    End Sub

    Private Shared Function OpenMessageBoxes() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is Form1).ToArray()
        Catch ex As InvalidOperationException
            Return OpenMessageBoxes()
        End Try
    End Function

    ''' <summary>
    ''' Closes the window as soon as no message box is open, as a user would, and again each
    ''' second until its thread has ended.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WaitFor(Function()
                    If OpenMessageBoxes().Length = 0 Then
                        Try
                            Form.BeginInvoke(New Action(AddressOf Form.Close))
                        Catch ex As InvalidOperationException
                        End Try
                    End If
                    Return uiThread.Join(1000)
                End Function, "the window to close")
        stopped = True
    End Sub
End Class

''' <summary>
''' Runs the AES stand-in of stubs/AES on 127.0.0.1:4721 in a folder of its own, with the
''' application user and stations that the form shows by default, and keeps what it prints.
''' </summary>
Friend Class AesStandIn
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "aes-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Lines As New List(Of String)
    Private ReadOnly process As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AES.exe") & """ 4721 dmccuser PASSWORD 1003=PASSWORD 1025=PASSWORD") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = Folder}
        process = Process.Start(start)
        AddHandler process.OutputDataReceived, Sub(sender, e)
                                                   SyncLock Lines
                                                       If e.Data IsNot Nothing Then Lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        process.BeginOutputReadLine()
        WaitForLine("listening")
    End Sub

    Public Sub Type(ByVal command As String)
        process.StandardInput.WriteLine(command)
    End Sub

    ''' <summary>
    ''' Puts a call from 5551234 on extension 1003; its audio is 250 distinct bytes, over and over.
    ''' </summary>
    Public Sub CallExtension()
        File.WriteAllBytes(Path.Combine(Folder, "caller.raw"), CallerAudio)
        Type("call 1003 5551234 caller.raw")
    End Sub

    Public Shared ReadOnly Property CallerAudio As Byte() = Enumerable.Range(0, 250).Select(Function(b) CByte(b)).ToArray()

    ''' <summary>Waits until the caller has heard 1600 bytes, and returns the file that holds them.</summary>
    Public Function WaitUntilHeard() As String
        Dim heard As String = Path.Combine(Folder, "1003-heard.raw")
        FormRunner.WaitFor(Function() File.Exists(heard) AndAlso New FileInfo(heard).Length >= 1600, "the caller to hear 1600 bytes")
        Return heard
    End Function

    Public Sub HangUp()
        Type("hangup 1003")
        WaitForLine("ended")
    End Sub

    ''' <summary>Waits for a printed line that holds every fragment, and returns it.</summary>
    Public Function WaitForLine(ByVal ParamArray fragments() As String) As String
        Dim found As String = Nothing
        FormRunner.WaitFor(Function()
                               SyncLock Lines
                                   found = Lines.FirstOrDefault(Function(l) fragments.All(Function(f) l.Contains(f)))
                               End SyncLock
                               Return found IsNot Nothing
                           End Function, "the stand-in to print " & String.Join(" ", fragments))
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Type("quit")
        If Not process.WaitForExit(5000) Then process.Kill()
    End Sub
End Class
