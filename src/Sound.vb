Public Class Sound
    Public Declare Function PlaySound Lib "coredll.dll" (ByVal lpszName() As Byte, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
    Private Shared SND_ASYNC As Integer = &H1, SND_MEMORY As Integer = &H4
    Public Shared Sub PlayWavResource(ByVal wavdat() As Byte)
        ' Returns at once so play continues; SND_MEMORY reads wavdat as a whole WAV image.
        PlaySound(wavdat, 0, SND_ASYNC Or SND_MEMORY)
    End Sub
End Class
