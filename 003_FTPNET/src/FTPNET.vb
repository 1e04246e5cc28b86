' Moves files between the local machine and remote URLs: it uploads a local file, renames a remote
' file over FTP, checks whether a name appears in an FTP folder listing, lists that folder into a
' table, and downloads a file only when the local target is absent. No state is shared between
' calls, so they can run in any order. The FTP methods each build a new request from a full URL
' plus the given user and password.
Imports System.Net
Imports System.IO

Public Class FTPNET

    Public Function Descargar_Archivo(ByVal Path_Origen As String, ByVal Url As String) As Boolean
        ' With Resume Next, a failed upload of Path_Origen to Url sets Err instead of throwing,
        ' and the Err.Number check below turns that into the Boolean result.
        On Error Resume Next
        My.Computer.Network.UploadFile(Path_Origen, Url)
        If Err.Number = 0 Then
            Descargar_Archivo = True
        Else
            Descargar_Archivo = False
        End If
        Err.Clear()
    End Function

    'Rename Sucursal a Oficinas e Tienda
    Public Function RenombraSucursalaOficinas(ByVal stractualnombre As String, ByVal strnuevoNombre As String, ByVal user As String, ByVal pass As String) As Boolean

        Try

            Dim ftpfile As FtpWebRequest = DirectCast(WebRequest.Create(stractualnombre), FtpWebRequest)
            Dim networkCredential As NetworkCredential = New NetworkCredential(user, pass)
            ' GetResponse below sends the rename. An error reply from the server throws, which the
            ' Catch turns into False.
            ftpfile.Method = "RENAME"
            ftpfile.RenameTo = strnuevoNombre
            ftpfile.UseBinary = True
            ftpfile.Credentials = networkCredential

            Dim response As FtpWebResponse = DirectCast(ftpfile.GetResponse(), FtpWebResponse)
            Dim responseStream As IO.Stream = response.GetResponseStream()
            responseStream.Close()
            response.Close()
            Return True
        Catch ex As Exception

            Return False

        End Try
    End Function


    ''validamos los archivos del ftp si existen
    Public Function ValidaDirectorioFTP(ByVal dir As String, ByVal directorio As String, ByVal user As String, ByVal pass As String) As Boolean
        Dim validaarch As String = ""
        Dim ValidaExiste As String = "0"
        Try
            Dim ftp As FtpWebRequest = DirectCast(WebRequest.Create(dir), FtpWebRequest)
            Dim networkCredential As NetworkCredential = New NetworkCredential(user, pass)
            ftp.Credentials = networkCredential
            ' NLST asks the server for bare names, one per line, which the loop reads until
            ' ReadLine returns Nothing.
            ftp.Method = "NLST"
            Dim sr As New StreamReader(ftp.GetResponse.GetResponseStream())
            validaarch = sr.ReadLine()

            Do Until (validaarch Is Nothing)


                ' Both sides are trimmed but the match is case-sensitive, so " Tienda" matches
                ' "Tienda" but "tienda" does not. The loop still reads the rest of the listing
                ' after a match.
                If (validaarch.Trim() = directorio.Trim()) Then
                    ValidaExiste = "1"
                Else

                End If
                validaarch = sr.ReadLine()

            Loop
            sr.Close()
            If (ValidaExiste = "1") Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False

        End Try
    End Function


    ''obtenemos los archivos del ftp si existen
    ' A failed listing is not caught: it goes on to the caller, so it is never taken for an empty
    ' or whole folder.
    Public Function ObtieneArchivosCarpetasFTP(ByVal dir As String, ByVal user As String, ByVal pass As String) As DataTable
        Dim validaarch As String = ""
        Dim ValidaExiste As String = "0"
        Dim Dtftp As New DataTable
        Dtftp.Columns.Add("Archivo", GetType(String))
        Dtftp.Columns.Add("Estatus", GetType(String))
        Dim ftp As FtpWebRequest = DirectCast(WebRequest.Create(dir), FtpWebRequest)
        Dim networkCredential As NetworkCredential = New NetworkCredential(user, pass)
        ftp.Credentials = networkCredential
        ftp.Method = "NLST"
        Dim sr As New StreamReader(ftp.GetResponse.GetResponseStream())
        validaarch = sr.ReadLine()

        Do Until (validaarch Is Nothing)

            ' The integer 0 is stored as the string "0" in the Estatus column.
            Dtftp.Rows.Add(validaarch.Trim(), 0)
            validaarch = sr.ReadLine()

        Loop
        sr.Close()

        Return Dtftp
    End Function

    Public Function CopiaOficinasAtienda(ByVal Url As String, ByVal Path_Destino As String) As Boolean
        ''descargamos los archivios del ftp 
        Dim Resultado As Boolean = False
        ' In VB, = Nothing on a string is also true for "", so an empty Url or Path_Destino
        ' returns False too.
        If (Url = Nothing Or Path_Destino = Nothing) Then
            Return False
        Else
            Try
                ' If the target file already exists, it is left as it is and the result stays
                ' False. A failed download is caught and also leaves False.
                If File.Exists(Path_Destino) = False Then
                    My.Computer.Network.DownloadFile(Url, Path_Destino)
                    Resultado = True
                Else

                End If
            Catch ex As Exception

            End Try
        End If
        Return Resultado
    End Function

End Class
