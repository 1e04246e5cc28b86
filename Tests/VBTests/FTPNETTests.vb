''' <summary>
''' Drives the FTPNET client against a local FTP server on port 2121 whose root is a folder on disk,
''' so each check reads or writes that folder directly instead of going through FTP. xUnit builds
''' one instance per test, and its constructor makes a GUID-named subfolder in that root. Remote
''' URLs are built from the server address, that subfolder and a file name, so tests never see each
''' other's files. Each test pairs a case that works with one that must return False: a missing
''' remote subfolder, a missing file, or a port where nothing listens. Listings are sorted before
''' they are compared, and the download test shows that an existing local file is left untouched and
''' reported as False.
''' </summary>
Public Class FTPNETTests

    Private Const Servidor As String = "ftp://127.0.0.1:2121/"
    Private Const Usuario As String = "sucursal"
    Private ReadOnly ftp As New FTPNET.FTPNET
    Private ReadOnly carpeta As String = "VBTests_" & Guid.NewGuid().ToString("N")
    ' The FTP server's folder on disk (stubs/ftpserver.py) and one folder of this test in it.
    Private ReadOnly remota As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/data/ftp", carpeta)

    Public Sub New()
        Directory.CreateDirectory(remota)
    End Sub

    <Fact>
    Public Sub Descargar_Archivo_SubeElArchivo()
        Dim local As String = Path.GetTempFileName()
        File.WriteAllText(local, "insert into R_Caja values (1)")
        Assert.True(ftp.Descargar_Archivo(local, Servidor & carpeta & "/T1.Tmp"))
        Assert.Equal("insert into R_Caja values (1)", File.ReadAllText(Path.Combine(remota, "T1.Tmp")))
        Assert.False(ftp.Descargar_Archivo(local, Servidor & carpeta & "/NoExiste/T1.Tmp"))
    End Sub

    <Fact>
    Public Sub RenombraSucursalaOficinas_RenombraEnSuCarpeta()
        File.WriteAllText(Path.Combine(remota, "T1.Tmp"), "x")
        Assert.True(ftp.RenombraSucursalaOficinas(Servidor & carpeta & "/T1.Tmp", "T1.Risc", Usuario, Usuario))
        Assert.True(File.Exists(Path.Combine(remota, "T1.Risc")))
        Assert.False(File.Exists(Path.Combine(remota, "T1.Tmp")))
        Assert.False(ftp.RenombraSucursalaOficinas(Servidor & carpeta & "/T9.Tmp", "T9.Risc", Usuario, Usuario))
    End Sub

    <Fact>
    Public Sub ValidaDirectorioFTP_BuscaElNombreEnLaCarpeta()
        Assert.True(ftp.ValidaDirectorioFTP(Servidor, carpeta, Usuario, Usuario))
        Assert.False(ftp.ValidaDirectorioFTP(Servidor, carpeta & "X", Usuario, Usuario))
        Assert.False(ftp.ValidaDirectorioFTP("ftp://127.0.0.1:1/", carpeta, Usuario, Usuario))
    End Sub

    <Fact>
    Public Sub ObtieneArchivosCarpetasFTP_UnaFilaPorNombre()
        File.WriteAllText(Path.Combine(remota, "A.Risc"), "a")
        File.WriteAllText(Path.Combine(remota, "B.zip"), "b")
        Dim tabla As DataTable = ftp.ObtieneArchivosCarpetasFTP(Servidor & carpeta, Usuario, Usuario)
        Dim filas As New List(Of String)
        For Each fila As DataRow In tabla.Rows
            filas.Add(fila("Archivo") & "|" & fila("Estatus"))
        Next
        filas.Sort()
        Assert.Equal({"A.Risc|0", "B.zip|0"}, filas)
    End Sub

    <Fact>
    Public Sub CopiaOficinasAtienda_DescargaSinPisarElLocal()
        File.WriteAllText(Path.Combine(remota, "A.Risc"), "oficinas")
        Dim local As String = Path.Combine(Path.GetTempPath(), carpeta & ".Tmp")
        Assert.True(ftp.CopiaOficinasAtienda(Servidor & carpeta & "/A.Risc", local))
        Assert.Equal("oficinas", File.ReadAllText(local))
        File.WriteAllText(local, "local")
        Assert.False(ftp.CopiaOficinasAtienda(Servidor & carpeta & "/A.Risc", local))
        Assert.Equal("local", File.ReadAllText(local))
    End Sub

End Class
