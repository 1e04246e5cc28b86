/*
 * Checks the service's database helpers directly against the test database, with no timers
 * running: running a file of SQL lines as one unit on an open connection, and reading the
 * encrypted connection file and the branch number.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;
using Xunit;
using static CSharpTests.Ayuda;

namespace CSharpTests
{
    public class BaseDatosTests
    {
        [Fact]
        public void MEjecutaArchivoSQL_TodoONada()
        {
            // Rows are tagged with a unique C_Usuario so the assertions only see this run's rows.
            string clave = Guid.NewGuid().ToString("N").Substring(0, 12);
            string dir = Carpeta();
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = new DT_WeldevanSucursal.DT_WeldevanSucursal { ConexionServidor = Cadena };
            string bueno = Path.Combine(dir, "Bueno.Risc"), malo = Path.Combine(dir, "Malo.Risc");
            // The empty line between the statements must be skipped or tolerated for the file to
            // still report success.
            File.WriteAllLines(bueno, new[] { "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "', 5)", "", "update R_Caja set C_Total = C_Total * 3 where C_Usuario = '" + clave + "'" });
            File.WriteAllLines(malo, new[] { "insert into R_Caja (C_Usuario, C_Total) values ('" + clave + "M', 1)", "insert into R_NoExiste values (1)" });
            using (SqlConnection con = dt.MConectarSQL())
            {
                Assert.Equal("1", dt.MEjecutaArchivoSQL(bueno, con));
                // The first insert of this file succeeds before the second fails, so the "0" count
                // checked below shows the whole file is undone, not just the failing line.
                Assert.Equal("0", dt.MEjecutaArchivoSQL(malo, con));
                Assert.Equal("0", dt.MEjecutaArchivoSQL(Path.Combine(dir, "NoHay.Risc"), con));
            }
            // The insert sets 5 and the update triples it, so 15 proves both lines of the good
            // file ran in order.
            Assert.Equal(15.0, Consulta("select C_Total from R_Caja where C_Usuario = '" + clave + "'"));
            Assert.Equal(0, Consulta("select count(*) from R_Caja where C_Usuario = '" + clave + "M'"));
        }

        [Fact]
        public void MObtieneCadenaCon_LeeRiscConYMObtieneSucursalDaTresDigitos()
        {
            string riscCon = Path.Combine(Application.StartupPath, "Risc.Con");
            // MObtieneCadenaCon reads the encoded string from the program's startup folder, so the
            // file is written there and removed in the finally block even if reading throws.
            File.WriteAllText(riscCon, new Cipher.Cifrado().Codifica(Cadena));
            DT_WeldevanSucursal.DT_WeldevanSucursal dt = new DT_WeldevanSucursal.DT_WeldevanSucursal();
            try
            {
                dt.MObtieneCadenaCon();
            }
            finally
            {
                File.Delete(riscCon);
            }
            Assert.Equal(Cadena, dt.ConexionServidor);
            dt.MObtieneSucursal();
            // The branch is the highest nonzero T_Suc padded on the left to three digits, for
            // example 7 becomes "007".
            Assert.Equal(Consulta("select max(T_Suc) from r_tienda where t_suc != 0").ToString().PadLeft(3, '0'), dt.SucursalActual);
            Assert.Equal(3, dt.SucursalActual.Length);
        }
    }
}
