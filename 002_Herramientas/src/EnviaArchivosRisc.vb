''' <summary>
''' Uploads each .Risc file waiting in Pendientes to the WSRiscCorp service and files it under
''' Enviados by creation year and month. The Prueba.Con file marks that the last upload succeeded:
''' it is written after each accepted file and deleted on the first failure, which also stops the
''' batch and makes later calls return False unless forced. Returns False when the flag is absent
''' without forcing or the folder cannot be listed, and 0 otherwise.
''' </summary>
Public Class EnviaArchivosRisc

    Public Function Enviar(ByVal strRutaBase As String, ByRef boolForzar As Boolean)
        If System.IO.File.Exists(strRutaBase + "\Pendientes\Prueba.Con") = False Then
            If boolForzar = False Then
                Return False
            End If
        End If
        Dim strRutaPend As String = strRutaBase + "\Pendientes"
        Dim arrArchivos() As String
        Try
            arrArchivos = IO.Directory.GetFiles(strRutaPend, "*.Risc")
        Catch ex As Exception
            Return False
        End Try

        Dim objRisc As New WSRiscCorp.Service1
        For Each strFile As String In arrArchivos
            Dim strNameFile As String = IO.Path.GetFileName(strFile)
            If strNameFile.ToUpper.Contains(".RISC") = False Then
                GoTo saltar
            End If
            Dim datCreacion As DateTime = IO.File.GetCreationTime(strFile)
            Dim strAnio As String = datCreacion.Year.ToString.Trim
            ' Month folders get two digits, so month 3 becomes 03.
            Dim strMes As String = datCreacion.Month.ToString.Trim.PadLeft(2, "0")
            Dim strRutaDestino As String = strRutaBase + "\Enviados\" & strAnio & "\" & strMes

            If IO.Directory.Exists(strRutaBase + "\Enviados\") = False Then
                IO.Directory.CreateDirectory(strRutaBase + "\Enviados\")
            End If
            If IO.Directory.Exists(strRutaBase + "\Enviados\" + strAnio + "\") = False Then
                IO.Directory.CreateDirectory(strRutaBase + "\Enviados\" + strAnio + "\")
            End If
            If IO.Directory.Exists(strRutaDestino + "\") = False Then
                IO.Directory.CreateDirectory(strRutaDestino + "\")
            End If

            Dim file() As Byte = IO.File.ReadAllBytes(strFile)
            Dim intBandera As Integer = 0
            Try
                intBandera = objRisc.RecibeArchivo(file, strNameFile)
            Catch exw As Exception
            End Try
            ' A thrown call leaves intBandera at 0, so it counts as a rejection like any result at
            ' or below zero.
            If intBandera <= 0 Then

                If System.IO.File.Exists(strRutaBase + "\Pendientes\Prueba.Con") = True Then
                    System.IO.File.Delete(strRutaBase + "\Pendientes\Prueba.Con")
                End If
                ' The files not yet sent stay in Pendientes for a later forced call.
                Exit For
            End If
            If System.IO.File.Exists(strRutaBase + "\Pendientes\Prueba.Con") = False Then
                System.IO.File.WriteAllText(strRutaBase + "\Pendientes\Prueba.Con", "Archivo Bandera")
            End If

            IO.File.Move(strFile, strRutaDestino + "\" + strNameFile)
saltar:
        Next
        Return 0
    End Function


End Class
