/*
 * Shared helpers for the tests: a database connection string, one-shot scalar queries, per-test
 * temp folders and unique names, the on-disk roots of the FTP and web-service folders, a polling
 * wait, and a service instance wired to folders under one directory. Tests build names with Unico,
 * create files under Carpeta or RaizFTP, start a service task and then poll with Espera until the
 * expected files or database rows appear.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Xunit;

namespace CSharpTests
{
    static class Ayuda
    {
        /// <summary>
        /// Used both by the helpers' own queries and as the service's ConexionServidor, so each
        /// test checks rows in the same database the service writes to.
        /// </summary>
        public const string Cadena = "Data Source=127.0.0.1,1433;Initial Catalog=Risc;User ID=sa;Password=Risc;MultipleActiveResultSets=True";

        /// <summary>
        /// Opens a fresh connection for each call and returns the first column of the first row, or
        /// null when the query yields no rows; callers cast the result straight to int or compare
        /// it as a number.
        /// </summary>
        public static object Consulta(string sql)
        {
            using (SqlConnection con = new SqlConnection(Cadena))
            {
                con.Open();
                return new SqlCommand(sql, con).ExecuteScalar();
            }
        }

        /// <summary>
        /// Each call makes a new folder under the system temp path named with a full GUID, so
        /// parallel tests never share files; nothing deletes it afterwards.
        /// </summary>
        public static string Carpeta()
        {
            string dir = Path.Combine(Path.GetTempPath(), "CSharpTests_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>
        /// First 12 hex digits of a new GUID, used as unique file-name parts, so a name like
        /// "T010025" + Unico() + ".Risc" is always 24 characters long.
        /// </summary>
        public static string Unico()
        {
            return Guid.NewGuid().ToString("N").Substring(0, 12);
        }

        // The stand-ins' folders on disk: the FTP server's (stubs/ftpserver.py) and the web services' store.
        public static readonly string RaizFTP = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/data/ftp"));
        /// <summary>
        /// Sibling "ws" folder of the FTP root.
        /// </summary>
        public static readonly string AlmacenWS = Path.GetFullPath(Path.Combine(RaizFTP, "../ws"));

        // Waits until the condition holds, failing once the deadline has passed.
        public static void Espera(Func<bool> condicion, int segundos = 30)
        {
            // The condition is checked before the clock, so a condition that already holds returns
            // at once; otherwise it is rechecked every 100 ms until the default 30 seconds run
            // out.
            Stopwatch reloj = Stopwatch.StartNew();
            while (!condicion())
            {
                Assert.True(reloj.Elapsed.TotalSeconds < segundos, "the deadline passed");
                Thread.Sleep(100);
            }
        }

        // DT_WeldevanSucursal with its folders under dir, as the program's start sets it up.
        public static DT_WeldevanSucursal.DT_WeldevanSucursal Servicio(string dir)
        {
            // Every timer is 100 ms so ticks come quickly, and RutaDestinoActualizaciones keeps a
            // trailing "/" as the App.config value does; FTP paths and timers are overridden by
            // tests that need others.
            return new DT_WeldevanSucursal.DT_WeldevanSucursal
            {
                ConexionServidor = Cadena,
                TiempoRefresh = 100,
                TiempoActualizaciondesdeOficinas = 100,
                TiempoActualizacionTiendadesdeOficinas = 100,
                TiempoActualizacionSistemaPuntoVenta = 100,
                RutaOrigen = Path.Combine(dir, "Salida"),
                RutaDestino = Path.Combine(dir, "Enviados"),
                RutaDestinoOficinas = Path.Combine(dir, "Oficinas"),
                RutaDestinoActualizaciones = Path.Combine(dir, "Actualizaciones") + "/",
                RutaActualizacionesOficinas = Path.Combine(dir, "OficinasActualizaciones"),
                RutaActualizacionesASucursaldesdeOficinas = Path.Combine(dir, "OficinasTienda"),
                RutaEjecucionDT = dir,
                PtoIpServidorFtp = "127.0.0.1:2121",
                UsuarioFTP = "sucursal",
                PasswordFTP = "sucursal",
            };
        }
    }
}
