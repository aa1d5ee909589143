Module modFunciones

    Public gsTexto As String = ""

    'Termina la ruta con "\" y crea la carpeta si no existe
    Public Sub pfwPath_DirVerif(ByRef sPath As String)
        If Right(sPath, 1) <> "\" Then
            sPath &= "\"
        End If
        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
    End Sub

    'Carpeta que contiene la carpeta indicada: C:\ACExpress\NExpress\ -> C:\ACExpress\
    Public Function pfwPath_DirFuente(ByVal sPath As String) As String
        Dim a As Integer
        If Right(sPath, 1) = "\" Or Right(sPath, 1) = "/" Then
            sPath = Left(sPath, Len(sPath) - 1)
        End If
        a = Math.Max(InStrRev(sPath, "\"), InStrRev(sPath, "/"))
        Return Left(sPath, a - 1) & "\"
    End Function

    'Raíz de la unidad local del sistema (C:\)
    Public Function pfw_HDD_Local() As String
        Return System.Environment.GetEnvironmentVariable("SystemDrive") & "\"
    End Function

    Public Function pfw_Archivo_ExtCambia(ByVal sArchivo As String, ByVal sExt As String) As String
        Return System.IO.Path.ChangeExtension(sArchivo, sExt)
    End Function

    'Elimina el archivo si existe; si no se puede eliminar, el archivo se queda
    Public Sub pfw_Archivo_Eliminar(ByVal sArchivo As String)
        On Error Resume Next
        If My.Computer.FileSystem.FileExists(sArchivo) Then
            My.Computer.FileSystem.DeleteFile(sArchivo)
        End If
    End Sub

    'Compara la versión del archivo de la actualización con la del archivo instalado.
    'iActAP: 1 la actualización es más reciente o no hay archivo instalado, 0 iguales, -1 la instalada es más reciente.
    'Regresa True cuando no es posible leer alguna de las versiones.
    Public Function pfw_Archivo_ActualizaInstal(ByVal sArchivoInst As String, ByVal sArchivoAct As String, ByRef iActAP As Integer, ByRef sTitulo As String) As Boolean
        On Error GoTo Errores
        Dim vInst, vAct As Version

        If My.Computer.FileSystem.FileExists(sArchivoInst) = False Then
            iActAP = 1
            Return False
        End If
        vAct = pfw_Archivo_Version(sArchivoAct)
        vInst = pfw_Archivo_Version(sArchivoInst)

        iActAP = Math.Sign(vAct.CompareTo(vInst))
        sTitulo = "Versión instalada: " & vInst.ToString & "; versión de la actualización: " & vAct.ToString
        Return False
Errores:
        Return True
    End Function

    Private Function pfw_Archivo_Version(ByVal sArchivo As String) As Version
        Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.IO.Path.GetFullPath(sArchivo))
        If String.IsNullOrEmpty(fv.FileVersion) Then
            Err.Raise(5, , "No se puede leer la versión del archivo: " & sArchivo)
        End If
        Return New Version(fv.FileMajorPart, fv.FileMinorPart, fv.FileBuildPart, fv.FilePrivatePart)
    End Function

    Public Function CVDoble(ByVal sValor As String) As Double
        Return Val(sValor)
    End Function

    'Archivo INI: un nombre sin carpeta se busca en la carpeta de Windows
    Private Function pfwIni_Ruta(ByVal sArchivo As String) As String
        If InStr(sArchivo, "\") = 0 And InStr(sArchivo, "/") = 0 Then
            sArchivo = System.Environment.GetEnvironmentVariable("WinDir") & "\" & sArchivo
        End If
        Return sArchivo
    End Function

    'Líneas del archivo INI; ninguna si no existe
    Private Function pfwIni_Lineas(ByVal sArchivo As String) As List(Of String)
        pfwIni_Lineas = New List(Of String)
        If My.Computer.FileSystem.FileExists(sArchivo) Then
            pfwIni_Lineas.AddRange(System.IO.File.ReadAllLines(sArchivo, System.Text.Encoding.Default))
        End If
    End Function

    'Línea de la sección (iSeccion) y de la clave (iClave) dentro de ella; -1 si no existen
    Private Sub pfwIni_Buscar(ByVal sLineas As List(Of String), ByVal sSeccion As String, ByVal sClave As String, ByRef iSeccion As Integer, ByRef iClave As Integer, ByRef iFin As Integer)
        Dim a As Integer
        Dim sLinea As String
        iSeccion = -1
        iClave = -1
        iFin = sLineas.Count
        For a = 0 To sLineas.Count - 1
            sLinea = Trim(sLineas(a))
            If Left(sLinea, 1) = "[" And Right(sLinea, 1) = "]" Then
                If iSeccion >= 0 Then
                    iFin = a
                    Exit For
                End If
                If String.Compare(Trim(Mid(sLinea, 2, Len(sLinea) - 2)), sSeccion, True) = 0 Then
                    iSeccion = a
                End If
            ElseIf iSeccion >= 0 And iClave < 0 And InStr(sLinea, "=") > 0 Then
                If String.Compare(Trim(Left(sLinea, InStr(sLinea, "=") - 1)), sClave, True) = 0 Then
                    iClave = a
                End If
            End If
        Next
    End Sub

    Public Function pfwIni_Leer(ByVal sArchivo As String, ByVal sSeccion As String, ByVal sClave As String, ByVal sDefault As String) As String
        Dim sLineas As List(Of String)
        Dim iSeccion, iClave, iFin As Integer
        If sArchivo = "" Or sSeccion = "" Or sClave = "" Then
            Return sDefault
        End If

        sLineas = pfwIni_Lineas(pfwIni_Ruta(sArchivo))
        pfwIni_Buscar(sLineas, sSeccion, sClave, iSeccion, iClave, iFin)
        If iClave < 0 Then
            Return sDefault
        End If
        Return Trim(Mid(sLineas(iClave), InStr(sLineas(iClave), "=") + 1))
    End Function

    Public Sub pfwIni_Guardar(ByVal sArchivo As String, ByVal sSeccion As String, ByVal sClave As String, ByVal sValor As String, ByVal bo As Boolean)
        Dim sLineas As List(Of String)
        Dim iSeccion, iClave, iFin As Integer
        If sArchivo = "" Then
            Exit Sub
        End If
        sArchivo = pfwIni_Ruta(sArchivo)
        sLineas = pfwIni_Lineas(sArchivo)

        pfwIni_Buscar(sLineas, sSeccion, sClave, iSeccion, iClave, iFin)
        If iClave >= 0 Then
            sLineas(iClave) = sClave & "=" & sValor
        ElseIf iSeccion >= 0 Then
            Do While iFin - 1 > iSeccion And Trim(sLineas(iFin - 1)) = ""
                iFin -= 1
            Loop
            sLineas.Insert(iFin, sClave & "=" & sValor)
        Else
            sLineas.Add("[" & sSeccion & "]")
            sLineas.Add(sClave & "=" & sValor)
        End If
        System.IO.File.WriteAllBytes(sArchivo, System.Text.Encoding.Default.GetBytes(String.Join(vbCrLf, sLineas) & vbCrLf))
    End Sub

End Module
