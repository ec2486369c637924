' Stand-in for AlsaroJawsTools.dll, the third-party helper that an installer ships in Extras/: the class
' that the installer creates to see whether the helper is registered, with the one member it calls.
<Runtime.InteropServices.ProgId("AlsaroJawsTools.Scripting")> _
Public Class Scripting
    Public Function getwindowtext(ByVal hwnd As Integer) As String
        Return String.Empty
    End Function
End Class
