/*
 * Calls the service's web-service methods against the service on the configured address and checks
 * its on-disk store, Recibidos and Convertidos under AlmacenWS. SinServicio points both Service1
 * settings at port 1 for one action, so the same calls can be checked while the service is
 * unreachable.
 */
using System;
using System.Configuration;
using System.IO;
using Xunit;
using static CSharpTests.Ayuda;

namespace CSharpTests
{
    // Through the head-office web services stand-in (stubs/webservices.py), whose store is on disk.
    public class ServiciosTests
    {
        private readonly string dir = Carpeta();
        /// <summary>
        /// Needs no paths or timers, since only ValidaConexion and MMoverArchivo are called.
        /// </summary>
        private readonly DT_WeldevanSucursal.DT_WeldevanSucursal dt = new DT_WeldevanSucursal.DT_WeldevanSucursal();

        // Runs the action with both Service1 settings pointing at an address where no service answers.
        private static void SinServicio(Action accion)
        {
            // The Settings class is internal, so its shared Default instance is reached through
            // reflection; writing through its indexer changes the URL that Service1 constructors
            // read in this process.
            ApplicationSettingsBase ajustes = (ApplicationSettingsBase)Type.GetType("DT_WeldevanSucursal.Properties.Settings, DT_WeldevanSucursal").GetProperty("Default").GetValue(null);
            string[] nombres = { "DT_WeldevanSucursal_WSConexion_Service1", "DT_WeldevanSucursal_WebReference_Service1" };
            // Both settings are set back to the value the first held before.
            object anterior = ajustes[nombres[0]];
            foreach (string nombre in nombres)
                ajustes[nombre] = "http://127.0.0.1:1/Service1.asmx";
            try
            {
                accion();
            }
            finally
            {
                foreach (string nombre in nombres)
                    ajustes[nombre] = anterior;
            }
        }

        [Fact]
        public void ValidaConexion_GuardaLaBanderaMientrasHayEnlace()
        {
            string bandera = Path.Combine(dir, "Prueba.con");
            // While the service answers, Prueba.con is written in the folder; once it is
            // unreachable the file is removed.
            dt.ValidaConexion(dir);
            Assert.True(File.Exists(bandera));
            SinServicio(() => dt.ValidaConexion(dir));
            Assert.False(File.Exists(bandera));
        }

        [Fact]
        public void MMoverArchivo_ArchivaYPideConvertirMientrasHayEnlace()
        {
            string destino = Path.Combine(dir, "Documentos");
            string[] archivos = { Path.Combine(dir, "A" + Unico() + ".txt"), Path.Combine(dir, "B" + Unico() + ".txt"), Path.Combine(dir, "C" + Unico() + ".txt") };
            foreach (string archivo in archivos)
                File.WriteAllText(archivo, "documento");
            string recibido = Path.Combine(AlmacenWS, "Recibidos", "CSharpTests_" + Unico() + ".txt");
            Directory.CreateDirectory(Path.GetDirectoryName(recibido));
            File.WriteAllText(recibido, "recibido");

            // No Prueba.con in the destination yet, so the file is moved but the stored file stays
            // unconverted.
            dt.MMoverArchivo(archivos[0], destino);
            Assert.True(File.Exists(Path.Combine(destino, Path.GetFileName(archivos[0]))));
            Assert.True(File.Exists(recibido));

            // With the flag present, the next move also has the service convert the stored file
            // into Convertidos.
            File.WriteAllText(Path.Combine(destino, "Prueba.con"), "");
            dt.MMoverArchivo(archivos[1], destino);
            Assert.True(File.Exists(Path.Combine(AlmacenWS, "Convertidos", Path.GetFileName(recibido))));

            // A file of the same name already in the destination leaves the source in place.
            File.Copy(archivos[2], Path.Combine(destino, Path.GetFileName(archivos[2])));
            dt.MMoverArchivo(archivos[2], destino);
            Assert.True(File.Exists(archivos[2]));

            File.Delete(Path.Combine(destino, Path.GetFileName(archivos[2])));
            // Unreachable service: the flag is removed, yet the file is still moved.
            SinServicio(() => dt.MMoverArchivo(archivos[2], destino));
            Assert.False(File.Exists(Path.Combine(destino, "Prueba.con")));
            Assert.True(File.Exists(Path.Combine(destino, Path.GetFileName(archivos[2]))));
        }
    }
}
