/*
 * Tests that need neither the database nor the FTP server: encoding round trip, the local IPv4
 * lookup, and the text of the FTP command files the script tasks write.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;

namespace CSharpTests
{
    public class SinServidorTests
    {
        [Fact]
        public void Cifrado_CodificaYDecodifica()
        {
            Cipher.Cifrado cif = new Cipher.Cifrado();
            // Includes a non-ASCII character, so the round trip must keep characters beyond ASCII.
            string texto = "Data Source=127.0.0.1,1433;Password=ñ1";
            Assert.NotEqual(texto, cif.Codifica(texto));
            Assert.Equal(texto, cif.DeCodifica(cif.Codifica(texto)));
            // Empty input encodes and decodes to empty.
            Assert.Equal("", cif.Codifica(""));
            Assert.Equal("", cif.DeCodifica(""));
        }

        [Fact]
        public void MIPPCLocal_DaUnaIPv4DeEstaPC()
        {
            IPAddress ip = IPAddress.Parse(new DT_WeldevanSucursal.DT_WeldevanSucursal().MIPPCLocal());
            Assert.Equal(AddressFamily.InterNetwork, ip.AddressFamily);
            // The address must be one of this host's own addresses.
            Assert.Contains(ip, Dns.GetHostAddresses(Dns.GetHostName()));
        }

        [Fact]
        public void GuionesFTP_LlevanServidorUsuarioYComandos()
        {
            string dir = Path.Combine(Path.GetTempPath(), "CSharpTests_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = new DT_WeldevanSucursal.DT_WeldevanSucursal();
            // Command files are written under RutaEjecucionDT, and the list-file argument, which
            // starts with a backslash, is appended to it as text.
            dt.RutaEjecucionDT = dir;
            dt.PtoIpServidorFtp = "127.0.0.1:2121";
            dt.UsuarioFTP = "usuario";
            dt.PasswordFTP = "clave";
            dt.GeneraArchivoFTPCarpetasArchivosCreaCarpeta("Oficinas\\", "C2.ini", "\\L2.Txt");
            dt.CreaCarpetaFTP("Oficinas\\Entrada\\", "C3.ini", "\\L3.Txt");
            dt.FTPObtieneArchivos_CarpetasRemotamente("Oficinas\\Entrada", "C4.ini", "\\L4.Txt");
            // Every file holds, in order: open with host and port, user, password, one command (cd
            // or mkdir on the given path as passed), ls -t into the list file, prompt and quit.
            Assert.Equal(new[] { "Open 127.0.0.1:2121", "usuario", "clave", "cd Oficinas\\", "ls -t " + dir + "\\L2.Txt", "prompt", "quit" }, File.ReadAllLines(Path.Combine(dir, "C2.ini")));
            Assert.Equal(new[] { "Open 127.0.0.1:2121", "usuario", "clave", "mkdir Oficinas\\Entrada\\", "ls -t " + dir + "\\L3.Txt", "prompt", "quit" }, File.ReadAllLines(Path.Combine(dir, "C3.ini")));
            Assert.Equal(new[] { "Open 127.0.0.1:2121", "usuario", "clave", "cd Oficinas\\Entrada", "ls -t " + dir + "\\L4.Txt", "prompt", "quit" }, File.ReadAllLines(Path.Combine(dir, "C4.ini")));
        }
    }
}
