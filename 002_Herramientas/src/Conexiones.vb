''' <summary>
''' Returns the connection string stored in a file as the decoded first line, or an empty string
''' when the path is blank or missing.
''' </summary>
Public Class Conexiones

    Public Function GetStringConnection(ByVal strFileCon As String)
        If strFileCon.Trim.Length <= 0 Then
            Return ""
        End If

        If System.IO.File.Exists(strFileCon) = False Then
            Return ""
        End If
        Dim file As New System.IO.StreamReader(strFileCon)
        Dim objCif As New Cipher.Cifrado
        Dim strCad As String
        strCad = objCif.DeCodifica(file.ReadLine)
        file.Close()
        Return strCad
    End Function

End Class
