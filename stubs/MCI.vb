' Stand-in for FileDossier.MCI, the author's library that asks Windows' Media Control Interface
' (winmm) for a file's playing time; neither is here. This one reads the time from the WAV file.
Namespace FileDossier
    Public Class MCI
        ' The playing time in milliseconds: the size of the data chunk times 1000 divided by the
        ' average bytes per second of the fmt chunk, found by walking the RIFF chunks from byte 12.
        Public Shared Function GetMediaLength(fileName As String) As Long
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(fileName)
            Dim bytesPerSecond As Long = 0
            Dim dataSize As Long = 0
            Dim pos As Long = 12
            Do While pos + 8 <= bytes.Length
                Dim id As String = System.Text.Encoding.ASCII.GetString(bytes, CInt(pos), 4)
                Dim size As Long = BitConverter.ToUInt32(bytes, CInt(pos) + 4)
                If id = "fmt " Then bytesPerSecond = BitConverter.ToUInt32(bytes, CInt(pos) + 16)
                If id = "data" Then
                    dataSize = size
                    Exit Do
                End If
                ' Chunks start on even offsets: an odd size is followed by a pad byte.
                pos += 8 + size + (size Mod 2)
            Loop
            If bytesPerSecond = 0 Then Return 0
            Return dataSize * 1000 \ bytesPerSecond
        End Function
    End Class
End Namespace
