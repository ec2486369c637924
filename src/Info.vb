''' <summary>
''' Fills the text box, when the form loads, with the Info-folder file that the InfoFile setting
''' names.
''' </summary>
Public Class Info

    Private Sub Info_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim infoFile As String = ReadIni(Form1.iniFile, Form1.sInfo, "InfoFile", String.Empty)
        Me.txtInfo.Text = File.ReadAllText(Application.StartupPath & "\Info\" & infoFile, Encoding.Default)
    End Sub
End Class
