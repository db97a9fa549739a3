' Stand-in for the media player that Play Recording starts ("C:\Program Files\Windows Media
' Player\wmplayer.exe"), which is not on this machine. It plays nothing: it opens the recording
' that it is given, reads its .snd header and writes one line to wmplayer.log in its working
' folder: the file's path, its byte count and its length in seconds of audio after the header.
Module Player
    Sub Main(ByVal args() As String)
        ' Mono drops the backslashes of the argument, so "c:\PhoneLog\x.wav" arrives as
        ' "c:PhoneLogx.wav": the file is the one under the working folder whose path reads the same
        ' without its separators.
        Dim given As String = String.Join(" ", args)
        Dim fileName As String = given
        If Not File.Exists(fileName) Then
            fileName = Directory.GetFiles(".", "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(2)).First(Function(f) f.Replace("/", "") = given)
        End If
        Dim recording() As Byte = File.ReadAllBytes(fileName)
        Dim seconds As Double = (recording.Length - BigEndian(recording, 4)) / BigEndian(recording, 16)
        File.AppendAllText("wmplayer.log", fileName & " " & recording.Length & " bytes " & seconds.ToString("0.00", CultureInfo.InvariantCulture) & " seconds" & vbLf)
    End Sub

    ''' <summary>
    ''' A field of the .snd header: 4 (the data offset) or 16 (the sample rate).
    ''' </summary>
    Private Function BigEndian(ByVal header() As Byte, ByVal offset As Integer) As Integer
        Return CInt(header(offset)) << 24 Or CInt(header(offset + 1)) << 16 Or CInt(header(offset + 2)) << 8 Or header(offset + 3)
    End Function
End Module
