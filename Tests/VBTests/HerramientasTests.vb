''' <summary>
''' Checks Herramientas helpers that work on local files, the clock and strings rather than on
''' servers. Carpeta gives each test a fresh GUID-named folder under the temp path, so files from
''' one test never meet another's. CreaPass is compared with the year, hour, month and day digits
''' taken both before and after the call, doubled and added to branch 5, so crossing an hour or a
''' day during the call cannot fail the test. DistribuyeMovimiento gets a bare file name after the
''' process's current directory is switched to the work folder, and the old directory is restored in
''' Finally because every test in the process shares that setting. The file-name and check-digit
''' cases pin exact outputs, including a FormatException for a non-digit.
''' </summary>
Public Class HerramientasTests

    Private Shared Function Carpeta() As String
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "VBTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        Return ruta
    End Function

    <Fact>
    Public Sub CreaPass_UneAnioHoraMesDia_DobladoMasSucursal()
        Dim antes As Date = Now
        Dim pass As String = New Herramientas.Biometrico().CreaPass(5)
        Dim esperados As New List(Of String)
        For Each d As Date In {antes, Now}
            esperados.Add((CInt(d.ToString("yyHHMMdd")) * 2 + 5).ToString())
        Next
        Assert.Contains(pass, esperados)
    End Sub

    <Fact>
    Public Sub GetStringConnection_DecodificaLaPrimeraLinea()
        Dim archivo As String = Path.Combine(Carpeta(), "Risc.Con")
        File.WriteAllText(archivo, New Cipher.Cifrado().Codifica("Data Source=x;User ID=sa") & vbCrLf & "otra")
        Dim con As New Herramientas.Conexiones
        Assert.Equal("Data Source=x;User ID=sa", con.GetStringConnection(archivo))
        Assert.Equal("", con.GetStringConnection(archivo & ".no"))
        Assert.Equal("", con.GetStringConnection(" "))
    End Sub

    <Fact>
    Public Sub DistribuyeMovimiento_UnArchivoPorMarca()
        Dim raiz As String = Carpeta()
        Dim trabajo As String = Path.Combine(raiz, "Trabajo")
        Directory.CreateDirectory(trabajo)
        Directory.CreateDirectory(Path.Combine(raiz, "BandejaDeSalida", "123"))
        Dim nombre As String = "MOVS010ABCDEFG123.Risc"
        Dim lineas As String() = {"insert into R_CabTraspasos values (1)", "insert into R_DetTraspasos values (2)", "insert into R_TarjetasPropias values (3)", "insert into R_DetTraspasos values (4)"}
        File.WriteAllLines(Path.Combine(trabajo, nombre), lineas)
        Dim anterior As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(trabajo)
        Try
            Call New Herramientas.Distribuye().DistribuyeMovimiento(nombre)
        Finally
            Directory.SetCurrentDirectory(anterior)
        End Try
        Dim bandeja As String = Path.Combine(raiz, "BandejaDeSalida")
        Assert.Equal({lineas(0)}, File.ReadAllLines(Path.Combine(bandeja, "123", "CT010" & nombre)))
        Assert.Equal({lineas(1), lineas(3)}, File.ReadAllLines(Path.Combine(bandeja, "123", "DT010" & nombre)))
        Assert.Equal({lineas(2)}, File.ReadAllLines(Path.Combine(bandeja, "GS010" & nombre)))
        Assert.Equal(lineas, File.ReadAllLines(Path.Combine(trabajo, nombre)))
    End Sub

    <Fact>
    Public Sub ArchivoRisc_RellenaCadaParte()
        Assert.Equal("Temp\T01002520240300000123.Risc", New Herramientas.Utilerias().ArchivoRisc(1, 25, #3/5/2024#, 123))
    End Sub

    <Fact>
    Public Sub CalculaDigitoV_DigitoDeControl_YNoDigitoFalla()
        Dim util As New Herramientas.Utilerias
        Assert.Equal(6, util.CalculaDigitoV("4528"))
        Assert.Equal(2, util.CalculaDigitoV("4"))
        Assert.Equal(0, util.CalculaDigitoV("19"))
        Assert.Equal(2, util.CalculaDigitoV("999999999999"))
        Assert.Throws(Of FormatException)(Function() util.CalculaDigitoV("45a8"))
    End Sub

End Class
