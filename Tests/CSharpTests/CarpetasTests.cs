/*
 * End-to-end tests of the file tasks. The first copies the built program into a temp folder with
 * an edited config and the encoded connection file and runs it as a separate process; the others
 * start tasks 3, 4 and 5 on an in-process instance from Ayuda.Servicio. Each drops .Risc files
 * into the source folders, waits with Espera for them to be archived or recorded in
 * R_Actualizaciones, then checks the database and folders, including files the tasks must leave
 * alone.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Xml;
using Xunit;
using static CSharpTests.Ayuda;

namespace CSharpTests
{
    public class CarpetasTests
    {
        [Fact]
        public void Inicio_LeeRiscConYAppConfig_YArrancaLasTareas2y4()
        {
            // The program reads its config and Risc.Con from its own folder, so the executable and
            // the two libraries it loads are copied next to them.
            string dir = Carpeta(), bin = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string archivo in new[] { "DT_WeldevanSucursal.exe", "Cipher.dll", "FTPNET.dll" })
                File.Copy(Path.Combine(bin, archivo), Path.Combine(dir, archivo));
            // Only keys already in App.config are rewritten by the loop below; keys missing there
            // would be ignored, not added.
            Dictionary<string, string> valores = new Dictionary<string, string>
            {
                { "Tareas", "2,4" }, { "TiempoRefresh", "200" }, { "TiempoActualizaciondesdeOficinas", "200" },
                { "RutaOrigen", dir + "/Salida" }, { "RutaDestino", dir + "/Enviados" }, { "RutaDestinoOficinas", dir + "/Oficinas" },
                { "RutaActualizacionesOficinas", dir + "/OficinasActualizaciones" }, { "RutaDestinoActualizaciones", dir + "/Actualizaciones/" },
            };
            XmlDocument config = new XmlDocument();
            config.Load(Path.Combine(bin, "../../../../../001_DTWeldevanSucursal/src/App.config"));
            foreach (XmlElement add in config.SelectNodes("//appSettings/add"))
                if (valores.ContainsKey(add.GetAttribute("key")))
                    add.SetAttribute("value", valores[add.GetAttribute("key")]);
            // Saved under the executable's name plus ".config", so the copied program picks it up
            // as its own configuration.
            config.Save(Path.Combine(dir, "DT_WeldevanSucursal.exe.config"));
            File.WriteAllText(Path.Combine(dir, "Risc.Con"), new Cipher.Cifrado().Codifica(Cadena));

            // Archived files land in a subfolder named by the six characters after the first
            // seven, for example "T010025abcdef123456.Risc" goes under "abcdef".
            string nuevo = "T010025" + Unico() + ".Risc", yaEnviado = "T010025" + Unico() + ".Risc", actualizacion = "T010000" + Unico() + ".Risc", despues = "T010025" + Unico() + ".Risc";
            Directory.CreateDirectory(dir + "/Salida");
            Directory.CreateDirectory(dir + "/Oficinas");
            Directory.CreateDirectory(dir + "/OficinasActualizaciones");
            File.WriteAllText(Path.Combine(dir, "Salida", nuevo), "nuevo");
            File.WriteAllText(Path.Combine(dir, "Salida", yaEnviado), "otra vez");
            // A copy already in Oficinas: the assertions below expect it to keep "antes" while the
            // Salida copy is still archived.
            File.WriteAllText(Path.Combine(dir, "Oficinas", yaEnviado), "antes");
            // Name too short to hold a subfolder part; it is expected to stay in Salida without
            // stopping later ticks.
            File.WriteAllText(Path.Combine(dir, "Salida", "Z.Risc"), "nombre corto");
            // The where clause matches no rows, so only its single R_Actualizaciones record shows
            // the update was taken up.
            File.WriteAllText(Path.Combine(dir, "OficinasActualizaciones", actualizacion), "update r_tienda set T_Suc = T_Suc where 1 = 0");

            // Runs under mono with the temp folder as working directory; Main never returns, so
            // the process is killed in the finally block.
            Process programa = Process.Start(new ProcessStartInfo("mono", "DT_WeldevanSucursal.exe") { WorkingDirectory = dir, UseShellExecute = false });
            try
            {
                // Waits for both Salida files to be archived and the update to be recorded, all
                // from the one running process.
                Espera(() => File.Exists(Path.Combine(dir, "Enviados", nuevo.Substring(7, 6), nuevo)) && File.Exists(Path.Combine(dir, "Enviados", yaEnviado.Substring(7, 6), yaEnviado))
                    && (int)Consulta("select count(*) from R_Actualizaciones where A_Archivo = '" + actualizacion + "'") == 1);
                // Task 2 goes on after a tick that failed on the short name.
                File.WriteAllText(Path.Combine(dir, "Salida", despues), "despues");
                Espera(() => File.Exists(Path.Combine(dir, "Enviados", despues.Substring(7, 6), despues)));
            }
            finally
            {
                programa.Kill();
            }
            Assert.Equal("nuevo", File.ReadAllText(Path.Combine(dir, "Oficinas", nuevo)));
            Assert.Equal("antes", File.ReadAllText(Path.Combine(dir, "Oficinas", yaEnviado)));
            // Sent files are moved out of Salida, so only the short-named file is left.
            Assert.Equal(new[] { Path.Combine(dir, "Salida", "Z.Risc") }, Directory.GetFiles(Path.Combine(dir, "Salida")));
        }

        [Fact]
        public void Tarea3_AplicaYArchiva_YDejaElQueFalla()
        {
            string dir = Carpeta(), clave = Unico();
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = Servicio(dir);
            string bueno = "T010025" + clave + ".Risc", malo = "T010025" + Unico() + ".Risc";
            Directory.CreateDirectory(dt.RutaOrigen);
            // The first insert would succeed alone; the later check that no "M" row exists shows
            // the file is rolled back and left in place.
            File.WriteAllText(Path.Combine(dt.RutaOrigen, malo), "insert into R_Caja (C_Usuario) values ('" + clave + "M')\ninsert into R_NoExiste values (1)\n");
            File.WriteAllText(Path.Combine(dt.RutaOrigen, bueno), "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "', 7)\n");
            // Short name that task 3 must skip while still handling the other files.
            File.WriteAllText(Path.Combine(dt.RutaOrigen, "Z.Risc"), "select 1");
            dt.IniciaTarea3();
            Espera(() => File.Exists(Path.Combine(dt.RutaDestino, bueno.Substring(7, 6), bueno)));
            // Task 3 goes on after a tick that failed on the short name.
            string despues = "T010025" + Unico() + ".Risc";
            File.WriteAllText(Path.Combine(dt.RutaOrigen, despues), "select 1");
            Espera(() => File.Exists(Path.Combine(dt.RutaDestino, despues.Substring(7, 6), despues)));
            // Only the good file's 7 is stored.
            Assert.Equal(7.0, Consulta("select C_Total from R_Caja where C_Usuario = '" + clave + "'"));
            Assert.True(File.Exists(Path.Combine(dt.RutaOrigen, malo)));
            Assert.Equal(0, Consulta("select count(*) from R_Caja where C_Usuario = '" + clave + "M'"));
        }

        [Fact]
        public void Tareas4y5_AplicanCadaActualizacionUnaSolaVez()
        {
            string dir = Carpeta(), clave = Unico();
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = Servicio(dir);
            Directory.CreateDirectory(dt.RutaActualizacionesOficinas);
            Directory.CreateDirectory(dt.RutaActualizacionesASucursaldesdeOficinas);
            string todas = "T010000" + clave + ".Risc", tienda = "T010025" + clave + ".Risc", despues = "T010025" + Unico() + ".Risc";
            File.WriteAllText(Path.Combine(dt.RutaActualizacionesOficinas, todas), "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "', 1)");
            File.WriteAllText(Path.Combine(dt.RutaActualizacionesASucursaldesdeOficinas, tienda), "update R_Caja set C_Total = C_Total + 10 where C_Usuario = '" + clave + "'");
            // Counts the records for one file, checked against company 1 and the highest branch
            // number.
            Func<string, int> registros = nombre => (int)Consulta("select count(*) from R_Actualizaciones where A_Archivo = '" + nombre + "' and A_Empresa = 1 and A_Suc = (select max(T_Suc) from r_tienda)");
            // Task 4 goes on after ticks that failed while the server was out of reach.
            dt.ConexionServidor = "Data Source=127.0.0.1,1;Connect Timeout=1";
            dt.IniciaTarea4();
            Thread.Sleep(1500);
            dt.ConexionServidor = Cadena;
            Espera(() => registros(todas) == 1);
            // Started only after the insert is recorded, so the update finds its row: 1 plus 10
            // gives the 11 checked below.
            dt.IniciaTarea5();
            Espera(() => registros(tienda) == 1);
            File.WriteAllText(Path.Combine(dt.RutaActualizacionesASucursaldesdeOficinas, despues), "select 1");
            Espera(() => registros(despues) == 1);
            Assert.Equal(11.0, Consulta("select C_Total from R_Caja where C_Usuario = '" + clave + "'"));
            // Still one record after many ticks, so each update is applied a single time.
            Assert.Equal(1, registros(todas));
            Assert.True(File.Exists(Path.Combine(dt.RutaDestinoActualizaciones, todas)));
            Assert.True(File.Exists(Path.Combine(dt.RutaDestinoActualizaciones, tienda)));
        }
    }
}
