''' <summary>
''' Starts the built program as its own process under Xvfb, in a copy of its folder with its own
''' setup.ini, on the stand-ins of stubs/, and drives it with xdotool.
''' </summary>
Public Class InstaladorTests
    Implements IDisposable

    ''' <summary>
    ''' The window title searched for by default, always anchored with ^ and $ so that only an exact
    ''' title matches.
    ''' </summary>
    Private Const Titulo As String = "Instalador de Scripts"
    Private Shared ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Four levels up from the test output folder: the scripts, libraries and windir tree that the
    ''' program runs against.
    ''' </summary>
    Private Shared ReadOnly stubs As String = Path.GetFullPath(Path.Combine(bin, "..", "..", "..", "..", "stubs"))
    ''' <summary>
    ''' A new random folder for each test instance, so each test gets its own program copy and
    ''' config home; Dispose deletes it.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly app As String = Path.Combine(temp, "app")
    Private ReadOnly config As String = Path.Combine(temp, "config")
    ''' <summary>
    ''' The program started by the latest Iniciar; only that one is kept, so Dispose kills at most
    ''' one process.
    ''' </summary>
    Private programa As Process

    Public Sub New()
        ' Extras must exist before the copy below, which runs in app and puts the helper DLL
        ' there.
        Directory.CreateDirectory(Path.Combine(app, "Extras"))
        ' Lets Mono resolve the program's backslash paths and mixed-case names on this file
        ' system.
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        ' Moves the per-user settings folder into temp; Configuracoes builds its paths under the
        ' same folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config)
        ' Mono's CreateObject looks beside the exe, so RegAsm's folder on MONO_PATH is the program's.
        Environment.SetEnvironmentVariable("MONO_PATH", app)
        ' WINDIR, library lookup and PATH all lead to stubs first, so tools run by the program or
        ' by mono are taken from there.
        Environment.SetEnvironmentVariable("WINDIR", Path.Combine(stubs, "windir"))
        Environment.SetEnvironmentVariable("LD_LIBRARY_PATH", stubs)
        Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' Sh runs in app, so the brace expansion copies the exe, setup.ini and both folders there
        ' from the build output.
        Sh("cp -r '" & bin & "'/{InstaladorScripts.exe,setup.ini,PastaScripts,Info} . && cp '" & bin & "/AlsaroJawsTools.dll' Extras/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Covers tests that fail an assertion, or that never wait, while the program is still
        ' open.
        If programa IsNot Nothing AndAlso Not programa.HasExited Then programa.Kill()
        ' Besides temp, removes what the tests leave at fixed root paths: the program folders
        ' under / and /usr/share, and the copied helper DLL.
        Sh("rm -rf '" & temp & "' '/Freedom Scientific' '/usr/share/Freedom Scientific' /AlsaroJawsTools.dll")
    End Sub

    Private Function Bash(ByVal script As String) As Process
        ' Returns without waiting; closing stdin marks the end of the script, so bash runs it and
        ' then exits.
        Dim p As Process = Process.Start(New ProcessStartInfo("bash") With {.UseShellExecute = False, .WorkingDirectory = app, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        p.StandardInput.Write(script)
        p.StandardInput.Close()
        Return p
    End Function

    Private Function Sh(ByVal script As String) As String
        Dim p As Process = Bash(script)
        ' The output is read before WaitForExit, so a full pipe can't stall the child; trimming
        ' makes an empty answer "".
        Dim saida As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return saida.Trim()
    End Function

    Private Sub Jaws(ByVal versoes As String)
        ' Passes each space-separated version to stubs/jaws.sh as its own argument and waits for
        ' it to finish.
        Sh("bash '" & stubs & "/jaws.sh' " & versoes)
    End Sub

    ' Sets each key=value given in the setup.ini of the program's folder.
    Private Sub Configurar(ByVal ParamArray valores() As String)
        Dim ini As String = Path.Combine(app, "setup.ini")
        Dim texto As String = File.ReadAllText(ini)
        For Each valor As String In valores
            ' The key is the text before the first =, and (?m) anchors per line; e.g. "Volume=300"
            ' turns the line Volume=128 into Volume=300, and a key not in the file adds nothing.
            texto = Text.RegularExpressions.Regex.Replace(texto, "(?m)^" & valor.Split("="c)(0) & "=.*$", valor)
        Next
        File.WriteAllText(ini, texto)
    End Sub

    Private Sub Iniciar(Optional ByVal argumento As String = "installer@example.com2505", Optional ByVal usuario As String = "")
        ' exec makes bash become the usuario prefix or mono, so Kill and WaitForExit reach the
        ' program itself; stderr goes to app/mci.log, which tests read later.
        programa = Bash("exec " & usuario & " mono InstaladorScripts.exe " & argumento & " 2>mci.log")
    End Sub

    Private Function Terminou() As Boolean
        ' False after 20 seconds leaves the program running for Dispose to kill.
        Return programa.WaitForExit(20000)
    End Function

    ' Waits for a visible window whose name matches the pattern and returns its id, or "".
    Private Function Janela(ByVal nome As String) As String
        ' --sync waits for a match and timeout caps the wait at 20 seconds; head -1 keeps the
        ' first id when several windows match.
        Return Sh("timeout 20 xdotool search --sync --onlyvisible --name '" & nome & "' | head -1")
    End Function

    Private Sub Teclas(ByVal teclas As String, Optional ByVal nome As String = "^" & Titulo & "$")
        ' Sends key names as xdotool spells them, then waits a second for the program to react
        ' before the caller checks anything.
        Sh("xdotool windowfocus --sync " & Janela(nome) & " key " & teclas & "; sleep 1")
    End Sub

    ' Copies the text of the message box on screen, answers it with Return, and returns the text.
    Private Function Mensagem() As String
        ' Called only to wait until a window named OK is visible.
        Janela("^OK$")
        ' The clipboard is emptied first, so a copy that fails yields "" rather than an older
        ' text.
        Return Sh("xclip -selection clipboard < /dev/null; xdotool getactivewindow key ctrl+c; sleep 1; xclip -selection clipboard -o; xdotool key Return")
    End Function

    Private Function Configuracoes(ByVal versao As String, ByVal pasta As String) As String
        ' E.g. versao 2020.0 and pasta enu give config/…/jaws/2020.0/settings/enu.
        Return Path.Combine(config, "Freedom Scientific", "jaws", versao, "settings", pasta)
    End Function

    <Fact>
    Public Sub IniciaListaEInstalaNaPrimeiraVersao()
        ' With FrameTitle changed the list shows as Versoes; an immediate install fills only
        ' 2020.0's enu and PTB folders, leaving deu, 2019.0 and 2021.1 empty.
        Jaws("2017.0 2019.0 2020.0 2021.1")
        Sh("mkdir '/Freedom Scientific/Jaws/Scripts'")
        Configurar("FrameTitle=Versoes")
        Iniciar()
        Assert.NotEqual("", Janela("^Versoes$"))
        Teclas("alt+i")
        Assert.Contains("A instalação foi concluída com êxito!", Mensagem())
        Assert.True(Terminou())
        Assert.True(File.Exists(Path.Combine(Configuracoes("2020.0", "enu"), "Script.jss")))
        Assert.True(File.Exists(Path.Combine(Configuracoes("2020.0", "PTB"), "Sub", "Sub.jss")))
        Assert.Empty(Directory.GetFileSystemEntries(Configuracoes("2020.0", "deu")))
        Assert.Empty(Directory.GetFileSystemEntries(Configuracoes("2019.0", "enu")))
        Assert.Empty(Directory.GetFileSystemEntries(Configuracoes("2021.1", "enu")))
        ' No mci: line in stderr means that no sound command was sent with this setup.ini.
        Assert.DoesNotContain("mci:", File.ReadAllText(Path.Combine(app, "mci.log")))
    End Sub

    <Fact>
    Public Sub InstalaEmCadaVersaoMarcada()
        Jaws("2017.0 2019.0 2020.0")
        ' 2018.0 was never run, so it has no settings folder.
        Sh("mkdir '/Freedom Scientific/Jaws/2018.0'")
        Iniciar()
        ' Down twice from 2019.0 stops on the last item, 2018.0, unless 2017.0 is listed below it.
        Teclas("Down space Down Down space alt+i")
        Assert.Contains("êxito", Mensagem())
        Assert.True(File.Exists(Path.Combine(Configuracoes("2020.0", "enu"), "Script.jss")))
        Assert.True(File.Exists(Path.Combine(Configuracoes("2019.0", "enu"), "Script.jss")))
        Assert.Empty(Directory.GetFileSystemEntries(Configuracoes("2017.0", "enu")))
    End Sub

    <Fact>
    Public Sub SemOArgumentoDoInstaladorNaoAbre()
        ' With an empty or different argument, the program must exit by itself within 20 seconds.
        Iniciar("")
        Assert.True(Terminou())
        Iniciar("outro")
        Assert.True(Terminou())
    End Sub

    <Fact>
    Public Sub SemVersoesAvisaETermina()
        Iniciar()
        Assert.Contains("Não foram encontradas versões do Jaws instaladas!", Mensagem())
        Assert.True(Terminou())
        ' 2010.0 and 2020.1 are also reported as no versions found.
        Jaws("2010.0 2020.1")
        Iniciar()
        Assert.Contains("Não foram encontradas versões do Jaws instaladas!", Mensagem())
        Assert.True(Terminou())
    End Sub

    <Fact>
    Public Sub PrivilegiosDeAdministrador()
        Jaws("2020.0")
        Configurar("Administrator privileges=1")
        ' setpriv runs mono as uid and gid 65534 with no groups; with the setting at 1 this gives
        ' the privileges message, while the test's own user, or the setting at 0, opens the main
        ' window.
        Iniciar(usuario:="setpriv --reuid=65534 --regid=65534 --clear-groups")
        Assert.Contains("privilégios de administrador", Mensagem())
        Assert.True(Terminou())
        Iniciar()
        Assert.NotEqual("", Janela("^" & Titulo & "$"))
        ' Killed so that the next start's search doesn't find this window instead of its own.
        programa.Kill()
        Configurar("Administrator privileges=0")
        Iniciar(usuario:="setpriv --reuid=65534 --regid=65534 --clear-groups")
        Assert.NotEqual("", Janela("^" & Titulo & "$"))
    End Sub

    ' Returns the left edge of the button whose name matches the pattern.
    Private Function Esquerda(ByVal botao As String) As Integer
        ' xwininfo gives the x offset relative to the parent window; sed keeps only the number.
        Return CInt(Sh("xwininfo -id " & Janela(botao) & " | sed -n 's/.*Relative upper-left X: *//p'"))
    End Function

    <Fact>
    Public Sub BotaoInformacoesConformeShowInfo()
        Jaws("2020.0")
        Configurar("ShowInfo=1")
        Iniciar()
        ' With the info button shown, Instalar and Sair sit at 37 and 287; without it they move to
        ' 83 and 241.
        Assert.Equal(37, Esquerda("^&Instalar$"))
        Assert.Equal(287, Esquerda("^&Sair$"))
        Assert.NotEqual("", Janela("^In&forma"))
        ' Killed for the same reason as above: the next search must not find this window.
        programa.Kill()
        ' ShowInfo missing takes the default, which hides the button.
        File.WriteAllText(Path.Combine(app, "setup.ini"), File.ReadAllText(Path.Combine(app, "setup.ini")).Replace("ShowInfo=1", ""))
        Iniciar()
        Assert.Equal(83, Esquerda("^&Instalar$"))
        Assert.Equal(241, Esquerda("^&Sair$"))
        ' Without --sync the search returns at once, so "" means that no visible window matches.
        Assert.Equal("", Sh("xdotool search --onlyvisible --name '^In&forma'"))
    End Sub

    <Fact>
    Public Sub SairEEscapeTerminam()
        Jaws("2020.0")
        Iniciar()
        ' Each of alt+s and Escape must end the program.
        Teclas("alt+s")
        Assert.True(Terminou())
        Iniciar()
        Teclas("Escape")
        Assert.True(Terminou())
    End Sub

    <Fact>
    Public Sub SetupIniSemDistinguirMaiusculas()
        Jaws("2020.0")
        ' The section and keys are in other cases, Title has spaces around its name and value, and
        ' lines end in CRLF; a window titled Outro shows trimmed, case-blind matching.
        File.WriteAllText(Path.Combine(app, "setup.ini"), "[CONFIGURATIONS]" & vbCrLf & " Title = Outro " & vbCrLf & "startversion=2018" & vbCrLf)
        Iniciar()
        Teclas("alt+i", "^Outro$")
        Assert.Contains("êxito", Mensagem())
    End Sub

    <Fact>
    Public Sub SomDeAbertura()
        Jaws("2020.0")
        Directory.CreateDirectory(Path.Combine(app, "Audio"))
        File.WriteAllText(Path.Combine(app, "Audio", "som.wav"), "")
        Configurar("Playsound=1", "SoundFile=som.wav", "Volume=128")
        Iniciar()
        Janela("^" & Titulo & "$")
        ' wmctrl -c closes the window as its close button would, so the program's own closing path
        ' runs.
        Sh("wmctrl -c '" & Titulo & "'")
        Assert.True(Terminou())
        Dim mci As String = File.ReadAllText(Path.Combine(app, "mci.log"))
        ' Volume 128 becomes 128*1000\255 = 501 by integer division; the sound plays with repeat
        ' until closing sends close som.
        Assert.Matches("open "".*som\.wav"" alias som\nmci: setaudio som volume to 501\nmci: play som repeat\nmci: close som", mci)
        Configurar("Volume=300")
        Iniciar()
        ' 300 doesn't fit Volume's Byte, so an OverflowException is shown in a message box and the
        ' program exits.
        Assert.Contains("OverflowException", Mensagem())
        Assert.True(Terminou())
    End Sub

    <Fact>
    Public Sub InformacoesMostraOArquivo()
        Jaws("2020.0")
        Configurar("ShowInfo=1", "InfoTitle=Ajuda", "InfoFile=nada.txt")
        Iniciar()
        Teclas("alt+f")
        ' nada.txt is not in Info, so the program reports the file missing and keeps running.
        Assert.Contains("Arquivo de informações não encontrado!", Mensagem())
        ' setup.ini is read again on each click, so the change takes effect without a restart.
        Configurar("InfoFile=info.txt")
        Teclas("alt+f")
        ' Copies the text of the Ajuda window's text box.
        Dim texto As String = Sh("xdotool windowfocus --sync " & Janela("^Ajuda$") & " key ctrl+c; sleep 1; xclip -selection clipboard -o")
        ' Trimmed on both sides, because Sh trims the copied text.
        Assert.Equal(File.ReadAllText(Path.Combine(app, "Info", "info.txt")).Trim(), texto)
        Teclas("Escape", "^Ajuda$")
        Assert.Equal("", Sh("xdotool search --onlyvisible --name '^Ajuda$'"))
        ' Escape closes only the info window; the main program stays open.
        Assert.False(programa.HasExited)
    End Sub

    <Fact>
    Public Sub InstalarSoComVersaoMarcada()
        Jaws("2020.0")
        Iniciar()
        ' The first space unmarks the only version, so alt+i shows nothing and installs nothing;
        ' the second space marks it again.
        Teclas("space alt+i")
        Assert.Equal("", Sh("xdotool search --onlyvisible --name '^OK$'"))
        Assert.False(programa.HasExited)
        Assert.Empty(Directory.GetFileSystemEntries(Configuracoes("2020.0", "enu")))
        Teclas("space alt+i")
        Assert.Contains("êxito", Mensagem())
        Assert.True(File.Exists(Path.Combine(Configuracoes("2020.0", "enu"), "Script.jss")))
    End Sub

    <Fact>
    Public Sub NomesDeScriptNoConfigNames()
        Jaws("2020.0")
        ' Both notepad's entry and a new novo entry map to S in enu's shared ConfigNames.ini,
        ' wordpad is kept, and no file is written for PTB.
        Configurar("ModifyScriptName=1", "Application=novo|notepad", "ScriptName=S")
        Iniciar()
        Teclas("alt+i")
        Assert.Contains("êxito", Mensagem())
        Dim compartilhadas As String = "/usr/share/Freedom Scientific/jaws/2020.0/settings/"
        Assert.Equal(New String() {"[ConfigNames]", "notepad=S", "wordpad=wordpad", "novo=S"}, File.ReadAllLines(compartilhadas & "enu/ConfigNames.ini"))
        Assert.False(File.Exists(compartilhadas & "PTB/ConfigNames.ini"))
    End Sub

    <Fact>
    Public Sub ExtrasCopiaERegistraOAuxiliar()
        Jaws("2020.0")
        Configurar("Extras=1")
        Iniciar()
        Teclas("alt+i")
        Assert.Contains("êxito", Mensagem())
        Assert.Equal(File.ReadAllBytes(Path.Combine(app, "Extras", "AlsaroJawsTools.dll")), File.ReadAllBytes("/AlsaroJawsTools.dll"))
        ' sleep 3 gives the RegAsm run started by the program time to write its log.
        Assert.Contains("/nologo /tlb /codebase /silent", Sh("sleep 3; cat '" & app & "/RegAsm.log'"))
        ' Registered now: a later install neither calls RegAsm nor overwrites the helper.
        File.Delete(Path.Combine(app, "RegAsm.log"))
        File.WriteAllText("/AlsaroJawsTools.dll", "antigo")
        Iniciar()
        Teclas("alt+i")
        Assert.Contains("êxito", Mensagem())
        ' cat prints only the marker: the helper wasn't overwritten, and RegAsm.log, deleted
        ' above, wasn't written again.
        Assert.Equal("antigo", Sh("sleep 3; cat /AlsaroJawsTools.dll '" & app & "/RegAsm.log'"))
    End Sub

    <Fact>
    Public Sub FalhaNaInstalacaoMostraOErroETermina()
        Jaws("2020.0")
        Directory.Delete(Path.Combine(app, "PastaScripts"), True)
        Iniciar()
        Teclas("alt+i")
        ' Without PastaScripts the copy fails, and the program shows the exception and exits.
        Assert.Contains("DirectoryNotFoundException", Mensagem())
        Assert.True(Terminou())
    End Sub
End Class
