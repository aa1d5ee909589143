' Applies an update package described by the instruction file ACE_Act.ini. The Load handler finds
' that file and works out where the target program is installed, using registry keys, the
' program's configuration file, older versioned configuration files, or a default first-install
' folder. It then calls pfaActualizar once per numbered section (Act, Act01, Act02…) until a
' section has no TipoAct. Each section picks a destination folder from its update type and copies
' its listed files through subActArch. Form fields carry the install path, installation type,
' registry key and programs to launch. On success the instruction file is deleted, the queued
' programs start and Timer1 ends the process.
Imports Microsoft.Win32

Public Class frmActualiza
    ''' <summary>
    ''' Install folder of the program being updated. Subfolders such as "Lib\", "Resp\" and "Temp\"
    ''' are appended directly, so it is expected to end with a backslash.
    ''' </summary>
    Dim gsPathApp As String = ""
    ''' <summary>
    ''' Installation type read from the registry or the configuration file, defaulting to
    ''' "SERVIDOR". "RED" makes most update types skip their destination folder.
    ''' </summary>
    Dim sTipoInst As String = ""
    ''' <summary>
    ''' Folder where ACE_Act.ini was found. Every source file of the package is read from here, and
    ''' subActArch deletes each one after copying it.
    ''' </summary>
    Dim sUbicAct As String = ""
    ''' <summary>
    ''' Executable found while searching the older configuration files during a "T&amp;T" update.
    ''' Load launches it only when nothing was queued in sEjecutar.
    ''' </summary>
    Dim sUbicApp As String = ""
    ''' <summary>
    ''' True when the install data comes from a registry key in regKey rather than from an INI file.
    ''' Later reads of TipoSeguridad, Actualizacion and TabTarif depend on it.
    ''' </summary>
    Dim boRegistro As Boolean = False
    ''' <summary>
    ''' Checked by cmdSalir_Click and Timer1_Tick. The form can only close, or end on the timer,
    ''' after the update has finished or failed.
    ''' </summary>
    Dim boPermitirSalir As Boolean = False
    Dim regKey As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Programs to start after every section is processed. Slot 0 starts empty and is filled first,
    ''' and the array grows only when its last slot is already used.
    ''' </summary>
    Dim sEjecutar() As String

    ''' <summary>
    ''' Instruction file name. It is looked for in four folders in turn and deleted after a
    ''' successful run.
    ''' </summary>
    Const cArchivoIni As String = "ACE_Act.ini"

    'NEXPRESS (NE)
    Const cVerIni_NE As Integer = 2
    ''' <summary>
    ''' Versions at or above this value store their configuration in a ".ina" file instead of
    ''' ".ini". subVerifAct compares against it with a 0.01 tolerance. The other groups below follow
    ''' the same pattern.
    ''' </summary>
    Const cVerINA_NE As Double = 2.2
    Const cVerMax_NE As Double = 3.2
    ''' <summary>
    ''' Prefix that subVerifAct joins with the version times 100 to build names like "NExp210".
    ''' </summary>
    Const cProfGrupo_NE As String = "NExp"
    Const cSubKeyApp_NE As String = "NExpress_"

    'IMPUESTOS EXPRESS (IE)
    Const cVerIni_IE As Double = 1.5
    Const cVerINA_IE As Double = 1.7
    Const cVerMax_IE As Double = 2.1
    Const cProfGrupo_IE As String = "IExp"
    Const cSubKeyApp_IE As String = "IExpress_"

    'ASESOR EXPRESS (AE)
    Const cVerIni_AE As Integer = 1
    Const cVerINA_AE As Integer = 1
    Const cVerMax_AE As Double = 1.2
    Const cProfGrupo_AE As String = "AExp"
    Const cSubKeyApp_AE As String = "AExpress_"

    'FACTURACION EXPRESS (FE)
    Const cVerIni_FE As Integer = 1
    Const cVerINA_FE As Double = 1.1
    Const cVerMax_FE As Double = 1.2
    Const cProfGrupo_FE As String = "FExp"
    Const cSubKeyApp_FE As String = "FExpress_"

    'CARGA SAT EXPRESS (CSE)
    Const cVerIni_CSE As Integer = 1
    Const cVerINA_CSE As Double = 1.1
    Const cVerMax_CSE As Double = 1.3
    Const cProfGrupo_CSE As String = "CSExp"
    Const cSubKeyApp_CSE As String = "CSExp_"

    'EFACTURA EXPRESS (eFE)
    Const cVerIni_eFE As Integer = 1
    Const cVerINA_eFE As Integer = 1
    Const cVerMax_eFE As Double = 1.1
    Const cProfGrupo_eFE As String = "eFExp"
    Const cSubKeyApp_eFE As String = "eFExpress_"

    ''' <summary>
    ''' The steps run in order: locate the instruction file, resolve the install path, resolve the
    ''' installation type, run every Act section, then clean up and launch. Any failure jumps to
    ''' Errores, so sError is reassigned before each stage to describe whichever stage failed.
    ''' </summary>
    Private Sub frmActualiza_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Errores
        Dim sError As String = "Error al buscar el archivo para actualizar"
        sUbicAct = My.Computer.FileSystem.CurrentDirectory
        ' The checks below concatenate sUbicAct directly with the file name, while the fallback
        ' folders are built with a trailing backslash.
        pfwPath_DirVerif(sUbicAct)

        'Verificar que el archivo INI esté disponible
        If My.Computer.FileSystem.FileExists(sUbicAct & cArchivoIni) = False Then
            sUbicAct = My.Application.Info.DirectoryPath & "\"
            If My.Computer.FileSystem.FileExists(sUbicAct & cArchivoIni) = False Then
                sUbicAct = System.IO.Path.GetTempPath
                If My.Computer.FileSystem.FileExists(sUbicAct & cArchivoIni) = False Then
                    sUbicAct = System.Environment.GetEnvironmentVariable("WinDir") & "\Temp\"
                    If My.Computer.FileSystem.FileExists(sUbicAct & cArchivoIni) = False Then
                        ' Errores compares sError against this exact text to decide whether to end
                        ' the process, so both strings must stay identical.
                        sError = "No se puede localizar el archivo con las instrucciones para la actualización."
                        GoTo Errores
                    End If
                End If
            End If
        End If

        'Si estoy aquí es porque ya encontre el archivo necesario para realizar la actualización

        tx.Text = "Versión del actualizador: " & Format(My.Application.Info.Version.Major, "0") & "." & Format(My.Application.Info.Version.Minor, "00") & "." & Format(My.Application.Info.Version.Build, "00") & "." & Format(My.Application.Info.Version.MinorRevision, "00") & vbCrLf
        tx.Text &= "==================" & vbCrLf
        Me.Visible = True

        ReDim sEjecutar(0)

        Dim sApp As String
        Dim boCambioIni As Boolean
        Dim sIni As String
        Dim sSubKeyApp As String = ""
        Dim sVerIni As String = ""
        Dim sVerApp As String = ""
        sError = "Error al cargar los datos iniciales de la actualización"

        ' The Act section supplies the display name (NomApp), the program's configuration file
        ' (Ini_Ubic), the registry key and an older registry key (AP_Reg, AP_RegAnt), and the
        ' product name (App). subVerifAct and the first-install Select use App.
        sApp = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "NomApp", "")
        tx.Text &= "Actualizando : " & sApp
        Application.DoEvents()
        boCambioIni = False
        sIni = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "Ini_Ubic", "")

        sSubKeyApp = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "AP_Reg", "")
        sVerApp = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "AP_RegAnt", "")
        sVerIni = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "App", "")

        Dim sAct As String = ""
        ' The registry is used only when no configuration file is named and a registry key is.
        ' Otherwise the install path comes from the configuration file, unless Ini_Ubic is the
        ' special value "T&T".
        If sIni = "" And sSubKeyApp <> "" Then

            ' This message is prepared ahead of time so that a failure while opening or reading
            ' the registry reports that the installation could not be located.
            sError = "Solución al Problema: Descargue el archivo de INSTALACIÓN de " & UCase(sApp) & " con ese archivo se actualizará el programa desde versiones anteriores"
            sError = Replace(sError, " V ", " v ", 1, -1, CompareMethod.Text)
            sError = "No se puede localizar la instalación del programa: " & sApp & vbCrLf & vbCrLf & sError

            tx.Text &= "Buscando datos de la instalación desde el registro" & vbCrLf
            boRegistro = True
            ' Up to four keys are tried read-only: AP_Reg, then AP_Reg with SOFTWARE\ACExpress
            ' rewritten to SOFTWARE\Wow6432Node\ACExpress, then AP_RegAnt, then AP_RegAnt with the
            ' same rewrite. The first key that opens is kept in regKey.
            regKey = Registry.LocalMachine.OpenSubKey(sSubKeyApp, False)

            If regKey Is Nothing Then
                tx.Text &= "Buscando datos de la instalación desde el registro (2)" & vbCrLf
                sSubKeyApp = Replace(sSubKeyApp, "SOFTWARE\ACExpress", "SOFTWARE\Wow6432Node\ACExpress", 1, -1, CompareMethod.Text)
                regKey = Registry.LocalMachine.OpenSubKey(sSubKeyApp, False)
                If regKey Is Nothing Then
                    If Not String.IsNullOrEmpty(sVerApp) Then
                        tx.Text &= "Buscando datos de la instalación desde el registro (3)" & vbCrLf
                        regKey = Registry.LocalMachine.OpenSubKey(sVerApp, False)
                        If regKey Is Nothing Then
                            tx.Text &= "Buscando datos de la instalación desde el registro (4)" & vbCrLf
                            sVerApp = Replace(sVerApp, "SOFTWARE\ACExpress", "SOFTWARE\Wow6432Node\ACExpress", 1, -1, CompareMethod.Text)
                            regKey = Registry.LocalMachine.OpenSubKey(sVerApp, False)
                            If regKey Is Nothing Then
                                ' boRegistro is cleared only when every attempt fails, so later
                                ' code falls back to the INI-based paths.
                                boRegistro = False
                            End If
                        End If
                    End If
                End If

            End If

            sError = "Error al cargar los datos iniciales de la actualización desde el registro"
            If boRegistro Then
                gsPathApp = regKey.GetValue("Ubicacion")
            End If
        Else

            ' With "T&T", no configuration file is read here. gsPathApp stays empty and the later
            ' fallbacks apply. pfaActualizar treats "T&T" as having no configuration file.
            If sIni <> "T&T" Then
                sError = "Error al cargar los datos iniciales de la actualización desde el archivo de configuración"
                ' Ini_Opc names the section inside the program's configuration file that holds
                ' Ubicacion and TipoSeguridad.
                sAct = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "Ini_Opc", "")
                gsPathApp = pfwIni_Leer(sIni, sAct, "Ubicacion", "")

                ' In VB, comparing a string with Nothing is also true for "", so this runs
                ' whenever no location was read for section CSExp110. It retries the same file
                ' name with its extension changed to ".ini".
                If gsPathApp = Nothing And sAct = "CSExp110" Then
                    'Probar con otro archivo
                    sIni = pfw_Archivo_ExtCambia(sIni, ".ini")
                    gsPathApp = pfwIni_Leer(sIni, sAct, "Ubicacion", "")
                End If

            End If

        End If

        Dim sUbicTE As String = ""
        Dim dVerApp2 As Double
        ' When no install path is known yet, the numeric Version from the instruction file drives
        ' a backward search of older configuration files. A missing or non-numeric value becomes 0
        ' and skips the search.
        If gsPathApp = "" Then
            'No encontró el programa a revisar y si existe un archivo de configuración lo usará
            sVerApp = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "Version", "")
            If sVerApp <> "" And IsNumeric(sVerApp) Then
                dVerApp2 = CDbl(sVerApp)
            Else
                dVerApp2 = 0
            End If
            If sVerIni <> "" And dVerApp2 > 0 Then
                subVerifAct(sVerIni, dVerApp2)
            End If

        End If

        ' Opc_Inst = "Inst" marks a first installation. The path is built from the local drive
        ' root and a fixed folder per product name, and boCambioIni records that the configuration
        ' file must later be written with these values.
        If gsPathApp = "" Then
            'No encontró el programa a revisar verifica si es primera instalación
            sVerApp = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "Opc_Inst", "")
            If sVerApp = "Inst" Then
                sUbicTE = pfw_HDD_Local()
                Select Case sVerIni
                    Case "NomiExpress"
                        gsPathApp = sUbicTE & "ACExpress\NExpress\"
                    Case "Impuestos Express"
                        gsPathApp = sUbicTE & "ACExpress\IExpress\"
                    Case "eFacturas Express"
                        gsPathApp = sUbicTE & "ACExpress\eFE\"
                    Case "Facturacion Express"
                        gsPathApp = sUbicTE & "ACExpress\FExpress\"
                    Case "Asesor Express"
                        gsPathApp = sUbicTE & "ACExpress\AExpress\"
                    Case "ContaExpress"
                        gsPathApp = sUbicTE & "ACExpress\Contabilidad\"
                    Case Else
                        gsPathApp = ""
                End Select

                boCambioIni = True

            End If

        End If


        ' Reaching here with no path skips the whole update and falls through to Errores with
        ' Err.Number 0. The user then sees only the explanatory message, with no error number.
        If gsPathApp = "" Then
            sError = "Solución al Problema: Descargue el archivo de INSTALACIÓN de " & UCase(sApp) & " con ese archivo se actualizará el programa desde versiones anteriores"
            sError = Replace(sError, " V ", " v ", 1, -1, CompareMethod.Text)
            sError = "No se puede localizar la instalación del programa: " & sApp & vbCrLf & vbCrLf & sError
        Else
            If boRegistro Then
                sTipoInst = regKey.GetValue("TipoSeguridad")
            Else
                sTipoInst = pfwIni_Leer(sIni, sAct, "TipoSeguridad", "")
            End If
            ' A missing TipoSeguridad is treated as a server installation, so every update type
            ' writes to its normal folder.
            If String.IsNullOrEmpty(sTipoInst) Then
                sTipoInst = "SERVIDOR"
            End If

            If sTipoInst = "RED" Then
                tx.Text &= vbCrLf & "Actualizando librerías locales, EL SERVIDOR NO SE PUEDE ACTUALIZAR DESDE UNA TERMINAL." & vbCrLf & vbCrLf & "SERÁ NECESARIO QUE EJECUTE LA ACTUALIZACIÓN EN EL SERVIDOR." & vbCrLf
            End If

            Dim a As Long = 0
            Dim sProf As String
            Dim sTipoAct As String = ""


            ' The section names are "Act" for a = 0, then "Act01", "Act02"… ("Act12" for a = 12).
            ' The loop stops after the first section whose TipoAct is empty. A True result means
            ' pfaActualizar ran its error path, so the run stops without deleting the instruction
            ' file or launching anything.
            Do
                sProf = "Act" & IIf(a > 0, Format(a, "00"), "")
                If pfaActualizar(sTipoAct, sProf, sUbicAct & cArchivoIni, sIni, sAct) = True Then
                    boPermitirSalir = True
                    Exit Sub
                End If
                a += 1
            Loop While sTipoAct <> ""

            ' The instruction file is removed only after every section succeeded, so a failed run
            ' can be repeated with the same package.
            pfw_Archivo_Eliminar(sUbicAct & cArchivoIni)

            ' This applies only to first installations resolved without the registry. It writes
            ' the chosen folder and a MONOUSUARIO installation type into the program's
            ' configuration file so later runs find them there.
            If boCambioIni = True And boRegistro = False Then
                pfwIni_Guardar(sIni, sAct, "TipoSeguridad", "MONOUSUARIO", False)
                pfwIni_Guardar(sIni, sAct, "Ubicacion", gsPathApp, False)
                pfwIni_Guardar(sIni, "Base de Datos", "Ubicacion", gsPathApp, False)
            End If



            ' Programs queued by the sections take priority. When none were queued, the executable
            ' found during the Tables and Rates search is started instead, if there is one.
            If sEjecutar(0) = "" Then
                If sUbicApp <> "" Then
                    Shell(sUbicApp, AppWinStyle.NormalFocus)
                End If
            Else
                ' Every slot is visited, but empty ones are only listed and not run. The first
                ' entry gets an extra blank line in the log.
                For a = 0 To UBound(sEjecutar)
                    tx.Text = tx.Text & vbCrLf & IIf(a = 0, vbCrLf, "") & "Ejecutando : " & sEjecutar(a)
                    If sEjecutar(a) <> "" Then
                        Shell(sEjecutar(a), AppWinStyle.NormalNoFocus)
                    End If
                Next
            End If

            tx.Text = tx.Text & vbCrLf & vbCrLf & "ACTUALIZACIÓN REALIZADA CON ÉXITO."
            sEjecutar = Nothing

            tx.SelectedText = ""
            boPermitirSalir = True
            gsTexto = "CANCELAR"

            ' Enabling Timer1 ends the process on its next tick, because boPermitirSalir is
            ' already True.
            Timer1.Enabled = True
            Exit Sub
        End If

Errores:
        If Err.Number <> 0 Then
            sError &= vbCrLf & "Error # " & CStr(Err.Number) & "; " & Err.Description
        End If

        ' Error 58 is the VB runtime "File already exists" error.
        If Err.Number = 58 Then
            sError &= vbCrLf & vbCrLf & "DEBE DE CERRAR EL PROGRAMA PARA PODER ACTUALIZARLO."

        End If

        MsgBox(sError, MsgBoxStyle.Critical, "Actualización de Archivos")

        tx.Text = tx.Text & vbCrLf & vbCrLf & sError
        gsTexto = "CANCELAR"

        ' Only a missing instruction file ends the process immediately. For other errors the form
        ' stays open with the timer disabled, so the user reads the log and closes it with
        ' cmdSalir.
        If sError = "No se puede localizar el archivo con las instrucciones para la actualización." Then
            End
        End If

        boPermitirSalir = True

        Timer1.Enabled = False

    End Sub

    ''' <summary>
    ''' Closing is refused until the update has finished or failed. gsTexto is set to "CANCELAR" on
    ''' every click.
    ''' </summary>
    Private Sub cmdSalir_Click(sender As System.Object, e As System.EventArgs) Handles cmdSalir.Click
        On Error Resume Next
        If boPermitirSalir = True Then
            Me.Close()
        End If

        gsTexto = "CANCELAR"

    End Sub

    ''' <summary>
    ''' The arguments arrive shifted from Load's names: sAct receives the section name ("Act",
    ''' "Act01"…), sUbicIni the instruction file path, sArchivoIni the program's configuration file
    ''' and sProfApp its section. The result is False when the section was applied or skipped, and
    ''' when TipoAct is empty (which also ends Load's loop). It is True only after the Errores path
    ''' ran.
    ''' </summary>
    Private Function pfaActualizar(ByRef sTipoAct As String, ByVal sAct As String, ByVal sUbicIni As String, ByVal sArchivoIni As String, ByVal sProfApp As String) As Boolean
        On Error GoTo Errores

        Dim sUbic As String
        Dim sVer As String
        Dim sArch As String
        Dim sTitulo As String
        Dim sArchivos() As String = New String() {}
        Dim sError As String = "Error al cargar los datos iniciales de la actualización"
        ' sUbicDef starts as the install folder, and the first Select adjusts it per update type.
        ' An empty sUbicDef at the end of that Select means "skip this section without error".
        Dim sUbicDef As String = gsPathApp
        Dim sUbicTE As String = ""
        Dim dVerIni As Double
        Dim a As Long
        Dim iActAP As Integer
        Dim sProfPrograma As String
        pfaActualizar = True

        sTipoAct = pfwIni_Leer(sUbicIni, sAct, "TipoAct", "")
        If sTipoAct = "" Then
            pfaActualizar = False
            Exit Function
        End If


        sVer = pfwIni_Leer(sUbicIni, sAct, "VerAct", "")

        ' Types such as App, DLL, INI, CFD and CFDI keep a destination on "RED" installations. CFD
        ' and CFDI switch to a folder on the local drive. The remaining types blank sUbicDef, so
        ' terminals leave server files untouched.
        Select Case sTipoAct
            Case "App"
                'Actualización del programa
                sTitulo = "Actualización del sistema a la versión " & sVer
                sTitulo &= vbCrLf & "Fecha de la versión: " & pfwIni_Leer(sUbicIni, sAct, "VerFecha", "")
            Case "MDE"
                sUbic = pfwIni_Leer(sUbicIni, sAct, "Ubic", "")
                If sUbic <> "" Then
                    ' Ubic is appended only when it ends with a backslash. For example, "Datos\"
                    ' targets gsPathApp & "Datos\", while "Datos" leaves the install folder
                    ' unchanged.
                    If Mid(sUbic, Len(sUbic), 1) = "\" Then
                        sUbicDef = sUbicDef & sUbic
                    End If
                End If
                sTitulo = "Actualización del sistema"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "Man"
                sTitulo = "Actualización del manual del sistema"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "Lib"
                sTitulo = "Actualización de archivo de librerías"
                sUbicDef = sUbicDef & "Lib\"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "Lib2"
                sTitulo = "Actualización de archivo de librerías"
                sUbicDef = sUbicDef & "Resp\"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "LibACE"
                'Actualizar archivo ACEcal, etc.
                sTitulo = "Actualización de archivo de librerías"
                sUbicDef = pfwPath_DirFuente(gsPathApp)
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "TyT"
                'Actualización de Tablas y Tarifas
                sTitulo = "Actualización de Tablas y Tarifas"
                sUbicDef = ""
                ' For registry installs there is no configuration file to read TabTarif from, so
                ' the parent folder from pfwPath_DirFuente of the install path is used instead.
                If boRegistro = False Then
                    sUbicDef = pfwIni_Leer(sArchivoIni, "TabTarif", "Ubicacion", "")
                End If
                If sUbicDef = "" Then
                    sUbicDef = pfwPath_DirFuente(gsPathApp)
                End If
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If

            Case "T&T"
                'Actualización de Tablas y Tarifas
                sUbicDef = ""
                If sArchivoIni <> "" And sArchivoIni <> "T&T" Then
                    If boRegistro = False Then
                        sUbicDef = pfwIni_Leer(sArchivoIni, "TabTarif", "Ubicacion", "")
                    End If
                End If

                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If

                ' "= Nothing" is also true for "". This search runs when no Tables and Rates
                ' folder is known on a non-"RED" installation.
                If sUbicDef = Nothing And sTipoInst <> "RED" Then
                    sTitulo = ""
                    Dim b As Int32
                    ' The list is walked from index 22 down to 0, from the newest-looking names
                    ' back to the plain ".ini" ones. The first file with a non-empty TabTarif
                    ' Ubicacion wins, and b keeps its index through Exit For.
                    For b = 22 To 0 Step -1
                        Select Case b
                            Case 0
                                sTitulo = "IExpress.ini"
                            Case 1
                                sTitulo = "NExpress.ini"
                            Case 2
                                sTitulo = "NExp160.ini"
                            Case 3
                                sTitulo = "NExp170.ini"
                            Case 4
                                sTitulo = "NEas.ini"
                            Case 5
                                sTitulo = "NExp200.ini"
                            Case 6
                                sTitulo = "NExp210.ini"
                            Case 7
                                sTitulo = "IExp150.ini"
                            Case 8
                                sTitulo = "NExp215.ini"
                            Case 9
                                sTitulo = "IExp160.ini"
                            Case 10
                                sTitulo = "NExp220.ina"
                            Case 11
                                sTitulo = "NExp230.ina"
                            Case 12
                                sTitulo = "IExp170.ina"
                            Case 13
                                sTitulo = "AExp100.ina"
                            Case 14
                                sTitulo = "NExp240.ina"
                            Case 15
                                sTitulo = "IExp180.ina"
                            Case 16
                                sTitulo = "AExp110.ina"
                            Case 17
                                sTitulo = "NExp250.ina"
                            Case 18
                                sTitulo = "IExp190.ina"
                            Case 19
                                sTitulo = "NExp260.ina"
                            Case 20
                                sTitulo = "IExp200.ina"
                            Case 21
                                sTitulo = "NExp270.ina"
                            Case 22
                                sTitulo = "IExp210.ina"
                        End Select

                        sUbicDef = pfwIni_Leer(sTitulo, "TabTarif", "Ubicacion", "")
                        If sUbicDef <> Nothing Then
                            ' The last four characters are dropped to get the section name. For
                            ' example, "NExp270.ina" gives section "NExp270" and executable
                            ' "NExp270.exe" under that section's Ubicacion. It is kept only if the
                            ' file exists.
                            sProfPrograma = Mid(sTitulo, 1, Len(sTitulo) - 4)
                            sUbicApp = pfwIni_Leer(sTitulo, sProfPrograma, "Ubicacion", "")
                            If sUbicApp <> Nothing Then
                                sUbicApp = sUbicApp & sProfPrograma & ".exe"

                                If My.Computer.FileSystem.FileExists(sUbicApp) = False Then
                                    sUbicApp = ""
                                End If

                            End If
                            Exit For
                        End If

                    Next

                    ' If no file in the list had a location, the loop ends with b = -1 and the
                    ' update fails here.
                    If sUbicDef = "" Then
                        sError = "No se puede ubicar la carpeta de las tablas y tarifas"
                        GoTo Errores
                    End If

                    'Intentar con un archivo logra buscar la ubicación del otro
                    For a = b To 0 Step -1
                        Select Case a
                            Case 0
                                sTitulo = "IExpress.ini"
                            Case 1
                                sTitulo = "NExpress.ini"
                            Case 2
                                sTitulo = "NExp160.ini"
                            Case 3
                                sTitulo = "NExp170.ini"
                            Case 4
                                sTitulo = "NEas.ini"
                            Case 5
                                sTitulo = "NExp200.ini"
                            Case 6
                                sTitulo = "NExp210.ini"
                            Case 7
                                sTitulo = "IExp150.ini"
                            Case 8
                                sTitulo = "NExp215.ini"
                            Case 9
                                sTitulo = "IExp160.ini"
                            Case 10
                                sTitulo = "NExp220.ina"
                            Case 11
                                sTitulo = "NExp230.ina"
                            Case 12
                                sTitulo = "IExp170.ina"
                            Case 13
                                sTitulo = "AExp100.ina"
                            Case 14
                                sTitulo = "NExp240.ina"
                            Case 15
                                sTitulo = "IExp180.ina"
                            Case 16
                                sTitulo = "AExp110.ina"
                            Case 17
                                sTitulo = "NExp250.ina"
                            Case 18
                                sTitulo = "IExp190.ina"
                            Case 19
                                sTitulo = "NExp260.ina"
                            Case 20
                                sTitulo = "IExp200.ina"
                            Case 21
                                sTitulo = "NExp270.ina"
                            Case 22
                                sTitulo = "IExp210.ina"
                        End Select

                        sUbicTE = pfwIni_Leer(sTitulo, "TabTarif", "Ubicacion", "")
                        If sUbicTE <> "" And sUbicTE <> sUbicDef Then
                            Exit For
                        End If

                    Next

                    ' If the loop ended without a distinct location, sUbicTE is whatever index 0
                    ' returned. Clearing it when it equals sUbicDef avoids copying the file onto
                    ' itself.
                    If sUbicTE = sUbicDef Then
                        sUbicTE = ""
                    End If


                End If 'fin de if sUbicDef=Nothing and sTipoInst<>"RED"

                ' sTitulo was used as a scratch file name during the search, so the display title
                ' is restored here.
                sTitulo = "Actualización de Tablas y Tarifas"
            Case "EM"
                'Actualización de base de datos de la empresa
                sTitulo = "Actualización de base de datos de la empresa"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "EMS"
                'Actualización de base de datos de selección de empresas
                sTitulo = "Actualización de base de datos de selección de empresas"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "EMA"
                'Actualización de base de datos de empresa
                sTitulo = "Actualización de base de datos de empresa"
                sUbicDef = sUbicDef & "Empresas\"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "AppLib", "AppDLL"
                'Actualización del programa pero de las librerías
                sTitulo = "Actualización de archivos de librerías de la aplicación"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "TEMP"
                'Actualización de archivos de la carpeta temporal
                sTitulo = "Actualización de archivos temporales"
                sUbicDef = sUbicDef & "Temp\"
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If
            Case "EVS", "EVP"
                'Actualizar longitudes de archivo de entornos
                If boRegistro Then
                    sTitulo = ""
                Else
                    sTitulo = pfwIni_Leer(sArchivoIni, sProfApp, "Version", "")
                End If

                ' For "EVP", version 2.2 becomes 2.25 and is written as "2.25". For "EVS" it
                ' becomes 2.3 and is written as "2.3". The value goes to Opciones/VerAP in the
                ' configuration file, and no file is copied for either type.
                If sTitulo <> "" Then
                    dVerIni = CVDoble(sTitulo)
                    If sTipoAct = "EVP" Then
                        dVerIni = dVerIni + 0.05
                        pfwIni_Guardar(sArchivoIni, "Opciones", "VerAP", Format(dVerIni, "0.00"), False)
                    Else
                        dVerIni = dVerIni + 0.1
                        pfwIni_Guardar(sArchivoIni, "Opciones", "VerAP", Format(dVerIni, "0.0"), False)
                    End If
                End If

                sTitulo = ""
                If sTipoInst = "RED" Then
                    sUbicDef = ""
                End If

            Case "DLL"
                sTitulo = "Actualización de librerías"
                sUbicDef = System.Environment.GetEnvironmentVariable("WinDir") & "\"
            Case "CFD"
                sTitulo = "Actualización de archivos para la creación de las Facturas Electrónicas"
                If sTipoInst = "RED" Then
                    sUbicDef = pfw_HDD_Local() & "ACExpress\CFD\"
                Else
                    sUbicDef = pfwPath_DirFuente(sUbicDef) & "CFD\"
                End If
            Case "CFDI"
                sTitulo = "Actualización de archivos para la creación de las Facturas Electrónicas (CFDI)"
                If sTipoInst = "RED" Then
                    sUbicDef = pfw_HDD_Local() & "ACExpress\CFDIx64\"
                Else
                    sUbicDef = pfwPath_DirFuente(sUbicDef) & "CFDIx64\"
                End If

            Case "INI"
                sTitulo = "Archivo de configuración del programa"
                sUbicDef = System.Environment.GetEnvironmentVariable("WinDir") & "\"


            Case Else
                sError = "No se reconoce el tipo de actualización"
                GoTo Errores
        End Select

        ' An empty destination skips the section and returns False, so Load goes on to the next
        ' section.
        If sUbicDef = "" Then
            pfaActualizar = False
            Exit Function
        Else
            tx.Text = tx.Text & vbCrLf & sTitulo
        End If

        ' The destination folder is passed to pfwPath_DirVerif before any file is written into it.
        pfwPath_DirVerif(sUbicDef)

        sError = "Error al actualizar el archivo seleccionado. "

        sArch = pfwIni_Leer(sUbicIni, sAct, "Archivo", "")
        ' Archivo may list several files separated by "||". For example, "a.dll||b.exe" becomes
        ' two entries. Single-file types use only the first entry.
        sArchivos = Split(sArch, "||", -1, CompareMethod.Text)

        a = 0
        Select Case sTipoAct
            Case "App"
                'Actualizar el programa
                sTitulo = "Actualizando archivo de la aplicación"

                ' The package file must be in sUbicAct, otherwise the section fails.
                If My.Computer.FileSystem.FileExists(sUbicAct & sArchivos(a)) = False Then
                    sError = "NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR."
                    tx.Text = tx.Text & vbCrLf & sError
                    GoTo Errores
                End If

                Dim sVerAP2 As String = ""
                iActAP = -1

                'Si es LAN entonces buscar archivos en la carpeta del servidor y comparar versiones de los archivos
                If sTipoInst = "RED" Then
                    'Especificar la carpeta del servidor
                    sUbicDef = pfwIni_Leer(sUbicAct & cArchivoIni, "Act", "CarpetaDef", "")
                    If sUbicDef = "" Then
                        sTitulo = "No se puede localizar la carpeta predeterminada del sistema"
                    Else
                        sUbicDef = pfw_HDD_Local() & sUbicDef
                    End If
                End If

                If sUbicDef <> "" Then
                    ' A True result is treated as a failed verification and forces iActAP to -1.
                    ' That blocks the copy and shows sTitulo with the "newer version running"
                    ' note.
                    If pfw_Archivo_ActualizaInstal(sUbicDef & sArchivos(a), sUbicAct & sArchivos(a), iActAP, sTitulo) Then
                        iActAP = -1
                        sTitulo = sTitulo & vbCrLf & "No fue posible realizar la verificación de los archivos"
                    End If
                Else
                    sTitulo = "No se puede localizar la carpeta predeterminada del sistema"
                End If

                ' When the file check gives 0, the decision moves to the recorded update number
                ' (Actualizacion). sVer is compared with it as text, so "05" against "04" gives 1
                ' and the update proceeds, and only a lower sVer gives -1. Empty, "0" or "00"
                ' always proceed.
                If iActAP = 0 Then

                    'Actualizar a la versión anterior....siempre y cuando exista la versión
                    If boRegistro Then
                        sVerAP2 = regKey.GetValue("Actualizacion")
                    Else
                        sVerAP2 = pfwIni_Leer(sArchivoIni, sProfApp, "Actualizacion", "")
                    End If

                    If sVerAP2 <> "00" And sVerAP2 <> "" And sVerAP2 <> "0" Then
                        iActAP = sVer.CompareTo(sVerAP2)
                    Else
                        iActAP = 1

                    End If

                End If

                If iActAP <> -1 And sUbicDef <> "" Then
                    'Ejecutar el archivo......original
                    subActArch(sArchivos(a), sUbicDef)

                    ' This goes into slot 0, which Load runs after all sections finish.
                    sEjecutar(0) = sUbicDef & sArchivos(a)

                Else

                    tx.Text = tx.Text & vbCrLf & sTitulo & vbCrLf & "La versión actualmente en funcionamiento es mas reciente que la de la presente actualización."

                End If

            Case "Man", "AppLib", "DLL", "Lib", "Lib2", "AppDLL", "TEMP"

                For a = 0 To UBound(sArchivos)
                    iActAP = -1

                    ' Only EXE and DLL files are version-checked. Any other file keeps iActAP at
                    ' -1, which counts as "not equal to 0" and is always copied.
                    If UCase(Mid(sArchivos(a), Len(sArchivos(a)) - 2, 3)) = "EXE" Or UCase(Mid(sArchivos(a), Len(sArchivos(a)) - 2, 3)) = "DLL" Then
                        If pfw_Archivo_ActualizaInstal(sUbicDef & sArchivos(a), sUbicAct & sArchivos(a), iActAP, "") Then
                            iActAP = -1
                        End If
                    End If

                    ' ACEcalCore.dll is copied unconditionally, whatever the version check says.
                    If sArchivos(a) = "ACEcalCore.dll" Then
                        subActArch(sArchivos(a), sUbicDef)
                    Else

                        If iActAP <> 0 Then
                            subActArch(sArchivos(a), sUbicDef)

                            If UCase(Mid(sArchivos(a), Len(sArchivos(a)) - 2, 3)) = "EXE" Then
                                'Verificar si se tiene que ejecutar el archivo
                                sTitulo = UCase(Mid(pfwIni_Leer(sUbicIni, sAct, "Ejecutar", ""), 1, 1))

                                If sTitulo = "S" And My.Computer.FileSystem.FileExists(sUbicDef & sArchivos(a)) Then
                                    If sEjecutar(UBound(sEjecutar)) <> "" Then
                                        ReDim Preserve sEjecutar(UBound(sEjecutar) + 1)
                                    End If
                                    sEjecutar(UBound(sEjecutar)) = sUbicDef & sArchivos(a)
                                End If


                            End If

                            ' Copied DLLs are registered with regsvr32, except the two named ones.
                            If sTipoAct = "DLL" Or sTipoAct = "AppDLL" Then
                                If sArchivos(a) <> "ACEcalCore.dll" And sArchivos(a) <> "ACE1.dll" Then
                                    'Ejecutar el archivo para el registro de la DLL
                                    sTitulo = "regsvr32 """ & sUbicDef & sArchivos(a) & """"

                                    Shell(sTitulo, AppWinStyle.NormalFocus)
                                End If
                            End If

                        End If

                    End If

                Next

            Case "T&T", "TyT"
                If My.Computer.FileSystem.FileExists(sUbicAct & sArchivos(a)) = False Then
                    sError = "NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR."
                    tx.Text = tx.Text & vbCrLf & sError
                    GoTo Errores
                End If

                'Proceso de actualización normal, tambien se debe de actualizar al UBIC2 si se existe....solamente para instalacion LOCAL
                subActArch(sArchivos(a), sUbicDef)
                ' sUbicTE is set only by the "T&T" search in this call. For "TyT" it is always
                ' empty and only one copy is made.
                If sUbicTE <> "" Then
                    pfwPath_DirVerif(sUbicTE)
                    FileCopy(sUbicDef & sArchivos(a), sUbicTE & sArchivos(a))
                    sTitulo = "Actualización de Tablas y Tarifas en Ubicación 2"
                    tx.Text = tx.Text & vbCrLf & sTitulo
                End If

            Case "EMA", "EM", "EMS"
                'Actualización de las base de datos de la empresa
                If My.Computer.FileSystem.FileExists(sUbicAct & sArchivos(a)) = False Then
                    sError = "NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR."
                    tx.Text = tx.Text & vbCrLf & sError
                    GoTo Errores
                End If


                sTitulo = "OK"
                'Si el archivo a actualizar existe...realizar el resguardo....
                If My.Computer.FileSystem.FileExists(sUbicDef & sArchivos(a)) Then
                    Select Case sTipoAct
                        Case "EM"
                            sTitulo = "¿ Desea actualizar el archivo de la base de datos del programa ?"
                        Case "EMS"
                            sTitulo = "¿ Desea actualizar el archivo de la selección de empresas del programa ?"
                        Case "EMA"
                            sTitulo = pfwIni_Leer(sUbicIni, sAct, "NomEMS", "")
                            sTitulo = "¿ Desea actualizar el archivo de la empresa : " & sTitulo & " ?"
                    End Select

                    If MsgBox(sTitulo, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Actualización de Empresas") = MsgBoxResult.Yes Then
                        'Establecer la ubicación en la carpeta Resp.....
                        sTitulo = gsPathApp & "Resp"
                        pfwPath_DirVerif(sTitulo)

                        'Intentar mover el archivo actual a la carpeta Resp
                        If My.Computer.FileSystem.FileExists(sUbicDef & sArchivos(a)) Then
                            sTitulo = sTitulo & Mid(sArchivos(a), 1, Len(sArchivos(a)) - 4) & Format(Now(), "yyyyMMddHHmmss") & ".mde"
                            System.IO.File.Move(sUbicDef & sArchivos(a), sTitulo)

                        End If
                        'Verificar que el archivo ya no exista
                        sTitulo = "OK"
                        ' If the old file is still present after the move, the user must agree
                        ' before subActArch deletes and overwrites it. Any answer other than Yes
                        ' sets "NO" and skips the copy.
                        If My.Computer.FileSystem.FileExists(sUbicDef & sArchivos(a)) Then
                            If MsgBox("No ha sido posible respaldar el archivo de la base de datos." & vbCrLf & "¿ Desea eliminar el archivo permanentemente ?", MsgBoxStyle.Critical, "Actualización de Empresas") <> MsgBoxResult.Yes Then
                                sTitulo = "NO"
                            End If
                        End If
                    End If

                End If

                If sTitulo = "OK" Then
                    subActArch(sArchivos(a), sUbicDef)
                End If

            Case "EVS", "EVP"
                sError = "No se reconoce el tipo de actualización"
            Case "CFD", "CFDI", "MDE"
                'Actualizar los archivos de la base de datos del programa....copiar toda la carpeta a la ubicación y ejecutar el archivo de actualización
                If My.Computer.FileSystem.FileExists(sUbicAct & sArchivos(a)) = False Then
                    sError = "NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR."
                    tx.Text = tx.Text & vbCrLf & sError
                    GoTo Errores
                End If

                'Actualización de archivos CFD
                subActArch(sArchivos(a), sUbicDef)

            Case "INI", "LibACE"
                If My.Computer.FileSystem.FileExists(sUbicAct & sArchivos(a)) = False Then
                    sError = "NO SE PUEDE LOCALIZAR EL ARCHIVO A ACTUALIZAR."
                    tx.Text = tx.Text & vbCrLf & sError
                    GoTo Errores
                End If

                ' INI and LibACE files are only added when missing and never replace an existing
                ' file.
                If My.Computer.FileSystem.FileExists(sUbicDef & sArchivos(a)) = False Then
                    subActArch(sArchivos(a), sUbicDef)
                End If

            Case Else
                sError = "No se reconoce el tipo de actualización"
                GoTo Errores
        End Select

        sArchivos = Nothing
        pfaActualizar = False
        Exit Function

Errores:

        If Err.Number <> 0 Then
            sError &= vbCrLf & "Error # " & CStr(Err.Number) & "; " & Err.Description

        End If
        ' VB runtime errors 58 (file already exists) and 70 (permission denied) usually mean the
        ' target is locked, so the user is told to close the program and lb1 is shown.
        If Err.Number = 58 Or Err.Number = 70 Then
            sError &= vbCrLf & vbCrLf & "DEBE DE CERRAR EL PROGRAMA PARA PODER ACTUALIZARLO."
            lb1.Visible = True
            Me.Refresh()

        End If

        tx.Text = tx.Text & vbCrLf & vbCrLf & sError

        ' Error 75 (path/file access error) offers to copy the package file into a "Temp\"
        ' subfolder of the destination instead. Failures in that attempt are ignored because of On
        ' Error Resume Next.
        If Err.Number = 75 Then
            If MsgBox(sError & vbCrLf & "No se puede tener acceso al archivo. ¿ Desea copiar el archivo a una carpeta temporal ?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, "Actualización de Archivos") = MsgBoxResult.Yes Then
                'Copiar los archivos a una carpeta TEMP.....
                On Error Resume Next
                sTitulo = sUbicDef & "Temp\"

                pfwPath_DirVerif(sTitulo)
                pfw_Archivo_Eliminar(sTitulo & sArchivos(a))
                FileCopy(sUbicAct & sArchivos(a), sTitulo & sArchivos(a))

            End If

        Else
            MsgBox(sError, MsgBoxStyle.Critical, "Actualización de Archivos")
        End If

        gsTexto = "CANCELAR"

    End Function

    ''' <summary>
    ''' The source is always sUbicAct plus the file name, and nothing happens if it is missing.
    ''' Because the source is deleted at the end, a file that a later section names again is not
    ''' copied a second time.
    ''' </summary>
    Private Sub subActArch(ByVal sArchivo As String, ByVal sUbicacion As String)
        If My.Computer.FileSystem.FileExists(sUbicAct & sArchivo) = True Then
            ' These three 64-bit packaged files are installed under their plain names. For
            ' example, "PdfSharpx64.dll" replaces "PdfSharp.dll" at the destination.
            If sArchivo = "ChilkatDotNet4x64.dll" Then
                tx.Text &= vbCrLf & "Actualizando archivo: " & sUbicacion & "ChilkatDotNet4.dll"
                pfw_Archivo_Eliminar(sUbicacion & "ChilkatDotNet4.dll")

                FileCopy(sUbicAct & sArchivo, sUbicacion & "ChilkatDotNet4.dll")

            ElseIf sArchivo = "PdfSharpx64.dll" Then
                tx.Text &= vbCrLf & "Actualizando archivo: " & sUbicacion & "PdfSharp.dll"
                pfw_Archivo_Eliminar(sUbicacion & "PdfSharp.dll")

                FileCopy(sUbicAct & sArchivo, sUbicacion & "PdfSharp.dll")
            ElseIf sArchivo = "Newtonsoft.Jsonx64.dll" Then
                tx.Text &= vbCrLf & "Actualizando archivo: " & sUbicacion & "Newtonsoft.Json.dll"
                pfw_Archivo_Eliminar(sUbicacion & "Newtonsoft.Json.dll")

                FileCopy(sUbicAct & sArchivo, sUbicacion & "Newtonsoft.Json.dll")
            Else
                tx.Text &= vbCrLf & "Actualizando archivo: " & sUbicacion & sArchivo

                'Eliminar el archivo....excepto cuando sea la ubicación del servidor
                pfw_Archivo_Eliminar(sUbicacion & sArchivo)
                ' Outside "RED" the copy is always attempted, and a locked target raises an error
                ' into the caller's Errores block. On "RED", a target that survived the delete is
                ' left alone and only reported.
                If sTipoInst <> "RED" Or My.Computer.FileSystem.FileExists(sUbicacion & sArchivo) = False Then
                    'Sino el archivo actual ya no existe copiar el archivo a actualizar
                    FileCopy(sUbicAct & sArchivo, sUbicacion & sArchivo)
                Else
                    'no ha sido posible actualizar el archivo de la aplicación (DLL y/o EXE)
                    tx.Text &= vbCrLf & vbCrLf & "No ha sido posible eliminar el archivo actual"
                End If
            End If

            pfw_Archivo_Eliminar(sUbicAct & sArchivo)
        End If
    End Sub

    ''' <summary>
    ''' This walks backward from one step below dVersion to the product's first version, 0.1 at a
    ''' time, and stops at the first configuration file with a Ubicacion. That value becomes
    ''' gsPathApp. Unknown product names leave gsPathApp unchanged.
    ''' </summary>
    Private Sub subVerifAct(sApp As String, dVersion As Double)
        Dim sProf As String
        Dim sProfIni As String

        Dim dVerIni, dVerINA, dVerAct As Double
        Dim sProfGrupo As String

        Select Case sApp
            Case "NomiExpress"
                dVerIni = cVerIni_NE
                dVerINA = cVerINA_NE
                sProfGrupo = cProfGrupo_NE
            Case "Impuestos Express"
                dVerIni = cVerIni_IE
                dVerINA = cVerINA_IE
                sProfGrupo = cProfGrupo_IE
            Case "Asesor Express"
                dVerIni = cVerIni_AE
                dVerINA = cVerINA_AE
                sProfGrupo = cProfGrupo_AE
            Case "eFacturas Express"
                dVerIni = cVerIni_eFE
                dVerINA = cVerINA_eFE
                sProfGrupo = cProfGrupo_eFE
            Case "Facturacion Express"
                dVerIni = cVerIni_FE
                dVerINA = cVerINA_FE
                sProfGrupo = cProfGrupo_FE
            Case "CargaSAT Express"
                dVerIni = cVerIni_CSE
                dVerINA = cVerINA_CSE
                sProfGrupo = cProfGrupo_CSE
            Case Else
                Exit Sub
        End Select

        ' For NomiExpress with dVersion 2.5, the steps are 2.4, 2.3…2.0. 2.4 gives section
        ' "NExp240" in "NExp240.ina", and 2.1 gives "NExp210" in "NExp210.ini". The -0.01
        ' tolerance keeps 2.2 on ".ina" despite rounding drift from repeated subtraction.
        For dVerAct = dVersion - 0.1 To dVerIni Step -0.1
            sProf = sProfGrupo & Format(dVerAct * 100, "000")

            If dVerAct - dVerINA > -0.01 Then
                sProfIni = sProf & ".ina"
            Else
                sProfIni = sProf & ".ini"
            End If

            gsPathApp = pfwIni_Leer(sProfIni, sProf, "Ubicacion", "")
            If gsPathApp <> "" Then
                Exit Sub
            End If

        Next

    End Sub

    ''' <summary>
    ''' This ends the process once Load has finished successfully. Load enables the timer only on
    ''' success.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If boPermitirSalir = True Then
            End
        End If
    End Sub

End Class
