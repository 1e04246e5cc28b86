''' <summary>
''' Splits a file of command lines by the table each line names, appending each matching line to an
''' outbox file named from fixed character positions of the input name; a line naming several tables
''' goes to each.
''' </summary>
Public Class Distribuye

    Public Function DistribuyeMovimiento(ByVal strArchivo As String)

        Dim File As New System.IO.StreamReader(strArchivo)
        Dim strComando As String
        strComando = File.ReadLine()
        Dim strDestinoCT As String
        Dim strDestinoDT As String
        Dim strDestinoGS As String
        Try
            ' Reading ends at end of file or at the first empty line, as VB treats Nothing as an
            ' empty string.
            While (strComando <> Nothing)
                If strComando.ToUpper.Contains("R_CABTRASPASOS") Then
                    ' Characters 15 to 17 of the input name pick the subfolder and characters 5 to
                    ' 7 follow the prefix, so the name needs at least 17 characters.
                    strDestinoCT = "..\BandejaDeSalida\" & strArchivo.Substring(14, 3) & "\" & "CT" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraArchivo(strArchivo, strComando, strDestinoCT)
                End If

                If strComando.ToUpper.Contains("R_DETTRASPASOS") Then
                    strDestinoDT = "..\BandejaDeSalida\" & strArchivo.Substring(14, 3) & "\" & "DT" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraArchivo(strArchivo, strComando, strDestinoDT)
                End If
                If strComando.ToUpper.Contains("R_TARJETASPROPIAS") Then
                    strDestinoGS = "..\BandejaDeSalida\" & "GS" & strArchivo.Substring(4, 3) & strArchivo
                    GeneraArchivo(strArchivo, strComando, strDestinoGS)
                End If
                strComando = File.ReadLine()
            End While
        Finally
            File.Close()
        End Try

        Return 1
    End Function

    Private Sub GeneraArchivo(ByVal strFile As String, ByVal strCommand As String, ByVal strDestino As String)
        ' Named after the input, the temporary file is overwritten on each call.
        Dim arch As New System.IO.StreamWriter(strFile & ".Tmp")
        ' A later line for the same destination joins the lines already there.
        If System.IO.File.Exists(strDestino) Then arch.Write(System.IO.File.ReadAllText(strDestino))
        arch.WriteLine(strCommand)
        arch.Close()
        ' File.Move does not overwrite, so the old destination goes first.
        If System.IO.File.Exists(strDestino) Then System.IO.File.Delete(strDestino)
        ' The file is written relative to the current directory.
        System.IO.File.Move(System.IO.Directory.GetCurrentDirectory() & "\" & strFile & ".Tmp", strDestino)
    End Sub

End Class
