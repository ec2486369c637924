''' <summary>
''' Plays a sound file through Windows' MCI (mciSendString in winmm.dll).
''' </summary>
Public Class mci
    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal command As String, ByVal returnString As String, ByVal returnLength As Integer, ByVal callback As IntPtr) As Integer
    Private Const sAlias As String = "som"

    Public filename As String
    ' 1 plays the sound over and over until Close; any other value plays it once.
    Public Playmode As Integer

    Public Sub Open()
        Send("open """ & filename & """ alias " & sAlias)
    End Sub

    ' 0-255, turned into MCI's 0-1000.
    Public WriteOnly Property Volume() As Byte
        Set(ByVal value As Byte)
            Send("setaudio " & sAlias & " volume to " & (value * 1000 \ 255))
        End Set
    End Property

    Public Sub Play()
        If Playmode = 1 Then
            Send("play " & sAlias & " repeat")
        Else
            Send("play " & sAlias)
        End If
    End Sub

    Public Sub Close()
        Send("close " & sAlias)
    End Sub

    Private Sub Send(ByVal command As String)
        mciSendString(command, String.Empty, 0, IntPtr.Zero)
    End Sub
End Class
