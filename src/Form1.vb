' Runs a script installer dialog whose behaviour is driven by keys in setup.ini beside the
' executable. On load it checks the command line and optional administrator rights, then lists
' version folders found under Program Files that pass the StartVersion filter, pre-checks the
' first one, and optionally starts a sound through the player field. Installing copies the
' PastaScripts folder into matching language subfolders of each checked version's per-user
' settings, optionally rewrites ConfigNames.ini in the shared settings, and optionally copies and
' registers an extra DLL. The application always exits after an install attempt, whether it
' succeeds or fails.
Imports System.IO
Imports System.Security.Principal


Public Class Form1
    ''' <summary>
    ''' iniFile is set in Load and read by the later handlers, so those handlers depend on Load
    ''' having run first; titulo is the caption used for every message box.
    ''' </summary>
    Public iniFile, titulo As String
    Const sConfig As String = "Configurations"
    Const sOptions As String = "Opções"
    Const sSounds As String = "Sounds"
    Public Const sInfo As String = "Info"
    ''' <summary>
    ''' Created only when Playsound is "1", so it stays Nothing otherwise, and every use checks for
    ''' Nothing first.
    ''' </summary>
    Private player As mci

    Private Sub btnSair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSair.Click
        End
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the sound, if one was started, before the form goes away.
        If player IsNot Nothing Then
            player.Close()
        End If
        player = Nothing
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Exits at once unless the whole command-line text equals this exact value, so starting
        ' the program without that argument shows nothing.
        If Command() <> "installer@example.com2505" Then End
        iniFile = Application.StartupPath & "\setup.ini"

        titulo = ReadIni(iniFile, sConfig, "title", String.Empty)
        Dim adm As String
        adm = ReadIni(iniFile, sConfig, "Administrator privileges", String.Empty)
        ' Exit happens only when the ini asks for administrator rights ("1") and the privilege
        ' check fails; any other value of that key skips the check.
        If VerifyPrivilegio() = False And adm = "1" Then
            MessageBox.Show("Você deve executar este programa com privilégios de administrador", titulo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If
        Me.CancelButton = Me.btnSair


        With Me.lv1
            .Columns.Add("Versão", 145, HorizontalAlignment.Center)
        End With

        Me.Text = titulo

        'le arquivo ini
        titulo = Me.Text
        iniFile = Application.StartupPath & "\setup.ini"

        Me.lbLista.Text = ReadIni(iniFile, sConfig, "FrameTitle", String.Empty)


        ' A missing or non-numeric StartVersion makes CInt throw here, before the Try below, so
        ' that error is not caught by its handler.
        Dim startVersion As Integer = CInt(ReadIni(iniFile, sConfig, "StartVersion", String.Empty))

        Dim showInfo As String = ReadIni(iniFile, sInfo, "ShowInfo", String.Empty)
        ' Any value other than "1" hides the Info button, and the two remaining buttons are moved
        ' so the row is laid out without the gap.
        If showInfo <> "1" Then
            Me.btnInfo.Enabled = False
            Me.btnInfo.Visible = False
            Me.btnInstalar.Left = 83
            Me.btnSair.Left = 241
        Else
            Me.btnInstalar.Left = 37
            Me.btnInfo.Left = 162
            Me.btnSair.Left = 287
        End If

        Try
            Dim programFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            ' Removing " (x86)" points a 32-bit process, which gets the x86 Program Files path, at
            ' the 64-bit Program Files folder.
            Dim d As New DirectoryInfo(programFiles.Replace(" (x86)", String.Empty) & "\Freedom Scientific\Jaws")
            If Not d.Exists Then
                MessageBox.Show("Não foram encontradas versões do Jaws instaladas!", titulo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If
            For Each D1 As DirectoryInfo In d.GetDirectories
                ' A folder name such as "2020.0" becomes 2020 and is listed only if it is numeric, at
                ' least StartVersion and contains ".0"; other folders are skipped.
                If IsNumeric(D1.Name.Replace(".0", String.Empty)) AndAlso CInt(D1.Name.Replace(".0", String.Empty)) >= startVersion And D1.Name.Contains(".0") Then
                    lv1.Items.Add("Jaws " & D1.Name)
                End If
            Next

            ' Covers the case where the folder exists but no subfolder passes the filter above.
            If lv1.Items.Count = 0 Then
                MessageBox.Show("Não foram encontradas versões do Jaws instaladas!", titulo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If

            ' Checking the first item raises ItemChecked, which enables the install button; with
            ' no item checked, the button would start disabled.
            lv1.Items(0).Focused = True
            lv1.Items(0).Selected = True
            lv1.Items(0).Checked = True

            If ReadIni(iniFile, sSounds, "Playsound", String.Empty) = "1" Then
                player = New mci
                player.filename = Application.StartupPath & "\Audio\" & ReadIni(iniFile, sSounds, "SoundFile", String.Empty)
                player.Open()
                ' Volume must be between 0 and 255. Any other value, or a non-numeric one, makes
                ' CByte throw, which the Catch below reports before exiting.
                player.Volume = CByte(ReadIni(iniFile, sSounds, "Volume", "0"))
                player.Playmode = 1
                player.Play()
            End If
        Catch exc As Exception
            MsgBox(exc.ToString)
            End
        End Try

    End Sub

    ''' <summary>
    ''' Checks the list again even though ItemChecked keeps the button disabled while nothing is
    ''' checked.
    ''' </summary>
    Private Sub btnInstalar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstalar.Click
        Dim selecionado As Boolean = False
        For Each i As ListViewItem In lv1.Items
            If i.Checked = True Then
                selecionado = True
                Exit For
            End If
        Next
        If Not selecionado Then
            MessageBox.Show("Você precisa marcar pelo menos uma versão para prosseguir com a instalação!", titulo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim modificaScript, app, nScript, extras As String
        modificaScript = ReadIni(iniFile, sConfig, "ModifyScriptName", String.Empty)
        app = ReadIni(iniFile, sConfig, "Application", String.Empty)
        nScript = ReadIni(iniFile, sConfig, "ScriptName", String.Empty)
        extras = ReadIni(iniFile, sConfig, "Extras", String.Empty)
        Try
            For Each item As ListViewItem In lv1.Items
                If item.Checked = True Then
                    Dim ver As String
                    ' Item text has the form "<word> <folder name>" as built in Load, so index 1
                    ' gives back the version folder name, e.g. "2020.0".
                    ver = item.Text.Split(" "c)(1)

                    Dim settings As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Freedom Scientific\jaws\" & ver & "\settings")
                    ' A version that was never run has no settings folder, so it is skipped.
                    If Not settings.Exists Then Continue For
                    For Each d As DirectoryInfo In settings.GetDirectories
                        If d.Exists Then
                            ' Only subfolders named enu, ptb or ptg, in any letter case, receive
                            ' the scripts; other language folders are left untouched.
                            If d.Name.ToLower = "enu" Or d.Name.ToLower = "ptb" Or d.Name.ToLower = "ptg" Then
                                ' Scripts go to the per-user settings under ApplicationData, while
                                ' the ConfigNames edit below targets the shared copy under
                                ' CommonApplicationData.
                                DirectoryCopy(Application.StartupPath & "\PastaScripts", d.FullName, True)

                                'modificando nome de script
                                Dim sharedSettings As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Freedom Scientific\jaws\" & ver & "\settings\" & d.Name
                                If modificaScript = "1" Then
                                    Dim configNames As String = sharedSettings & "\ConfigNames.ini"
                                    If File.Exists(configNames) Then
                                        Dim s As String
                                        ' Application may list several names separated by "|". For
                                        ' example, "a|b" makes two WriteINI calls in section
                                        ' ConfigNames, one for "a" and one for "b", each given
                                        ' ScriptName.
                                        For Each s In app.Split("|"c)
                                            WriteINI("ConfigNames", s, nScript, configNames)
                                        Next
                                    End If
                                End If

                                'gerenciando arquivos extras
                                If extras = "1" Then

                                    Dim systemDll As String = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\AlsaroJawsTools.dll"

                                    Dim extrasDll As String = Application.StartupPath & "\Extras\AlsaroJawsTools.dll"
                                    ' The DLL is copied only when it is absent from the system
                                    ' folder, so an existing copy is never replaced, even though
                                    ' the overwrite flag is set.
                                    If Not File.Exists(systemDll) And File.Exists(extrasDll) Then
                                        File.Copy(extrasDll, systemDll, True)
                                        ' da um tempo
                                        System.Threading.Thread.Sleep(1000)
                                    End If

                                    Dim regAsm As String
                                    regAsm = Environment.GetEnvironmentVariable("WINDIR")
                                    ' An 8-byte IntPtr means the process is 64-bit, so the
                                    ' Framework64 RegAsm is chosen; otherwise the 32-bit Framework
                                    ' RegAsm is used.
                                    If Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) = 8 Then
                                        '64 bits
                                        regAsm = regAsm & "\Microsoft.NET\Framework64\v2.0.50727\RegAsm.exe"

                                    Else
                                        '32 bit
                                        regAsm = regAsm & "\Microsoft.NET\Framework\v2.0.50727\RegAsm.exe"

                                    End If
                                    'gerencia registro
                                    Dim alsaro As Object

                                    Try
                                        'tenta instanciar a dll
                                        alsaro = CreateObject("AlsaroJawsTools.Scripting")
                                        alsaro.getwindowtext(0)
                                        alsaro = Nothing
                                    Catch ex As Exception
                                        'falhou -> procede registro
                                        If File.Exists(regAsm) And File.Exists(systemDll) Then
                                            Dim arg As String = regAsm & " " & systemDll & " /nologo /tlb /codebase /silent"

                                            Dim proc As New Process
                                            proc.StartInfo.FileName = "cmd.exe "
                                            proc.StartInfo.Verb = "runas"
                                            proc.StartInfo.UseShellExecute = False
                                            proc.StartInfo.RedirectStandardInput = True
                                            proc.StartInfo.RedirectStandardOutput = True
                                            proc.StartInfo.RedirectStandardError = True
                                            proc.StartInfo.CreateNoWindow = True
                                            proc.Start()

                                            ' The RegAsm command line is fed to cmd through
                                            ' redirected standard input, followed by "exit" to end
                                            ' the shell. Close does not wait for the shell to
                                            ' finish.
                                            proc.StandardInput.WriteLine(arg)
                                            proc.StandardInput.WriteLine("exit")
                                            proc.Close()
                                        End If
                                    End Try

                                End If
                            End If
                        End If
                    Next

                End If
            Next
            ' This runs after every checked version has been processed, including versions skipped
            ' because they have no settings folder.
            MessageBox.Show("A instalação foi concluída com êxito!" & vbNewLine & "Por favor, reinicie o Jaws", Me.Text, MessageBoxButtons.OK)
        Catch ex As Exception
            ' Stops the sound before the error message appears, because the Finally block ends the
            ' program right afterwards.
            If player IsNot Nothing Then
                player.Close()
            End If
            MsgBox(ex.ToString)
        Finally
            End
        End Try
    End Sub

    ''' <summary>
    ''' Copies every file from the source folder into the destination and overwrites existing files.
    ''' When copySubDirs is True it calls itself for each subfolder, so the whole tree is rebuilt
    ''' beneath destDirName.
    ''' </summary>
    Private Sub DirectoryCopy(ByVal sourceDirName As String, ByVal destDirName As String, ByVal copySubDirs As Boolean)
        ' Get the subdirectories for the specified directory.   
        Dim dir As DirectoryInfo = New DirectoryInfo(sourceDirName)
        Dim dirs() As DirectoryInfo = dir.GetDirectories()

        If Not dir.Exists Then
            Throw New DirectoryNotFoundException("O diretório fonte não existe ou não pôde ser encontrado: " & sourceDirName)
        End If

        ' If the destination directory does not exist, create it. 
        If Not Directory.Exists(destDirName) Then
            ' CreateDirectory runs at each level of the recursion, so nested target folders are
            ' created as the copy descends into them.
            Directory.CreateDirectory(destDirName)
        End If

        Dim files() As FileInfo = dir.GetFiles()
        For Each file As FileInfo In files
            Dim targetPath As String = Path.Combine(destDirName, file.Name)
            file.CopyTo(targetPath, True)
        Next

        If copySubDirs Then
            For Each subdir As DirectoryInfo In dirs
                Dim targetPath As String = Path.Combine(destDirName, subdir.Name)
                DirectoryCopy(subdir.FullName, targetPath, copySubDirs)
            Next
        End If
    End Sub

    ''' <summary>
    ''' InfoFile is a name relative to the Info folder beside the executable. The dialog opens
    ''' modally only when that file exists.
    ''' </summary>
    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim infoTitle, infoFile As String
        infoTitle = ReadIni(iniFile, sInfo, "InfoTitle", String.Empty)
        My.Forms.Info.Text = infoTitle
        infoFile = ReadIni(iniFile, sInfo, "InfoFile", String.Empty)
        ' The Info form's title is set before the file check, so it changes even when the dialog
        ' is not shown.
        infoFile = Application.StartupPath & "\Info\" & infoFile
        If Not File.Exists(infoFile) Then
            MessageBox.Show("Arquivo de informações não encontrado!", titulo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            btnInstalar.Focus()
            My.Forms.Info.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the install button enabled only while at least one version is checked, by rescanning
    ''' all items after each check change.
    ''' </summary>
    Private Sub lv1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked
        btnInstalar.Enabled = False
        For Each item As ListViewItem In lv1.Items
            If item.Checked = True Then
                btnInstalar.Enabled = True
                Exit For
            End If
        Next
    End Sub

    Private Sub lv1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lv1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Returns True only when the current Windows identity is in the built-in Administrators role.
    ''' </summary>
    Public Function VerifyPrivilegio() As Boolean
        Try
            'Obtain Identity & create windows principal
            Dim userIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim userPrincipal As New WindowsPrincipal(userIdentity)

            'Evaluate IsAdmin by returning value of IsInRole(AdministratorsRole)
            Return userPrincipal.IsInRole(WindowsBuiltInRole.Administrator)

        Catch ex As UnauthorizedAccessException
            ' Any failure to read the identity counts as not being an administrator, so Load exits
            ' whenever the ini requires administrator rights.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
