<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ActualizaTests

    'Carpeta nueva para cada prueba
    Private Shared Function CarpetaNueva() As String
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "garvafen-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCarpeta)
        Return sCarpeta
    End Function

    <Fact>
    Public Sub Programa_AplicaPasoLib_YTerminaSolo()
        Dim sBase As String = CarpetaNueva()
        Dim sAct As String = Path.Combine(sBase, "act")
        Dim sInst As String = Path.Combine(sBase, "inst")
        Directory.CreateDirectory(sAct)
        Directory.CreateDirectory(Path.Combine(sBase, "win"))
        File.WriteAllText(Path.Combine(sBase, "prog.ini"), "[NExp270]" & vbCrLf & "Ubicacion=" & sInst & "\" & vbCrLf)
        File.WriteAllText(Path.Combine(sAct, "ACE_Act.ini"), "[Act]" & vbCrLf & "NomApp=NomiExpress" & vbCrLf &
            "Ini_Ubic=" & Path.Combine(sBase, "prog.ini") & vbCrLf & "Ini_Opc=NExp270" & vbCrLf &
            "TipoAct=Lib" & vbCrLf & "Archivo=tablas.dat" & vbCrLf)
        File.WriteAllText(Path.Combine(sAct, "tablas.dat"), "datos")

        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarvaFen.exe") & """")
        psi.UseShellExecute = False
        psi.WorkingDirectory = sAct
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("WinDir") = Path.Combine(sBase, "win")
        psi.EnvironmentVariables("SystemDrive") = sBase
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(90000), "el programa no terminó solo")
        End Using

        Assert.Equal("datos", File.ReadAllText(Path.Combine(sInst, "Lib", "tablas.dat")))
        Assert.False(File.Exists(Path.Combine(sAct, "ACE_Act.ini")))
    End Sub

End Class
