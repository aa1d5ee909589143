Imports Microsoft.Win32
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Cada prueba abre el actualizador en una carpeta nueva, con WinDir y SystemDrive dentro de ella.
Public Class ActualizaTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID makes the folder unique for each test instance, and Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly sBase As String = Path.Combine(Path.GetTempPath(), "garvafen-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sAct As String = Path.Combine(sBase, "act")
    Private ReadOnly sWin As String = Path.Combine(sBase, "win")
    Private ReadOnly sInst As String = Path.Combine(sBase, "inst")
    ''' <summary>
    ''' Its section is written in lowercase, [nexp270], while the header asks for NExp270;
    ''' pfwIni_Buscar compares section names case-insensitively, so the lookup still succeeds.
    ''' </summary>
    Private ReadOnly sProgIni As String = Path.Combine(sBase, "prog.ini")
    ''' <summary>
    ''' This is the [Act] header pointing at prog.ini. Tests append step keys such as TipoAct and
    ''' Archivo directly after it, so those keys fall inside [Act].
    ''' </summary>
    Private ReadOnly sEnc As String
    ''' <summary>
    ''' The field is kept between calls, so Actualizar can dispose the previous form and assertions
    ''' can read controls after the update.
    ''' </summary>
    Private frm As GarvaFen.frmActualiza
    ''' <summary>
    ''' Calling DeleteSubKeyTree with False does not throw when the key was never created or was
    ''' already removed.
    ''' </summary>
    Private sClaves As New List(Of String)

    ''' <summary>
    ''' The variables are set before any form is created. With SystemDrive set to sBase,
    ''' pfw_HDD_Local returns sBase\, which the first-install test relies on.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(sAct)
        Directory.CreateDirectory(sWin)
        Environment.SetEnvironmentVariable("WinDir", sWin)
        Environment.SetEnvironmentVariable("SystemDrive", sBase)
        Environment.CurrentDirectory = sAct
        ' Ubicacion ends with a backslash, so file paths can be appended to it directly.
        Escribir(sProgIni, Ini("[nexp270]", "ubicacion=" & sInst & "\"))
        sEnc = Ini("[Act]", "NomApp=NomiExpress", "Ini_Ubic=" & sProgIni, "Ini_Opc=NExp270")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If frm IsNot Nothing Then frm.Dispose()
        For Each sClave As String In sClaves
            Registry.LocalMachine.DeleteSubKeyTree(sClave, False)
        Next
        Directory.Delete(sBase, True)
    End Sub

    ''' <summary>
    ''' For example, Ini("[A]", "k=1") gives "[A]" CRLF "k=1" CRLF, which is the same layout
    ''' pfwIni_Guardar writes. Tests therefore rebuild ReadAllLines output with Ini before comparing
    ''' it.
    ''' </summary>
    Private Shared Function Ini(ParamArray sLineas() As String) As String
        Return String.Join(vbCrLf, sLineas) & vbCrLf
    End Function

    ''' <summary>
    ''' The parent folder is created first, so paths such as inst\Empresas\emp.mde can be written
    ''' directly.
    ''' </summary>
    Private Shared Sub Escribir(sRuta As String, sTexto As String)
        Directory.CreateDirectory(Path.GetDirectoryName(sRuta))
        File.WriteAllText(sRuta, sTexto)
    End Sub

    'Escribe ACE_Act.ini, abre el formulario (su Load actualiza), contesta Sí a cada mensaje y regresa el texto de tx
    Private Function Actualizar(sIni As String, Optional sCarpeta As String = Nothing) As String
        ' Passing no folder writes to act, which is also the current directory.
        Escribir(Path.Combine(If(sCarpeta, sAct), "ACE_Act.ini"), sIni)
        ' Every 100 ms, each open form other than frm gets DialogResult Yes, which closes any
        ' modal form the update shows.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f IsNot frm Then f.DialogResult = DialogResult.Yes
                               Next
                           End Sub
        If frm IsNot Nothing Then frm.Dispose()
        frm = New GarvaFen.frmActualiza
        t.Start()
        ' Show raises Load before it returns, so the log in tx is complete when it is read.
        frm.Show()
        t.Dispose()
        Return frm.Controls("tx").Text
    End Function

    'Inicia GarvaFen.exe en la carpeta de ACE_Act.ini, como lo hace el README
    Private Function Programa() As Process
        ' The program runs under mono, and the quotes keep a path that contains spaces as a single
        ' argument.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarvaFen.exe") & """")
        psi.UseShellExecute = False
        psi.WorkingDirectory = sAct
        ' Under mono, Path.GetTempPath reads TMPDIR, so the program's temporary folder becomes
        ' act.
        psi.EnvironmentVariables("TMPDIR") = sAct
        Return Process.Start(psi)
    End Function

    Private Shared Function Correr(sPrograma As String, sArgumentos As String) As Integer
        ' Only the exit code is used. xdotool search returns 0 once a matching window exists.
        Using p As Process = Process.Start(New ProcessStartInfo(sPrograma, sArgumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub Programa_AplicaPasoLib_BorraACE_Act_YTerminaSolo()
        ' The single Lib step is expected to copy tablas.dat into inst\Lib, delete ACE_Act.ini and
        ' exit with no interaction, within 90 s.
        Escribir(Path.Combine(sAct, "ACE_Act.ini"), sEnc & Ini("TipoAct=Lib", "Archivo=tablas.dat"))
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        Using p As Process = Programa()
            Assert.True(p.WaitForExit(90000), "el programa no terminó solo")
        End Using
        Assert.Equal("datos", File.ReadAllText(Path.Combine(sInst, "Lib", "tablas.dat")))
        Assert.False(File.Exists(Path.Combine(sAct, "ACE_Act.ini")))
    End Sub

    <Fact>
    Public Sub Programa_SinACE_Act_AvisaYTermina()
        Using p As Process = Programa()
            Dim iVeces As Integer = 0
            ' This polls every 200 ms, up to about 300 times (roughly a minute), for a window
            ' whose title contains "de Archivos". The process must still be waiting at that point,
            ' and pressing Return must let it exit.
            Do Until Correr("xdotool", "search --name ""de Archivos""") = 0 Or iVeces > 300
                Threading.Thread.Sleep(200)
                iVeces += 1
            Loop
            Assert.False(p.HasExited, "el programa no esperó en el mensaje")
            Correr("xdotool", "key Return")
            Assert.True(p.WaitForExit(30000), "el programa no terminó después del mensaje")
        End Using
    End Sub

    <Fact>
    Public Sub Inicio_MuestraVersionNombreEImagenes_YHallaACE_ActEnSusCuatroLugares()
        'La carpeta del programa, tal como la calcula el programa (My.Application.Info)
        Dim oApp As Object = GetType(GarvaFen.frmActualiza).Assembly.GetType("GarvaFen.My.MyProject").GetProperty("Application", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        ' There are four places the updater is expected to find ACE_Act.ini. Each pass writes it
        ' only in one place, and it must be deleted afterwards, so each lookup can only find the
        ' copy just written.
        Dim sLugares() As String = {sAct, oApp.Info.DirectoryPath, Path.GetTempPath(), Path.Combine(sWin, "Temp")}
        For Each sLugar As String In sLugares
            Dim sTexto As String = Actualizar(sEnc, sLugar)
            Assert.StartsWith("Versión del actualizador: ", sTexto)
            Assert.Contains("Actualizando : NomiExpress", sTexto)
            Assert.EndsWith("ACTUALIZACIÓN REALIZADA CON ÉXITO.", sTexto)
            Assert.False(File.Exists(Path.Combine(sLugar, "ACE_Act.ini")), sLugar)
        Next
        ' After the loop, frm is the form from the last place.
        Dim ts1 As ToolStrip = frm.Controls("ts1")
        Assert.NotNull(ts1.Items("cmdGuardar").Image)
        Assert.NotNull(ts1.Items("cmdSalir").Image)
        Assert.NotNull(frm.Icon)
    End Sub

    <Fact>
    Public Sub Salir_CierraLaVentanaAlTerminar()
        Actualizar(sEnc)
        CType(frm.Controls("ts1"), ToolStrip).Items("cmdSalir").PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub Instalacion_DesdeElRegistro_SuFormaWow6432Node_YTerminalRED()
        ' The random suffix keeps the HKLM key unique. Both the plain form and the Wow6432Node
        ' form are recorded, so Dispose removes whichever one exists.
        Dim sClave As String = "ACExpress\GarvaFen" & Guid.NewGuid().ToString("N")
        sClaves.Add("SOFTWARE\" & sClave)
        sClaves.Add("SOFTWARE\Wow6432Node\" & sClave)
        Dim sPaso As String = Ini("[Act]", "NomApp=NomiExpress", "AP_Reg=SOFTWARE\" & sClave, "TipoAct=Lib", "Archivo=tablas.dat")

        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(sClaves(0))
            k.SetValue("Ubicacion", sInst & "\")
        End Using
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        Assert.Contains("desde el registro", Actualizar(sPaso))
        Assert.True(File.Exists(Path.Combine(sInst, "Lib", "tablas.dat")))

        ' With the plain key gone, the lookup must fall back to the Wow6432Node key, and the log
        ' marks this as "(2)".
        Registry.LocalMachine.DeleteSubKeyTree(sClaves(0))
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(sClaves(1))
            k.SetValue("Ubicacion", sBase & "\red\")
            ' TipoSeguridad=RED marks a terminal. The update is expected to warn, still report
            ' success, and never create sBase\red.
            k.SetValue("TipoSeguridad", "RED")
        End Using
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        Dim sTexto As String = Actualizar(sPaso)
        Assert.Contains("desde el registro (2)", sTexto)
        Assert.Contains("EL SERVIDOR NO SE PUEDE ACTUALIZAR DESDE UNA TERMINAL", sTexto)
        Assert.EndsWith("ACTUALIZACIÓN REALIZADA CON ÉXITO.", sTexto)
        Assert.False(Directory.Exists(Path.Combine(sBase, "red")))
    End Sub

    <Fact>
    Public Sub Instalacion_DesdeElIniDeUnaVersionAnterior()
        ' No Ini_Ubic or AP_Reg is given, so the install is expected to be found from App and
        ' Version through the .ina of an earlier version in WinDir.
        Escribir(Path.Combine(sWin, "NExp260.ina"), Ini("[NExp260]", "Ubicacion=" & sInst & "\"))
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        Actualizar(Ini("[Act]", "NomApp=NomiExpress", "App=NomiExpress", "Version=2.7", "TipoAct=Lib", "Archivo=tablas.dat"))
        Assert.True(File.Exists(Path.Combine(sInst, "Lib", "tablas.dat")))

        'La versión desde la que los archivos son .ina (NExp220) también es .ina
        Escribir(Path.Combine(sWin, "NExp220.ina"), Ini("[NExp220]", "Ubicacion=" & sBase & "\v22\"))
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        Actualizar(Ini("[Act]", "NomApp=NomiExpress", "App=NomiExpress", "Version=2.3", "TipoAct=Lib", "Archivo=tablas.dat"))
        Assert.True(File.Exists(Path.Combine(sBase, "v22", "Lib", "tablas.dat")))
    End Sub

    <Fact>
    Public Sub Instalacion_Primera_CopiaEnSystemDrive_YGuardaElIniDelPrograma()
        Escribir(Path.Combine(sAct, "tablas.dat"), "datos")
        ' NExp270.ina does not exist in WinDir and Opc_Inst=Inst is set, so a first install is
        ' expected under SystemDrive\ACExpress\NExpress\. The ini is then written with exactly the
        ' sections and key order compared below.
        Actualizar(Ini("[Act]", "NomApp=NomiExpress", "Ini_Ubic=NExp270.ina", "Ini_Opc=NExp270", "App=NomiExpress", "Opc_Inst=Inst", "TipoAct=Lib", "Archivo=tablas.dat"))
        Dim sUbic As String = sBase & "\ACExpress\NExpress\"
        Assert.True(File.Exists(Path.Combine(sBase, "ACExpress", "NExpress", "Lib", "tablas.dat")))
        Assert.Equal(Ini("[NExp270]", "TipoSeguridad=MONOUSUARIO", "Ubicacion=" & sUbic, "[Base de Datos]", "Ubicacion=" & sUbic), Ini(File.ReadAllLines(Path.Combine(sWin, "NExp270.ina"))))
    End Sub

    <Fact>
    Public Sub PasoApp_CopiaYEjecutaLaVersionNueva_YDejaFueraLaAnterior()
        ' The test depends on xunit.core.dll having a higher file version than GarvaFen.exe. The
        ' first run must replace and run the installed file, and the second run must refuse the
        ' older file and leave the installed one unchanged.
        Dim sNueva As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.core.dll")
        Dim sAnterior As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarvaFen.exe")
        Dim sPaso As String = sEnc & Ini("TipoAct=App", "VerAct=2.7", "Archivo=NExp270.exe")
        Dim sInstalado As String = Path.Combine(sInst, "NExp270.exe")
        Directory.CreateDirectory(sInst)

        File.Copy(sAnterior, sInstalado)
        File.Copy(sNueva, Path.Combine(sAct, "NExp270.exe"))
        Assert.Contains("Ejecutando : " & sInst & "\NExp270.exe", Actualizar(sPaso))
        Assert.Equal(File.ReadAllBytes(sNueva), File.ReadAllBytes(sInstalado))

        File.Copy(sAnterior, Path.Combine(sAct, "NExp270.exe"))
        Dim sTexto As String = Actualizar(sPaso)
        Assert.Contains("La versión actualmente en funcionamiento es mas reciente", sTexto)
        Assert.DoesNotContain("Ejecutando", sTexto)
        Assert.Equal(File.ReadAllBytes(sNueva), File.ReadAllBytes(sInstalado))
    End Sub

    <Fact>
    Public Sub PasoAppDLL_VariosArchivos_RenombraLaDllx64_YEjecutaElExe()
        Escribir(Path.Combine(sAct, "uno.dll"), "uno")
        Escribir(Path.Combine(sAct, "PdfSharpx64.dll"), "pdf")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.core.dll"), Path.Combine(sAct, "nueva.exe"))
        ' Archivo lists several files separated by "||". PdfSharpx64.dll is expected to be
        ' installed as PdfSharp.dll, and with Ejecutar=S the exe is run.
        Dim sTexto As String = Actualizar(sEnc & Ini("TipoAct=AppDLL", "Ejecutar=S", "Archivo=uno.dll||PdfSharpx64.dll||nueva.exe"))
        Assert.EndsWith("ÉXITO.", sTexto)
        Assert.Contains("Ejecutando : " & sInst & "\nueva.exe", sTexto)
        Assert.Equal("uno", File.ReadAllText(Path.Combine(sInst, "uno.dll")))
        Assert.Equal("pdf", File.ReadAllText(Path.Combine(sInst, "PdfSharp.dll")))
    End Sub

    <Fact>
    Public Sub PasoTyT_HallaSuCarpetaEnLosIniDeWindows_YCopiaALaSegunda()
        ' Both Windows ini files have a [TabTarif] section, and the file is expected to be copied
        ' to both folders.
        Escribir(Path.Combine(sWin, "NExp270.ina"), Ini("[TabTarif]", "Ubicacion=" & sBase & "\tt1\"))
        Escribir(Path.Combine(sWin, "IExp170.ina"), Ini("[TabTarif]", "Ubicacion=" & sBase & "\tt2\"))
        Escribir(Path.Combine(sAct, "tarifas.dat"), "tarifas")
        Assert.Contains("Tablas y Tarifas en Ubicación 2", Actualizar(sEnc & Ini("TipoAct=T&T", "Archivo=tarifas.dat")))
        Assert.True(File.Exists(Path.Combine(sBase, "tt1", "tarifas.dat")))
        Assert.True(File.Exists(Path.Combine(sBase, "tt2", "tarifas.dat")))
    End Sub

    <Fact>
    Public Sub PasoEMA_RespaldaEnResp_AlResponderSi()
        ' The previous company file must end up as exactly one emp*.mde in inst\Resp, which Single
        ' enforces.
        Escribir(Path.Combine(sInst, "Empresas", "emp.mde"), "anterior")
        Escribir(Path.Combine(sAct, "emp.mde"), "nueva")
        Actualizar(sEnc & Ini("TipoAct=EMA", "NomEMS=Uno", "Archivo=emp.mde"))
        Assert.Equal("nueva", File.ReadAllText(Path.Combine(sInst, "Empresas", "emp.mde")))
        Assert.Equal("anterior", File.ReadAllText(Directory.GetFiles(Path.Combine(sInst, "Resp"), "emp*.mde").Single()))
    End Sub

    <Fact>
    Public Sub PasoEVP_GuardaVerAP()
        ' [nexp270] is the last section, so this appends Version to it. prog.ini has no
        ' [Opciones], so the result is expected as a new section at the end, as pfwIni_Guardar's
        ' last branch writes it.
        File.AppendAllText(sProgIni, Ini("Version=2.7"))
        Assert.EndsWith("ÉXITO.", Actualizar(sEnc & Ini("TipoAct=EVP")))
        Assert.Contains(Ini("[Opciones]", "VerAP=2.75"), Ini(File.ReadAllLines(sProgIni)))
    End Sub

    <Fact>
    Public Sub PasoCFD_VaALaCarpetaCFDDeLaCarpetaPadre()
        ' pfwPath_DirFuente turns sBase\ACExpress\NExpress\ into sBase\ACExpress\ by dropping the
        ' trailing "\" and cutting at the last "\". CFD is then placed under that folder.
        Escribir(sProgIni, Ini("[NExp270]", "Ubicacion=" & sBase & "\ACExpress\NExpress\"))
        Escribir(Path.Combine(sAct, "cfd.xslt"), "cfd")
        Actualizar(sEnc & Ini("TipoAct=CFD", "Archivo=cfd.xslt"))
        Assert.True(File.Exists(Path.Combine(sBase, "ACExpress", "CFD", "cfd.xslt")))
    End Sub

    <Fact>
    Public Sub PasoINI_CopiaSoloLosQueFaltan()
        Escribir(Path.Combine(sWin, "existe.ini"), "anterior")
        Escribir(Path.Combine(sAct, "existe.ini"), "nueva")
        Escribir(Path.Combine(sAct, "falta.ini"), "nueva")
        ' The second step lives in section [Act01]. INI steps copy into WinDir only the files that
        ' are not already there.
        Actualizar(sEnc & Ini("TipoAct=INI", "Archivo=existe.ini", "[Act01]", "TipoAct=INI", "Archivo=falta.ini"))
        Assert.Equal("anterior", File.ReadAllText(Path.Combine(sWin, "existe.ini")))
        Assert.Equal("nueva", File.ReadAllText(Path.Combine(sWin, "falta.ini")))
    End Sub

    <Fact>
    Public Sub Errores_TipoDesconocido_ArchivoFaltante_EInstalacionNoEncontrada()
        Assert.Contains("No se reconoce el tipo de actualización", Actualizar(sEnc & Ini("TipoAct=XYZ", "Archivo=a.dat")))
        Assert.Contains("NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR.", Actualizar(sEnc & Ini("TipoAct=CFD", "Archivo=falta.dat")))
        ' Without Ini_Ubic, AP_Reg or App, the install cannot be located. The failed update must
        ' not report success and must keep ACE_Act.ini.
        Dim sTexto As String = Actualizar(Ini("[Act]", "NomApp=NomiExpress", "TipoAct=Lib", "Archivo=a.dat"))
        Assert.Contains("No se puede localizar la instalación del programa: NomiExpress", sTexto)
        Assert.DoesNotContain("ÉXITO", sTexto)
        Assert.True(File.Exists(Path.Combine(sAct, "ACE_Act.ini")))
    End Sub

End Class
