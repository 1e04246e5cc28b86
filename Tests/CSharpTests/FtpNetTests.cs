/*
 * Runs the FTPNET variants of tasks 2, 4, 5 and 7 against the FTP server, whose files sit under
 * RaizFTP on disk, so tests set up and inspect remote files with plain file calls. xUnit makes a
 * new instance for each test, so every test gets its own local folder and remote folder name.
 */
using System;
using System.IO;
using Xunit;
using static CSharpTests.Ayuda;

namespace CSharpTests
{
    public class FtpNetTests
    {
        /// <summary>
        /// remota is created below RaizFTP and named in the service's remote paths as "/" + remota.
        /// </summary>
        private readonly string dir = Carpeta(), remota = "CSharpTests_" + Unico();

        /// <summary>
        /// Points the remote paths at this test's remote folder and creates its subfolders directly
        /// on disk before any task runs.
        /// </summary>
        private DT_WeldevanSucursal.DT_WeldevanSucursal ServicioFTPNET()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = Servicio(dir);
            dt.RutaDestinoOficinas = "/" + remota + "/Entrada/";
            dt.RutaActualizacionesOficinas = "/" + remota + "/Actualizaciones";
            dt.RutaActualizacionesASucursaldesdeOficinas = "/" + remota + "/Tienda";
            dt.RutaActualizanSistemaPuntodeVenta = "/" + remota + "/SistemaPV";
            dt.RutaDestinoActualizacionSistemaPV = Path.Combine(dir, "SistemaPV");
            foreach (string carpeta in new[] { "Entrada", "Actualizaciones", "Tienda", "SistemaPV" })
                Directory.CreateDirectory(Path.Combine(RaizFTP, remota, carpeta));
            return dt;
        }

        /// <summary>
        /// Takes the table name because downloaded system packages are recorded in
        /// R_ActualizaSistemas, not in R_Actualizaciones.
        /// </summary>
        private static int Registros(string tabla, string nombre)
        {
            return (int)Consulta("select count(*) from " + tabla + " where A_Archivo = '" + nombre + "' and A_Suc = (select max(T_Suc) from r_tienda)");
        }

        [Fact]
        public void Tarea2FTPNET_SubeComoTmp_RenombraYArchiva()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = ServicioFTPNET();
            string nombre = "T010025" + Unico() + ".Risc";
            Directory.CreateDirectory(dt.RutaOrigen);
            File.WriteAllText(Path.Combine(dt.RutaOrigen, nombre), "insert into R_Caja values (1)");
            dt.IniciaTarea2FTPNET();
            Espera(() => File.Exists(Path.Combine(dt.RutaDestino, nombre.Substring(7, 6), nombre)));
            // Only the final name is in Entrada, so no temporary upload name is left behind.
            Assert.Equal(new[] { nombre }, Array.ConvertAll(Directory.GetFiles(Path.Combine(RaizFTP, remota, "Entrada")), Path.GetFileName));
            Assert.Equal("insert into R_Caja values (1)", File.ReadAllText(Path.Combine(RaizFTP, remota, "Entrada", nombre)));
        }

        [Fact]
        public void Tareas4y5FTPNET_DescarganAplicanYRegistranUnaVez()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = ServicioFTPNET();
            string clave = Unico(), todas = "T010000" + clave + ".Risc", tienda = "T010025" + clave + ".Risc";
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Actualizaciones", todas), "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "', 1)");
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Tienda", tienda), "update R_Caja set C_Total = C_Total + 10 where C_Usuario = '" + clave + "'");
            // Task 4 downloads from the Actualizaciones folder, task 5 from Tienda.
            dt.IniciaTarea4FTPNET();
            Espera(() => Registros("R_Actualizaciones", todas) == 1);
            // Started after the insert is recorded, so the update adds 10 to the row's 1, giving
            // 11.
            dt.IniciaTarea5FTPNET();
            Espera(() => Registros("R_Actualizaciones", tienda) == 1);
            // A file arriving while task 5 is already running must still be picked up.
            string despues = "T010025" + Unico() + ".Risc";
            File.WriteAllText(Path.Combine(RaizFTP, remota, "Tienda", despues), "select 1");
            Espera(() => Registros("R_Actualizaciones", despues) == 1);
            Assert.Equal(11.0, Consulta("select C_Total from R_Caja where C_Usuario = '" + clave + "'"));
            Assert.Equal(1, Registros("R_Actualizaciones", todas));
            Assert.Equal("select 1", File.ReadAllText(Path.Combine(dt.RutaDestinoActualizaciones, despues)));
            // Downloads are renamed in the local folder, so no .Tmp files remain.
            Assert.Empty(Directory.GetFiles(dt.RutaDestinoActualizaciones, "*.Tmp"));
        }

        [Fact]
        public void Tarea7FTPNET_DescargaCadaZipUnaVez()
        {
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = ServicioFTPNET();
            string zip = "Sistema" + Unico() + ".zip";
            File.WriteAllBytes(Path.Combine(RaizFTP, remota, "SistemaPV", zip), new byte[] { 80, 75, 5, 6 });
            // Not a .zip, so task 7 must not download it; only the zip is expected locally.
            File.WriteAllText(Path.Combine(RaizFTP, remota, "SistemaPV", "Notas.txt"), "no");
            dt.IniciaTarea7FTPNET();
            Espera(() => Registros("R_ActualizaSistemas", zip) == 1);
            Assert.Equal(new byte[] { 80, 75, 5, 6 }, File.ReadAllBytes(Path.Combine(dt.RutaDestinoActualizacionSistemaPV, zip)));
            Assert.Equal(new[] { zip }, Array.ConvertAll(Directory.GetFiles(dt.RutaDestinoActualizacionSistemaPV), Path.GetFileName));
        }
    }
}
