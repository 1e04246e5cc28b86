/*
 * Runs the script-driven FTP tasks (6FTP, 2FTP, 4FTP and 5FTP), which write FTP command files and
 * run an ftp command, against the server whose files sit under RaizFTP. Each test sends a local
 * file, places update files remotely, waits for the archived copy and for the database records,
 * and checks what ended up in the remote folders.
 */
using System.IO;
using System.Threading.Tasks;
using Xunit;
using static CSharpTests.Ayuda;

namespace CSharpTests
{
    // Through the ftp.exe stand-in (stubs/ftp, first on PATH) and the FTP server.
    public class FtpScriptTests
    {
        /// <summary>
        /// A fresh instance per test gives each its own local folder and remote folder name.
        /// </summary>
        private readonly string dir = Carpeta(), remota = "CSharpTests_" + Unico();

        private DT_WeldevanSucursal.DT_WeldevanSucursal ServicioFTP()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = Servicio(dir);
            // Ticks every 300 ms instead of 100.
            dt.TiempoRefresh = dt.TiempoActualizaciondesdeOficinas = dt.TiempoActualizacionTiendadesdeOficinas = 300;
            // Remote paths use backslashes with no leading separator; Oficinas\Entrada is not
            // created here, so task 6 must create it.
            dt.RutaDestinoOficinas = remota + "\\Oficinas\\Entrada";
            dt.RutaActualizacionesOficinas = remota + "\\Actualizaciones";
            dt.RutaActualizacionesASucursaldesdeOficinas = remota + "\\Tienda";
            Directory.CreateDirectory(Path.Combine(RaizFTP, remota, "Actualizaciones"));
            Directory.CreateDirectory(Path.Combine(RaizFTP, remota, "Tienda"));
            return dt;
        }

        private static int Registros(string nombre)
        {
            // The script tasks record names in upper case, so the lookup upper-cases the name too.
            return (int)Consulta("select count(*) from R_Actualizaciones where A_Archivo = '" + nombre.ToUpper() + "'");
        }

        [Fact]
        public void Tarea6FTP_CreaLasCarpetas_EnviaRenombraYArchiva_YTomaLasActualizaciones()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = ServicioFTP();
            string nombre = "T010025" + Unico() + ".Risc", todas = "T010000" + Unico() + ".Risc", tienda = "T010025" + Unico() + ".Risc";
            Directory.CreateDirectory(dt.RutaOrigen);
            File.WriteAllText(Path.Combine(dt.RutaOrigen, nombre), "select 1");
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Actualizaciones", todas), "select 2");
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Tienda", tienda), "select 3");
            dt.IniciaTarea6FTP();
            // Task 6 alone sends the file, creates the remote folders and takes updates from both
            // remote folders.
            Espera(() => File.Exists(Path.Combine(dt.RutaDestino, nombre.Substring(7, 6), nombre)) && Registros(todas) == 1 && Registros(tienda) == 1);
            Assert.Equal("select 1", File.ReadAllText(Path.Combine(RaizFTP, remota, "Oficinas", "Entrada", nombre)));
            // Only the final file name is left in Entrada.
            Assert.Single(Directory.GetFiles(Path.Combine(RaizFTP, remota, "Oficinas", "Entrada")));
            Assert.Equal("select 2", File.ReadAllText(Path.Combine(dt.RutaDestinoActualizaciones, todas.ToUpper())));
            // A remote path with a leading separator, and no listing since the server is out of reach.
            DT_WeldevanSucursal.DT_WeldevanSucursal fuera = Servicio(Carpeta());
            fuera.PtoIpServidorFtp = "127.0.0.1:1";
            // Run on a separate task bounded to 30 seconds so a hanging ftp call cannot stall the
            // test; 0 is expected when no listing comes back.
            Task<int> valida = Task.Run(() => fuera.FTPValidarDirectorioOficinas("\\" + remota, "ComandosFTP.ini", "\\ListaArchivos.Txt"));
            Assert.True(valida.Wait(30000));
            Assert.Equal(0, valida.Result);
        }

        // 2FTP sends and files the branch's file without 6FTP, beside 4FTP and 5FTP.
        [Fact]
        public void Tareas2FTP4FTPy5FTP_EnviaYArchiva_AplicanYRegistranUnaVez_YNoElQueFalla()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = ServicioFTP();
            // malo inserts into a table that does not exist, so it must never be recorded.
            string clave = Unico(), todas = "T010000" + clave + ".Risc", malo = "T010000" + Unico() + ".Risc", tienda = "T010025" + clave + ".Risc";
            string nombre = "T010025" + Unico() + ".Risc";
            Directory.CreateDirectory(dt.RutaOrigen);
            File.WriteAllText(Path.Combine(dt.RutaOrigen, nombre), "select 1");
            // Started before the remote files exist; the send is only checked at the end.
            dt.IniciaTarea2FTP();
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Actualizaciones", todas), "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "', 1)");
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Actualizaciones", malo), "insert into R_NoExiste values (1)");
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Tienda", tienda), "update R_Caja set C_Total = C_Total + 10 where C_Usuario = '" + clave + "'");
            dt.IniciaTarea4FTP();
            Espera(() => Registros(todas) == 1);
            // Started after the insert is recorded, so the update yields 1 + 10 = 11.
            dt.IniciaTarea5FTP();
            Espera(() => Registros(tienda) == 1);
            string despues = "T010025" + Unico() + ".Risc";
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Tienda", despues), "select 1");
            Espera(() => Registros(despues) == 1);
            Assert.Equal(11.0, Consulta("select C_Total from R_Caja where C_Usuario = '" + clave + "'"));
            Assert.Equal(1, Registros(todas));
            Assert.Equal(0, Registros(malo));
            // Waits for the archive last, since 2FTP runs on its own timer alongside 4FTP and
            // 5FTP.
            Espera(() => File.Exists(Path.Combine(dt.RutaDestino, nombre.Substring(7, 6), nombre)));
            Assert.Equal("select 1", File.ReadAllText(Path.Combine(RaizFTP, remota, "Oficinas", "Entrada", nombre)));
            Assert.Single(Directory.GetFiles(Path.Combine(RaizFTP, remota, "Oficinas", "Entrada")));
        }
    }
}
