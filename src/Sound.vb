Public Class Sound
    Public Declare Function PlaySound Lib "coredll.dll" (ByVal lpszName() As Byte, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
    Private Shared SND_ASYNC As Integer = &H1, SND_MEMORY As Integer = &H4
    Private Shared playing As Runtime.InteropServices.GCHandle
    Public Shared Sub PlayWavResource(ByVal wavdat() As Byte)
        ' Returns at once so play continues; SND_MEMORY reads wavdat as a whole WAV image. So that
        ' it is not moved or collected while it plays, wavdat stays pinned until the next sound
        ' replaces it.
        Dim last As Runtime.InteropServices.GCHandle = playing
        playing = Runtime.InteropServices.GCHandle.Alloc(wavdat, Runtime.InteropServices.GCHandleType.Pinned)
        PlaySound(wavdat, 0, SND_ASYNC Or SND_MEMORY)
        If last.IsAllocated Then last.Free()
    End Sub
End Class
