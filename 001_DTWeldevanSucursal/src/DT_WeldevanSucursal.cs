/*
 * Keeps a branch and the office in step. Timer-driven passes send local *.Risc files to an office
 * folder and pull office *.Risc update files, run each line as SQL in one transaction, and record
 * applied names in R_Actualizaciones. Three transports exist: a file share, Windows ftp.exe driven
 * by script and listing files in RutaEjecucionDT, and the FTPNET helper. Intervals must be set
 * before an IniciaTarea method builds its timer, while paths and FTP settings are read on every
 * pass. Each pass stops or disables its own timer and turns it back on when done.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Net;
using FTPNET;

namespace DT_WeldevanSucursal
{
    public class DT_WeldevanSucursal
    {

        /// <summary>
        /// SQL Server connection string used by every MConectarSQL call. It stays empty until
        /// MObtieneCadenaCon or the ConexionServidor setter fills it. The retry branches reload it
        /// from Risc.Con only while it is still empty.
        /// </summary>
        string _ConexionServidor;
        /// <summary>
        /// Machine name, captured once in the constructor and not refreshed afterwards.
        /// </summary>
        string _NombrePC;

        /// <summary>
        /// Intervals passed to System.Timers.Timer, so they are in milliseconds. Each is read only
        /// when the matching IniciaTarea method builds its timer, and a zero or negative value
        /// makes that constructor throw ArgumentException. TiempoRefresh drives tasks 2, 3, 2FTP,
        /// 6FTP and 2FTPNET.
        /// </summary>
        float _TiempoRefresh;
        /// <summary>
        /// TiempoActualizaciondesdeOficinas drives tasks 4, 4FTP and 4FTPNET,
        /// TiempoActualizacionTiendadesdeOficinas drives 5, 5FTP and 5FTPNET, and
        /// TiempoActualizacionSistemaPuntoVenta drives 7FTPNET only.
        /// </summary>
        float _TiempoActualizaciondesdeOficinas;
        float _TiempoActualizacionTiendadesdeOficinas;
        float _TiempoActualizacionSistemaPuntoVenta;

        /// <summary>
        /// Branch code as text, filled by MObtieneSucursal and left-padded there to at least three
        /// characters.
        /// </summary>
        string _SucursalActual;

        /// <summary>
        /// Local folder scanned for *.Risc files by every send variant and by
        /// MCopiarYMoverOficinas.
        /// </summary>
        string _RutaOrigen;
        /// <summary>
        /// Local archive root. Each handled file is moved under a subfolder named after characters
        /// 7 to 12 of its file name.
        /// </summary>
        string _RutaDestino;
        /// <summary>
        /// Office destination for outgoing files, and its form depends on the transport. The share
        /// variant uses it as a directory path, and the ftp.exe variant walks it segment by segment
        /// on backslashes. FTPNET places it between the host and the file name in a URL, so it
        /// needs a leading and a trailing slash there.
        /// </summary>
        string _RutaDestinoOficinas;

        /// <summary>
        /// Local folder that receives applied update files under their final names and, during a
        /// pass, their .Tmp downloads. For the ftp.exe pulls it must end with a backslash, because
        /// the get command appends the temporary name to it with no separator.
        /// </summary>
        string _RutaDestinoActualizaciones = "";
        /// <summary>
        /// Office folder with updates for all branches. The FTPNET pull splits it at the last '/',
        /// so it must contain one. The ftp.exe pull walks it on backslashes, and the share pull
        /// treats it as a plain directory path.
        /// </summary>
        string _RutaActualizacionesOficinas = "";
        /// <summary>
        /// Office folder with updates for this branch only. It follows the same format rules as
        /// _RutaActualizacionesOficinas, and files applied from it are recorded in the same
        /// R_Actualizaciones table.
        /// </summary>
        string _RutaActualizacionesASucursaldesdeOficinas="";
        string _EjecutandoEnSucursal = "";

        /// <summary>
        /// Remote FTP folder holding point-of-sale .ZIP packages. It is split at its last '/' like
        /// the update folders.
        /// </summary>
        string _RutaActualizanSistemaPuntodeVenta = "";
        /// <summary>
        /// Local folder where downloaded .ZIP packages are kept under their final names. A package
        /// already here is never downloaded again.
        /// </summary>
        string _RutaDestinoActualizacionSistemaPV="";

        /// <summary>
        /// Timers for the share-based tasks. Each stays null until its IniciaTarea method runs, and
        /// the pass methods call Stop and Start on them directly, so running a pass method before
        /// its timer exists throws NullReferenceException.
        /// </summary>
        System.Timers.Timer TimerTarea2;
        System.Timers.Timer TimerTarea3;
        System.Timers.Timer TimerTarea4;

        /// <summary>
        /// Timer for the share pull of branch-only updates, created by IniciaTarea5 and stopped and
        /// restarted by MAct_SoloParaLaTiendaDesdeOficinas.
        /// </summary>
        System.Timers.Timer TimerTarea5;
        
        /// <summary>
        /// Timers for the ftp.exe tasks. Here the handlers, not the pass methods, stop and restart
        /// them.
        /// </summary>
        System.Timers.Timer TimerTarea2FTP;
        System.Timers.Timer TimerTarea4FTP;
        System.Timers.Timer TimerTarea5FTP;

        /// <summary>
        /// Timers for the FTPNET tasks. Both the handlers and the pass methods switch Enabled, and
        /// a pass method run before its timer is created throws NullReferenceException on its first
        /// statement.
        /// </summary>
        System.Timers.Timer TimerTarea2FTPNET;
        System.Timers.Timer TimerTarea4FTPNET;
        System.Timers.Timer TimerTarea5FTPNET;
        System.Timers.Timer TimerTarea7FTPNET;

        /// <summary>
        /// Timer for the combined ftp.exe task, which runs the send and both update pulls in a
        /// single tick.
        /// </summary>
        System.Timers.Timer TimerTarea6FTP;

        //Proceso En FTPNet
        private bool boolConectar;

        private bool Conectar
        {
            get { return boolConectar; }
            set { boolConectar = value; }
        }

        
        /// <summary>
        /// Single FTPNET helper shared by every FTPNET task. Those tasks fire on separate timers,
        /// so its methods can be entered from more than one thread-pool thread at the same time.
        /// </summary>
        FTPNET.FTPNET _FTPNET = new FTPNET.FTPNET();
        /// <summary>
        /// Full path of the Prueba.con marker. MMoverArchivo and ValidaConexion each overwrite it
        /// with the folder they were given.
        /// </summary>
        string _ArchivoTempConexion = "";

        string _PtoIpServidorFtp = "";
        /// <summary>
        /// FTP credentials. Every ftp.exe script writes them untrimmed as its second and third
        /// lines, so ftp answers its login prompts from them. FTPNET calls receive them trimmed.
        /// </summary>
        string _UsuarioFTP = "";
        string _PasswordFTP = "";

        /// <summary>
        /// Working folder for ftp.exe script (.ini) and listing (.Txt) files. Script names get a
        /// backslash added in front, while listing names are passed in with their own leading
        /// backslash, so both end up as direct children of this folder.
        /// </summary>
        string _RutaEjecucionDT = "";


        /// <summary>
        /// Starts with an empty connection string, so MObtieneCadenaCon or the ConexionServidor
        /// setter must run before any SQL work. The intervals stay 0 until assigned, and the timer
        /// constructors reject 0.
        /// </summary>
        public DT_WeldevanSucursal()
        {
            _ConexionServidor = "";
            _NombrePC = System.Environment.MachineName;
            EjecutandoEnSucursal = "SI";
        }

        //Obtiene La Cadena De Conexion Guardada Anteriormente En Risc.Con

        /*Debe Existir Risc.Con En El Directorio De La Aplicacion*/

        public void MObtieneCadenaCon()
        {

            // Risc.Con is looked for in the executable's folder, not in the current directory.
            string fn = System.Windows.Forms.Application.StartupPath;
            fn += "\\Risc.Con";

            // Without the file the connection string is reset to empty, so later Open calls fail
            // instead of reusing an earlier value.
            if (System.IO.File.Exists(fn.Trim()))
            {

                //Leer archivo
                Cipher.Cifrado _cod = new Cipher.Cifrado();
                System.IO.StreamReader sr = new System.IO.StreamReader(fn);
                // Only the first line is read. It goes through Cipher.Cifrado.DeCodifica and the
                // result becomes the connection string. An empty file gives a null line, which is
                // handed on as is.
                string linea = sr.ReadLine();
                _ConexionServidor = _cod.DeCodifica(linea);
                sr.Close();

            }
            else
            {
                _ConexionServidor = "";
            }
        }


        //Abre Una Conexion Con La Cadena De Caonexion .Con
        public SqlConnection MConectarSQL()
        {
            // Open failures are swallowed, so the returned connection may be Closed. Callers check
            // State, directly or inside the method they pass it to, and the timer handlers wrap it
            // in using so it is disposed either way.
            SqlConnection _ConexionSQL = new SqlConnection();
            _ConexionSQL.ConnectionString = _ConexionServidor;
            try
            {
                _ConexionSQL.Open();
            }
            catch (Exception)
            {
            }
            return _ConexionSQL;
        }

        /// <summary>
        /// Runs a text file of SQL, one statement per nonblank line, inside a single transaction.
        /// It returns "1" when everything committed and "0" otherwise. Example: in a three-line
        /// file whose second line fails, the first line is rolled back too, the result is "0", and
        /// the file stays for the caller to retry. A missing file or a connection that is not open
        /// also returns "0" without raising.
        /// </summary>
        public string MEjecutaArchivoSQL(string NombreFichero, SqlConnection _ConexionSQL)
        {

            // Results are status strings, and callers compare them against "1". bandera and
            // bandera2 record whether this method opened or replaced the connection, so only those
            // are closed at the end and a connection that arrived open stays open for the caller.
            string EstatusEjecucion = "0";
            string bandera = "0";
            string bandera2 = "0";

            try
            {
                // A closed connection is opened here, and if Open throws, the outer catch turns
                // that into "0". If Open returns without reaching Open state, a fresh connection
                // built from the reloaded string is used instead of the parameter. The caller's
                // own variable still refers to the original object.
                if (_ConexionSQL.State.ToString() != "Open")
                {
                    _ConexionSQL.Open();
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        bandera2 = "1";
                    }
                    else
                    {
                        if (_ConexionServidor.Length == 0)
                        {
                            MObtieneCadenaCon();
                        }

                        _ConexionSQL = MConectarSQL();
                        bandera = "1";
                    }
                }
                

                if (_ConexionSQL.State.ToString() == "Open" && System.IO.File.Exists(NombreFichero))
                {

                    // One transaction spans the whole file, so either all of its lines take effect
                    // or none do.
                    SqlTransaction sqlTran = _ConexionSQL.BeginTransaction();
                    System.IO.StreamReader myFile = null;

                    try
                    {
                        myFile = new System.IO.StreamReader(NombreFichero);
                        string TextLine = "";
                        // A single command object is reused and only its text changes per line. No
                        // parameters are involved, so each line must be a complete statement on
                        // its own.
                        SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                        while (TextLine != null)
                        {
                            TextLine = myFile.ReadLine();
                            // Whitespace-only lines are skipped rather than sent, since an empty
                            // CommandText would make ExecuteNonQuery throw and roll back the whole
                            // file.
                            if (TextLine != null && TextLine.Trim().Length != 0)
                            {

                                myCommand.CommandText = TextLine;
                                // SqlClient refuses to run a command whose Transaction is unset
                                // while its connection has a pending local transaction.
                                myCommand.Transaction = sqlTran;
                                myCommand.ExecuteNonQuery();

                            }

                        }
                    
                        // The reader is closed before Commit, so by the time "1" is returned the
                        // caller can move or rename the file.
                        myFile.Close();
                        sqlTran.Commit();
                        EstatusEjecucion = "1";
                    
                    }
                    catch (Exception)
                    {
                        // On any failing line the file is closed and every earlier line is rolled
                        // back. If Rollback itself throws, the outer catch still yields "0".
                        if (myFile != null) { myFile.Close(); }
                        sqlTran.Rollback();
                        EstatusEjecucion = "0";
                    }

                }
            }
            catch (Exception)
            {
                // Covers Open, BeginTransaction and Rollback failures, so this method reports
                // errors only through its return value.
                EstatusEjecucion = "0";
            }

            // Only a connection opened or created here is closed. In the replaced case it is the
            // new connection that gets closed, not the caller's.
            if (bandera =="1")
            {
                _ConexionSQL.Close();
            }
            if (bandera2 =="1")
            {
                _ConexionSQL.Close();
            }

            return EstatusEjecucion;


        }

        /// <summary>
        /// Moves one file into a folder, creating the folder if needed. It does nothing when the
        /// source is missing or a file of the same name is already there, and the source then stays
        /// put. After a move, if the Prueba.con marker exists in that folder, the web service's
        /// ConvierteArchivo is called. If that call fails, the marker is deleted, so later moves
        /// skip the call until ValidaConexion recreates it.
        /// </summary>
        public void MMoverArchivo(string _ArchivoOrigen, string _DirectorioDestino)
        {
            // Shares the marker field with ValidaConexion. Both build it from their folder
            // argument, so they see the same marker only when given the same folder.
            _ArchivoTempConexion = _DirectorioDestino + "\\Prueba.con";

            if (System.IO.File.Exists(_ArchivoOrigen))
            {

                System.IO.FileInfo fiArchivoOrigen = new System.IO.FileInfo(_ArchivoOrigen);
                if (!System.IO.Directory.Exists(_DirectorioDestino))
                {
                    System.IO.Directory.CreateDirectory(_DirectorioDestino);
                }
                // The moved file keeps its original name.
                string archivodestino = System.IO.Path.Combine(_DirectorioDestino, fiArchivoOrigen.Name);
                if (!System.IO.File.Exists(archivodestino))
                {
                    System.IO.File.Move(_ArchivoOrigen, archivodestino);

                    if (System.IO.File.Exists(_ArchivoTempConexion))
                    {
                        
                        try
                        {
                            global::DT_WeldevanSucursal.WSConexion.Service1 _WS = new global::DT_WeldevanSucursal.WSConexion.Service1();
                            _WS.ConvierteArchivo();
                        }
                        catch(Exception)
                        {
                            System.IO.File.Delete(_ArchivoTempConexion);
                        }
                    
                    }
                }
            }


        }

        /// <summary>
        /// Calls the WebReference service's PruebaConexion and reflects the reply as the Prueba.con
        /// marker in the given folder. Reply "1" creates the file if absent, and any other number
        /// deletes it. Any exception, such as an unreachable service or a non-numeric reply raising
        /// FormatException, also deletes it if present. Example: reply "0" removes a marker left by
        /// an earlier "1".
        /// </summary>
        public void ValidaConexion(string _DirectorioDestino)
        {

            int statusconversion = 0;
            _ArchivoTempConexion = _DirectorioDestino + "\\Prueba.con";

            try
            {
                global::DT_WeldevanSucursal.WebReference.Service1 _WS = new global::DT_WeldevanSucursal.WebReference.Service1();
                string str1 = _WS.PruebaConexion();

                statusconversion = Convert.ToInt32(str1);
               
                
                if (statusconversion == 1)
                {
                    if (!System.IO.File.Exists(_ArchivoTempConexion))
                    {
                        // Create returns an open stream. Closing it at once leaves an empty file
                        // that other code can open.
                        System.IO.File.Create(_ArchivoTempConexion).Close();
                    }
                }
                else
                {
                    if (System.IO.File.Exists(_ArchivoTempConexion))
                    {
                        System.IO.File.Delete(_ArchivoTempConexion);
                    }
                    
                }

            }
            catch (Exception)
            {
                if (System.IO.File.Exists(_ArchivoTempConexion))
                {
                    System.IO.File.Delete(_ArchivoTempConexion);
                }
            }

        }

        /// <summary>
        /// Share-based send. Each *.Risc file in the local folder is delivered to the office
        /// folder, then archived under a per-branch subfolder. A file is archived only after the
        /// office copy exists, whether copied now or found already there. A pass interrupted
        /// between the two steps therefore finishes the archive on the next pass without copying
        /// again.
        /// </summary>
        public void MCopiarYMoverSucursal(string _DirectorioOrigen, string _SubDirectorioDestinoLocal, string _DirectorioDestinoServidor)
        {

            // The timer is stopped for the whole pass and started again at the end. If something
            // throws first, this method's Start is skipped and tarea2's finally restarts the timer
            // instead.
            TimerTarea2.Stop();

            if (System.IO.Directory.Exists(_DirectorioOrigen))
            {
                if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                {
                    System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                }

                // "1" means the office folder exists or could be created now. When the share
                // cannot be reached, CreateDirectory throws and the pass sends nothing.
                string EstaActiva = "0";

                //Intenta Verificar Si Sigue Activa la Direccion Destino
                if (!System.IO.Directory.Exists(_DirectorioDestinoServidor))
                {
                    try
                    {
                        System.IO.Directory.CreateDirectory(_DirectorioDestinoServidor);
                        EstaActiva = "1";
                    }
                    catch (Exception)
                    {
                        EstaActiva = "0";
                    }

                }
                else
                {
                    EstaActiva = "1";
                }

                if (EstaActiva == "1")
                {

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));

                    //' Obtiene Un Array Con los Archivos Que Se Encuentra En la Carpeta Direcion de Salida y Ordenamos
                    string[] Files = System.IO.Directory.GetFiles(_DirectorioOrigen, "*.Risc");

                    // GetFiles returns full paths in no guaranteed order. They are reduced to file
                    // names here and sorted through the DataView below.
                    foreach (string _Archivoel in Files)
                    {
                        _DtDatos.Rows.Add(new object[] { System.IO.Path.GetFileName(_Archivoel) });
                    }

                    // The filter keeps every name except a literal '*', since only LIKE treats '*'
                    // as a wildcard. The sort orders rows by name ascending, so files go out in
                    // name order.
                    System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                    foreach (System.Data.DataRowView selectedrow in dv)
                    {

                        string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                        // Characters 7 to 12 of the name choose the archive subfolder, e.g.
                        // ABCDEFG123456X.Risc goes under "123456". A name shorter than 13
                        // characters makes Substring throw, which ends the pass for that file and
                        // every later one.
                        string SubDirectorioDestinoLocal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen.Substring(7, 6));//7 posicion donde empieza el numero de sucursal, 6 el total de digitos del numero de sucursal
                        
                        
                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                        {
                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                        }

                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen, ArchivoOrigen);
                        string ArchivoDestinoServidor = System.IO.Path.Combine(_DirectorioDestinoServidor, ArchivoOrigen);
                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                        string banderacopia = "0";

                        // A file already present on the office side counts as delivered, so it is
                        // never copied twice. A failed copy leaves banderacopia at "0" and the
                        // file in place for the next pass.
                        if (!System.IO.File.Exists(ArchivoDestinoServidor))
                        {
                            //Copiar Archivo Servidor
                            try
                            {
                                System.IO.File.Copy(ArchivoOrigenPath, ArchivoDestinoServidor);
                                banderacopia = "1";
                            }
                            catch
                            {
                                banderacopia = "0";
                            }
                        }
                        else
                        {
                            banderacopia = "1";
                        }

                        //Copia Exitosa
                        if (banderacopia ==  "1")
                        {
                            // The file is moved into the archive when the archive has no file of
                            // that name. Otherwise the duplicate source is deleted. Errors are
                            // swallowed and leave the source for the next pass.
                            if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                            {
                                try
                                {
                                    System.IO.File.Move(ArchivoOrigenPath, ArchivoDestinoLocalPath);
                                }
                                catch
                                { }
                            }
                            else
                            {
                                try
                                {
                                    System.IO.File.Delete(ArchivoOrigenPath);
                                }
                                catch
                                { }
                            }
                        }

                        //fin copia, mover
                    }
                }
            }

            TimerTarea2.Start();
        }
        
        /// <summary>
        /// Runs each *.Risc file in the source folder as SQL through MEjecutaArchivoSQL. When a
        /// file commits, it is moved into the archive subfolder chosen by characters 7 to 12 of its
        /// name. A file whose archive copy already exists is deleted without running. A file whose
        /// SQL fails stays in place and is retried on every later pass.
        /// </summary>
        public void MCopiarYMoverOficinas(string _DirectorioOrigen, string _SubDirectorioDestinoLocal)
        {

            TimerTarea3.Stop();

            if (System.IO.Directory.Exists(_DirectorioOrigen))
            {
                if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                {
                    System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                }

                System.Data.DataTable _DtDatos3 = new System.Data.DataTable();

                _DtDatos3.Columns.Add("Archivo", typeof(string));

                //' Obtiene Un Array Con los Archivos Que Se Encuentra En la Carpeta Direcion de Salida y Ordenamos
                string[] Files = System.IO.Directory.GetFiles(_DirectorioOrigen, "*.Risc");

                foreach (string _Archivoel in Files)
                {
                    _DtDatos3.Rows.Add(new object[] { System.IO.Path.GetFileName(_Archivoel) });
                }

                System.Data.DataView dv = new System.Data.DataView(_DtDatos3, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                // One connection object serves the whole pass. If it arrives closed,
                // MEjecutaArchivoSQL opens and closes it around each file, and using disposes it
                // when the pass ends.
                using (SqlConnection _ConexionSQL3 = MConectarSQL())
                {
                    foreach (System.Data.DataRowView selectedrow in dv)
                    {

                        string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                        // Same 13-character minimum as the send pass. A shorter name throws and
                        // ends this pass, and tarea3's finally restarts the timer.
                        string SubDirectorioDestinoLocal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen.Substring(7, 6));//7 posicion donde empieza el numero de sucursal, 6 el total de digitos del numero de sucursal
                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                        {
                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                        }

                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen, ArchivoOrigen);
                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                        {
                            try
                            {
                            
                                // This pass keeps no database log, so the move is the only sign
                                // that a file has run. A file leaves the inbox only when its SQL
                                // committed.
                                if(MEjecutaArchivoSQL(ArchivoOrigenPath, _ConexionSQL3) == "1")
                                {
                                    System.IO.File.Move(ArchivoOrigenPath, ArchivoDestinoLocalPath);
                                }
                            }
                            catch
                            {
                            }
                        }
                        else
                        {
                            try
                            {
                                System.IO.File.Delete(ArchivoOrigenPath);
                            }
                            catch
                            {
                            }
                        }

                    }
                }

            }

            TimerTarea3.Start();

        }

        //Crea El Timer y Lo Inicia 1
        public void IniciaTarea2()
        {
            // The interval is read from TiempoRefresh at this moment, so changing the property
            // later does not affect the running timer. AutoReset keeps it firing, and the pass
            // stops it while it works. Calling this again replaces the field without stopping the
            // earlier timer.
            TimerTarea2 = new System.Timers.Timer(this.TiempoRefresh);
            TimerTarea2.AutoReset = true;
            TimerTarea2.Elapsed += (new System.Timers.ElapsedEventHandler(tarea2));
            TimerTarea2.Start();
        }

        //Crea El Timer y Lo Inicia 1
        public void IniciaTarea3()
        {
            // Same setup for the inbox pass MCopiarYMoverOficinas, on the same TiempoRefresh
            // interval as task 2.
            TimerTarea3 = new System.Timers.Timer(this.TiempoRefresh);
            TimerTarea3.AutoReset = true;
            TimerTarea3.Elapsed += (new System.Timers.ElapsedEventHandler(tarea3));
            TimerTarea3.Start();
        }

        /// <summary>
        /// Elapsed runs on a thread-pool thread. The finally restarts the timer even when the pass
        /// throws partway, because the pass's own Start at its end is then skipped.
        /// </summary>
        private void tarea2(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                MCopiarYMoverSucursal(this.RutaOrigen, this.RutaDestino, this.RutaDestinoOficinas);
            }
            finally
            {
                TimerTarea2.Start();
            }
        }

        //Crea El Timer y Lo Inicia 5
        public void IniciaTarea2FTP()
        {
            // Timer for the ftp.exe send. Unlike task 2, the handler stops and restarts it, not
            // the pass.
            TimerTarea2FTP = new System.Timers.Timer(this.TiempoRefresh);
            TimerTarea2FTP.AutoReset = true;
            TimerTarea2FTP.Elapsed += (new System.Timers.ElapsedEventHandler(tarea2FTP));
            TimerTarea2FTP.Start();
        }

        private void tarea2FTP(object sender, System.Timers.ElapsedEventArgs e)
        {
            // The timer is stopped when the pass starts and started again in finally, so the next
            // interval counts from the end of this pass.
            TimerTarea2FTP.Stop();

            try
            {
                FTPMCopiarYMoverSucursal(this.RutaOrigen, this.RutaDestino, this.RutaDestinoOficinas);
            }
            finally
            {
                TimerTarea2FTP.Start();
            }
        }

        //Crea El Timer y Lo Inicia 5
        public void IniciaTarea4FTP()
        {
            // Timer for the ftp.exe pull of updates for all branches, on
            // TiempoActualizaciondesdeOficinas.
            TimerTarea4FTP = new System.Timers.Timer(this.TiempoActualizaciondesdeOficinas);
            TimerTarea4FTP.AutoReset = true;
            TimerTarea4FTP.Elapsed += (new System.Timers.ElapsedEventHandler(tarea4FTP));
            TimerTarea4FTP.Start();
        }

        private void tarea4FTP(object sender, System.Timers.ElapsedEventArgs e)
        {
            TimerTarea4FTP.Stop();

            try
            {
                // A fresh connection is made per tick and disposed at the end. MConectarSQL may
                // return it closed, in which case the pass opens it itself.
                using (SqlConnection _ConexionSQL4 = MConectarSQL())
                {
                    FTPMActualizacionesDesdeOficina(this.RutaActualizacionesOficinas, this.RutaDestinoActualizaciones, _ConexionSQL4);
                }
            }
            catch
            {
            }

            // Any exception from the pass was dropped by the empty catch, and this Start sits
            // after the catch, so it always runs.
            TimerTarea4FTP.Start();
        }

        //Crea El Timer y Lo Inicia 4
        public void IniciaTarea5FTP()
        {
            // Timer for the ftp.exe pull of branch-only updates, on
            // TiempoActualizacionTiendadesdeOficinas.
            TimerTarea5FTP = new System.Timers.Timer(this.TiempoActualizacionTiendadesdeOficinas);
            TimerTarea5FTP.AutoReset = true;
            TimerTarea5FTP.Elapsed += (new System.Timers.ElapsedEventHandler(tarea5FTP));
            TimerTarea5FTP.Start();
        }

        private void tarea5FTP(object sender, System.Timers.ElapsedEventArgs e)
        {
            TimerTarea5FTP.Stop();

            try
            {
                using (SqlConnection _ConexionSQL5 = MConectarSQL())
                {
                    FTPMAct_SoloParaLaTiendaDesdeOficinas(this.RutaActualizacionesASucursaldesdeOficinas, this.RutaDestinoActualizaciones, _ConexionSQL5);
                }
            }
            catch
            {
            }

            TimerTarea5FTP.Start();
        }

        //Crea El Timer y Lo Inicia 4
        public void IniciaTarea6FTP()
        {
            // Combined ftp.exe task on TiempoRefresh. It writes the same ComandosFTP*.ini and
            // ListaArchivos*.Txt names as tasks 2FTP, 4FTP and 5FTP. Running it alongside them
            // would let two ftp runs overwrite each other's files.
            TimerTarea6FTP = new System.Timers.Timer(this.TiempoRefresh);
            TimerTarea6FTP.AutoReset = true;
            TimerTarea6FTP.Elapsed += (new System.Timers.ElapsedEventHandler(tarea6FTP));
            TimerTarea6FTP.Start();
        }

        private void tarea6FTP(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Each of the three steps has its own try, so a failed send does not skip the pulls.
            // They run one after another on this thread in the order send, all-branch updates,
            // branch-only updates.
            TimerTarea6FTP.Stop();

            try
            {
                FTPMCopiarYMoverSucursal(this.RutaOrigen, this.RutaDestino, this.RutaDestinoOficinas);
            }
            catch
            {
            }

            try
            {
                // Each pull gets its own connection, disposed before the next step starts.
                using (SqlConnection _ConexionSQL6 = MConectarSQL())
                {
                    FTPMActualizacionesDesdeOficina(this.RutaActualizacionesOficinas, this.RutaDestinoActualizaciones, _ConexionSQL6);
                }
            }
            catch
            {
            }

            try
            {
                using (SqlConnection _ConexionSQL5 = MConectarSQL())
                {
                    FTPMAct_SoloParaLaTiendaDesdeOficinas(this.RutaActualizacionesASucursaldesdeOficinas, this.RutaDestinoActualizaciones, _ConexionSQL5);
                }
            }
            catch
            {
            }

            TimerTarea6FTP.Start();
        }

        //Crea El Timer y Lo Inicia 5FTPNet
        public void IniciaTarea2FTPNET()
        {
            // Setting Enabled to true has the same effect as Start. The FTPNET handlers and passes
            // use Enabled throughout.
            TimerTarea2FTPNET = new System.Timers.Timer(this.TiempoRefresh);
            TimerTarea2FTPNET.AutoReset = true;
            TimerTarea2FTPNET.Elapsed += (new System.Timers.ElapsedEventHandler(tarea2FTPNET)); 
            TimerTarea2FTPNET.Enabled = true;
        }

        /// <summary>
        /// The pass disables the timer on entry and re-enables it at its end. Both catch and
        /// finally re-enable it in case the pass threw in between, and the exception itself is
        /// discarded.
        /// </summary>
        private void tarea2FTPNET(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                FTPNET_MCopiarYMoverSucursal(this.RutaOrigen, this.RutaDestino, this.RutaDestinoOficinas);
            }
            catch
            {
                if (!TimerTarea2FTPNET.Enabled)
                {
                    TimerTarea2FTPNET.Enabled = true;
                }
            }
            finally
            {
                if (!TimerTarea2FTPNET.Enabled)
                {
                    TimerTarea2FTPNET.Enabled = true;
                }
            }
        }

        //Crea El Timer y Lo Inicia 5FTPNet
        public void IniciaTarea4FTPNET()
        {
            // Timer for the FTPNET pull of updates for all branches, on
            // TiempoActualizaciondesdeOficinas.
            TimerTarea4FTPNET = new System.Timers.Timer(this.TiempoActualizaciondesdeOficinas);
            TimerTarea4FTPNET.AutoReset = true;
            TimerTarea4FTPNET.Elapsed += (new System.Timers.ElapsedEventHandler(tarea4FTPNET));
            TimerTarea4FTPNET.Enabled = true;
        }

        private void tarea4FTPNET(object sender, System.Timers.ElapsedEventArgs e)
        {

            try
            {
                using (SqlConnection _ConexionSQL4 = MConectarSQL())
                {
                    FTPNET_MActualizacionesDesdeOficina(this.RutaActualizacionesOficinas, this.RutaDestinoActualizaciones, _ConexionSQL4);
                }
            }
            catch
            {
                // Re-enables the timer after a failure, for example when the folder path has no
                // '/' and the pass's Substring throws.
                TimerTarea4FTPNET.Enabled = true;
            }
            finally
            {
                if (!TimerTarea4FTPNET.Enabled) { TimerTarea4FTPNET.Enabled = true; }
            }

        }

        //Crea El Timer y Lo Inicia 7FTPNet
        public void IniciaTarea5FTPNET()
        {
            // Timer for the FTPNET pull of branch-only updates, on
            // TiempoActualizacionTiendadesdeOficinas.
            TimerTarea5FTPNET = new System.Timers.Timer(this.TiempoActualizacionTiendadesdeOficinas);
            TimerTarea5FTPNET.AutoReset = true;
            TimerTarea5FTPNET.Elapsed += (new System.Timers.ElapsedEventHandler(tarea5FTPNET));
            TimerTarea5FTPNET.Enabled = true;
        }

        private void tarea5FTPNET(object sender, System.Timers.ElapsedEventArgs e)
        {

            try
            {
                using (SqlConnection _ConexionSQL5 = MConectarSQL())
                {
                    FTPNET_MAct_SoloParaLaTiendaDesdeOficinas(this.RutaActualizacionesASucursaldesdeOficinas, this.RutaDestinoActualizaciones, _ConexionSQL5);
                }
            }
            catch
            {
                if (!TimerTarea5FTPNET.Enabled) { TimerTarea5FTPNET.Enabled = true; }
            }
            finally
            {
                if (!TimerTarea5FTPNET.Enabled) { TimerTarea5FTPNET.Enabled = true; }
            }
        }

        //Crea El Timer y Lo Inicia 7FTPNet
        public void IniciaTarea7FTPNET()
        {
            // Timer for the FTPNET download of point-of-sale .ZIP packages, on
            // TiempoActualizacionSistemaPuntoVenta.
            TimerTarea7FTPNET = new System.Timers.Timer(this.TiempoActualizacionSistemaPuntoVenta);
            TimerTarea7FTPNET.AutoReset = true;
            TimerTarea7FTPNET.Elapsed += (new System.Timers.ElapsedEventHandler(tarea7FTPNET));
            TimerTarea7FTPNET.Enabled = true;
        }

        private void tarea7FTPNET(object sender, System.Timers.ElapsedEventArgs e)
        {

            try
            {
                // A connection is needed even though no SQL file is run. The pass reads the branch
                // keys and records each package in R_ActualizaSistemas.
                using (SqlConnection _ConexionSQL7 = MConectarSQL())
                {
                    FTPNET_MAct_SistemaPuntodeVenta(this.RutaActualizanSistemaPuntodeVenta, this.RutaDestinoActualizacionSistemaPV, _ConexionSQL7);
                }
            }
            catch
            {
                if (!TimerTarea7FTPNET.Enabled) { TimerTarea7FTPNET.Enabled = true; }
            }
            finally
            {
                if (!TimerTarea7FTPNET.Enabled) { TimerTarea7FTPNET.Enabled = true; }
            }
        }

        /// <summary>
        /// FTPNET send. Each local *.Risc file is uploaded under a .Tmp name and renamed on the
        /// server to its real name. Only after both succeed is the local file archived under the
        /// subfolder from characters 7 to 12. A file whose upload or rename fails is skipped with
        /// continue and stays for the next pass. No office-side existence check is made, so such a
        /// file is uploaded again on each pass until it gets archived.
        /// </summary>
        public void FTPNET_MCopiarYMoverSucursal(string _DirectorioOrigen, string _SubDirectorioDestinoLocal, string _DirectorioDestinoServidor)
        {

            // The timer is disabled for the whole pass. If a Substring below throws, the re-enable
            // at the end is skipped, and tarea2FTPNET's catch and finally turn the timer back on.
            TimerTarea2FTPNET.Enabled = false;

            if (System.IO.Directory.Exists(_DirectorioOrigen))
            {
                if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                {
                    System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                }

                System.Data.DataTable _DtDatos = new System.Data.DataTable();

                _DtDatos.Columns.Add("Archivo", typeof(string));

                //' Obtiene Un Array Con los Archivos Que Se Encuentra En la Carpeta Direcion de Salida y Ordenamos
                string[] Files = System.IO.Directory.GetFiles(_DirectorioOrigen, "*.Risc");

                foreach (string _Archivoel in Files)
                {
                    _DtDatos.Rows.Add(new object[] { System.IO.Path.GetFileName(_Archivoel) });
                }

                System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                foreach (System.Data.DataRowView selectedrow in dv)
                {

                    string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                    // The archive subfolder comes from characters 7 to 12, e.g.
                    // ABCDEFG123456X.Risc goes under "123456". Shorter names throw and end the
                    // pass.
                    string SubDirectorioDestinoLocal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen.Substring(7, 6));//7 posicion donde empieza el numero de sucursal, 6 el total de digitos del numero de sucursal
                    if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                    {
                        System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                    }

                    string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen, ArchivoOrigen);
                    string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                    //Se copia el archivo a oficinas

                    string banderaCopia = "0";

                    // The file is uploaded under a temporary name and then renamed, so it appears
                    // under its .Risc name on the server only once the upload is complete.
                    try
                    {
                        //Se Copia el archivo a backup en Oficinas
                        if (FTPNET_CopiarArchivosSucursalAOficinas(ArchivoOrigenPath, ArchivoOrigen) == 1)
                        {
                            string Origen = "";
                            string NombreArchivo = "";

                            Origen = "ftp://";
                            Origen += PtoIpServidorFtp.Trim();
                            Origen += this.RutaDestinoOficinas.Trim();
                            // Temporary remote name: the last five characters (".Risc") are
                            // replaced by ".Tmp", e.g. ABCDEFG123456X.Risc becomes
                            // ABCDEFG123456X.Tmp. It has to equal the name
                            // FTPNET_CopiarArchivosSucursalAOficinas used for the upload.
                            Origen += ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";
                            NombreArchivo = ArchivoOrigen.Trim();

                            // RenombraSucursalaOficinas gets the full temporary URL and the final
                            // name. A false result skips the file, which stays local and is
                            // uploaded again next pass.
                            if (_FTPNET.RenombraSucursalaOficinas(Origen, NombreArchivo, UsuarioFTP.Trim(), PasswordFTP.Trim()))
                            {
                                banderaCopia = "1";
                            }
                            else
                            {
                                banderaCopia = "0";
                                continue;
                            }

                        }
                        else
                        {
                            banderaCopia = "0";
                            continue;
                        }
                    }
                    catch
                    {
                        banderaCopia = "0";
                        continue;
                    }


                    //Copia Exitosa
                    if (banderaCopia == "1")
                    {
                        // The local file is moved into the archive, or deleted if the archive
                        // already has one of that name. Errors leave it for the next pass.
                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                        {
                            try
                            {
                                System.IO.File.Move(ArchivoOrigenPath, ArchivoDestinoLocalPath);
                            }
                            catch
                            { 
                            }
                        }
                        else
                        {
                            try
                            {
                                System.IO.File.Delete(ArchivoOrigenPath);
                            }
                            catch
                            {
                            }
                        }
                    }
                }
            }

            // The timer is re-enabled here only when the pass completes. The handler covers the
            // exception paths.
            if (!TimerTarea2FTPNET.Enabled)
            {
                TimerTarea2FTPNET.Enabled = true;
            }
        }

        /// <summary>
        /// Sends one local file to the office folder through the helper's Descargar_Archivo, under
        /// the .Tmp name. It returns 1 when the helper reports true, and 0 when it reports false or
        /// the local path is blank. Helper exceptions are not caught here; the send pass catches
        /// them.
        /// </summary>
        public int FTPNET_CopiarArchivosSucursalAOficinas(string strPath_Origen, string strnombrearchivo)
        {

            if (strPath_Origen.Trim().Length > 0)
            {
                //recibe archivo origen ; carpeta destino fisico y carpeta destino fisico
                string RutaDestino = "";

                RutaDestino = "ftp://";
                RutaDestino += this.PtoIpServidorFtp.Trim();
                RutaDestino += this.RutaDestinoOficinas.Trim();
                // The URL is the host, then RutaDestinoOficinas, then the file name with its last
                // five characters replaced by ".Tmp". RutaDestinoOficinas therefore has to start
                // and end with '/' for the parts to join.
                RutaDestino += strnombrearchivo.Substring(0, strnombrearchivo.Length - 5) + ".Tmp";

                if (_FTPNET.Descargar_Archivo(strPath_Origen, RutaDestino))
                {
                    return 1;
                }
                else
                {
                    return 0;
                }

            }
                return 0;
        }

        /// <summary>
        /// FTPNET pull of updates for all branches. It checks that the remote folder exists, lists
        /// it and marks names already recorded in R_Actualizaciones. Each remaining .RISC file not
        /// present locally is downloaded to a .Tmp file, run as SQL, renamed to its final name and
        /// recorded. A file is recorded only after its SQL commits, so failures are retried on
        /// later passes.
        /// </summary>
        public void FTPNET_MActualizacionesDesdeOficina(string _DirectorioOrigenOficinas,string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            {
                // The timer stays disabled for the pass. An exception skips the re-enable at the
                // end, and tarea4FTPNET's catch and finally restore it.
                TimerTarea4FTPNET.Enabled = false;

                int Estatus = 0;
                string RutaDestino = "";

                //verifica directorio exista en svr
                RutaDestino = "ftp://";
                RutaDestino += this.PtoIpServidorFtp.Trim();
                // The parent URL is everything before the last '/', e.g. "/ofi/act" gives parent
                // "/ofi" and folder name "act". A path with no '/' makes LastIndexOf return -1 and
                // Substring throw, ending the pass.
                RutaDestino += _DirectorioOrigenOficinas.Trim().Substring(0, _DirectorioOrigenOficinas.Trim().LastIndexOf("/"));

                // The folder name is the text after the last '/', so a trailing slash leaves it
                // empty.
                string NomCarpetaSvr = _DirectorioOrigenOficinas.Trim().Substring(_DirectorioOrigenOficinas.Trim().LastIndexOf("/") + 1, (_DirectorioOrigenOficinas.Trim().Length) - (_DirectorioOrigenOficinas.Trim().LastIndexOf("/") + 1));


                if (_FTPNET.ValidaDirectorioFTP(RutaDestino, NomCarpetaSvr, UsuarioFTP.Trim(), PasswordFTP.Trim()))
                {
                    if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                    {
                        System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                    }

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));
                    _DtDatos.Columns.Add("Estatus", typeof(string));

                    RutaDestino = "ftp://";
                    RutaDestino += this.PtoIpServidorFtp.Trim();
                    RutaDestino += _DirectorioOrigenOficinas.Trim();

                    // The helper's table replaces the one built just above. The checks below read
                    // its Archivo and Estatus columns and treat Estatus "0" as pending.
                    _DtDatos = _FTPNET.ObtieneArchivosCarpetasFTP(RutaDestino, UsuarioFTP.Trim(), PasswordFTP.Trim());

                    // A closed connection is opened here, and an Open failure throws out of the
                    // pass. The replace-and-reload branch runs only when Open returns without
                    // reaching Open state.
                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                            _ConexionSQL = MConectarSQL();
                        }
                    }

                    SqlCommand myCommand;
                    SqlDataReader myReader;
                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        myCommand = new SqlCommand("", _ConexionSQL);
                        // If several rows have t_suc != 0, the loop keeps the last one read. With
                        // no row, both keys stay empty and are inserted that way.
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        myCommand = new SqlCommand("", _ConexionSQL);
                        // Every applied name is compared with every listed file. The match is
                        // exact and case-sensitive, with the database value trimmed and the listed
                        // name used as is.
                        myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();

                            //revisa los items cargados y los identifica como ya actualizados
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();

                        // Estatus 1 means the applied-list check ran. Without an open connection
                        // nothing is downloaded this pass.
                        Estatus = 1;
                    }
                    else
                    {
                        Estatus = 0;
                    }


                    //Lee los items cargados en Oficinas y Los Que No esten actualizados los Carga

                    if (Estatus == 1)
                    {
                        // Pending files are processed in ascending name order.
                        System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                        foreach (System.Data.DataRowView selectedrow in dv)
                        {

                            if (selectedrow["Estatus"].ToString().Trim() == "0")
                            {
                                string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();

                                // The extension is taken from the first dot, so "A.B.Risc" yields
                                // ".B.RISC" and is skipped. Names without a dot, or starting with
                                // one, are skipped as well. ToUpper makes the comparison
                                // case-insensitive.
                                if (ArchivoOrigen.IndexOf(".") > 0)
                                {
                                    if (ArchivoOrigen.Trim().Substring(ArchivoOrigen.IndexOf("."), (ArchivoOrigen.Trim().Length) - (ArchivoOrigen.IndexOf("."))).ToUpper() == ".RISC")
                                    {
                                        
                                        string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal.Trim();
                                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                                        {
                                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                                        }

                                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigenOficinas, ArchivoOrigen);
                                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen);
                                        // Temporary name: the five-character ".Risc" ending is
                                        // replaced, e.g. UPD001.Risc becomes UPD001.Tmp. It sits
                                        // in the same local folder as the final file.
                                        string DestLocalPath = ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";
                                        string ArchivoDestinoLocalPathTemporal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, DestLocalPath);

                                        // A local file with the final name counts as already
                                        // applied, so the file is skipped even without a database
                                        // record.
                                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                                        {
                                            //Copiar archivo

                                            try
                                            {

                                                string Origen = "";
                                                Origen = "ftp://";
                                                Origen += this.PtoIpServidorFtp.Trim();
                                                Origen += _DirectorioOrigenOficinas.Trim();
                                                Origen += "/";
                                                Origen += ArchivoOrigen;

                                                // A .Tmp left by an earlier failed pass is removed,
                                                // so the download starts from an empty file.
                                                if (System.IO.File.Exists(ArchivoDestinoLocalPathTemporal))
                                                {
                                                    System.IO.File.Delete(ArchivoDestinoLocalPathTemporal);
                                                }

                                                string EstatusDescarga = "0";
                                                //Descargo el archivo
                                                if (_FTPNET.CopiaOficinasAtienda(Origen, ArchivoDestinoLocalPathTemporal))
                                                {
                                                    EstatusDescarga = "1";
                                                }

                                                //Realizar Modificacion en la Base de Datos
                                                if (EstatusDescarga == "1")
                                                {
                                                    // A file whose SQL fails keeps its .Tmp copy and
                                                    // gets no record. The next pass deletes it,
                                                    // downloads it again and retries.
                                                    if (MEjecutaArchivoSQL4(ArchivoDestinoLocalPathTemporal, _ConexionSQL) =="1")
                                                    {
                                                    // The file is renamed first and then recorded, and
                                                    // the insert runs only if the rename succeeded. Any
                                                    // exception in this block is swallowed, and the loop
                                                    // moves on to the next file.
                                                    System.IO.File.Move(ArchivoDestinoLocalPathTemporal, ArchivoDestinoLocalPath);

                                                    myCommand = new SqlCommand("", _ConexionSQL);

                                                    // Parameterised insert keyed by the branch company
                                                    // and number read above. A_Fecha comes from the
                                                    // server's getdate(), and A_Archivo holds the same
                                                    // trimmed name the applied-list check compares
                                                    // against.
                                                    myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                                    myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                                    myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                                    myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                                    // The insert runs through ExecuteReader. Closing the
                                                    // reader at once frees the connection for the next
                                                    // command, since without MARS only one open reader
                                                    // per connection is allowed.
                                                    myReader = myCommand.ExecuteReader();
                                                    myReader.Close();

                                                    }
                                                }
  
                                            }
                                            catch
                                            {
                                            }
                                        }

                                    }
                                }
                            }
                        }
                    }

                }
            }

            // Re-enabled only when the pass ends normally.
            if (!TimerTarea4FTPNET.Enabled)
            {
                TimerTarea4FTPNET.Enabled = true;
            }

        }

        /// <summary>
        /// Same pull as FTPNET_MActualizacionesDesdeOficina, applied to the branch-only folder and
        /// driven by TimerTarea5FTPNET. It reads and writes the same R_Actualizaciones table, so a
        /// name applied from either folder counts as applied for both.
        /// </summary>
        public void FTPNET_MAct_SoloParaLaTiendaDesdeOficinas(string _DirectorioOrigen_OficinasASucursal, string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            {
                TimerTarea5FTPNET.Enabled = false;

                int Estatus = 0;
                string RutaDestino = "";

                //verifica directorio exista en svr
                RutaDestino = "ftp://";
                RutaDestino += this.PtoIpServidorFtp.Trim();
                // Splitting at the last '/' gives the parent URL and folder name, e.g. "/ofi/suc"
                // gives "/ofi" and "suc". A path with no '/' throws and ends the pass.
                RutaDestino += _DirectorioOrigen_OficinasASucursal.Trim().Substring(0, _DirectorioOrigen_OficinasASucursal.Trim().LastIndexOf("/"));

                string NomCarpetaSvr = _DirectorioOrigen_OficinasASucursal.Trim().Substring(_DirectorioOrigen_OficinasASucursal.Trim().LastIndexOf("/") + 1, (_DirectorioOrigen_OficinasASucursal.Trim().Length) - (_DirectorioOrigen_OficinasASucursal.Trim().LastIndexOf("/") + 1));


                if (_FTPNET.ValidaDirectorioFTP(RutaDestino, NomCarpetaSvr, UsuarioFTP.Trim(), PasswordFTP.Trim()))
                {
                    if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                    {
                        System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                    }

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));
                    _DtDatos.Columns.Add("Estatus", typeof(string));

                    RutaDestino = "ftp://";
                    RutaDestino += this.PtoIpServidorFtp.Trim();
                    RutaDestino += _DirectorioOrigen_OficinasASucursal.Trim();

                    // The helper's listing replaces the local table, and its Estatus values seed
                    // the pending check.
                    _DtDatos = _FTPNET.ObtieneArchivosCarpetasFTP(RutaDestino, UsuarioFTP.Trim(), PasswordFTP.Trim());

                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                            _ConexionSQL = MConectarSQL();
                        }
                    }

                    SqlCommand myCommand;
                    SqlDataReader myReader;
                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        // This applied list is the same one the all-branch pull uses, so a file
                        // name present in both folders is applied only once.
                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();

                            //revisa los items cargados y los identifica como ya actualizados
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();

                        Estatus = 1;
                    }
                    else
                    {
                        Estatus = 0;
                    }


                    //Lee los items cargados en Oficinas y Los Que No esten actualizados los Carga

                    if (Estatus == 1)
                    {
                        System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                        foreach (System.Data.DataRowView selectedrow in dv)
                        {

                            if (selectedrow["Estatus"].ToString().Trim() == "0")
                            {
                                string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();

                                if (ArchivoOrigen.IndexOf(".") > 0)
                                {
                                    // Only names whose text from the first dot is .RISC, in any
                                    // case, are downloaded.
                                    if (ArchivoOrigen.Trim().Substring(ArchivoOrigen.IndexOf("."), (ArchivoOrigen.Trim().Length) - (ArchivoOrigen.IndexOf("."))).ToUpper() == ".RISC")
                                    {

                                        string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal.Trim();
                                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                                        {
                                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                                        }

                                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen_OficinasASucursal, ArchivoOrigen);
                                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen);
                                        // Temporary local name, built by cutting the five
                                        // characters of ".Risc" and adding ".Tmp".
                                        string DestLocalPath = ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";
                                        string ArchivoDestinoLocalPathTemporal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, DestLocalPath);

                                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                                        {
                                            //Copiar archivo

                                            try
                                            {

                                                string Origen = "";
                                                Origen = "ftp://";
                                                Origen += this.PtoIpServidorFtp.Trim();
                                                Origen += _DirectorioOrigen_OficinasASucursal.Trim();
                                                Origen += "/";
                                                Origen += ArchivoOrigen;

                                                if (System.IO.File.Exists(ArchivoDestinoLocalPathTemporal))
                                                {
                                                    System.IO.File.Delete(ArchivoDestinoLocalPathTemporal);
                                                }

                                                string EstatusDescarga = "0";

                                                //Descargo el archivo
                                                if (_FTPNET.CopiaOficinasAtienda(Origen, ArchivoDestinoLocalPathTemporal))
                                                {
                                                    EstatusDescarga = "1";
                                                }

                                                //Realizar Modificacion en la Base de Datos
                                                if (EstatusDescarga == "1")
                                                {
                                                    // Failed SQL leaves the .Tmp and no record, so the
                                                    // file is retried next pass.
                                                    if (MEjecutaArchivoSQL4(ArchivoDestinoLocalPathTemporal, _ConexionSQL) == "1")
                                                    {
                                                        System.IO.File.Move(ArchivoDestinoLocalPathTemporal, ArchivoDestinoLocalPath);

                                                        myCommand = new SqlCommand("", _ConexionSQL);

                                                        // Same parameterised record as the all-branch pull,
                                                        // written to the shared R_Actualizaciones table.
                                                        myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                                        myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                                        myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                                        myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                                        myReader = myCommand.ExecuteReader();
                                                        myReader.Close();

                                                    }
                                                }

                                            }
                                            catch
                                            {
                                            }
                                        }

                                    }
                                }
                            }
                        }
                    }

                }
            }

            // Re-enabled only when the pass ends normally; the handler covers the exception paths.
            if (!TimerTarea5FTPNET.Enabled)
            {
                TimerTarea5FTPNET.Enabled = true;
            }
        }

        /// <summary>
        /// Downloads point-of-sale .ZIP packages from the remote folder into
        /// RutaDestinoActualizacionSistemaPV, once each. Unlike the update pulls, nothing is
        /// executed. Each new package is downloaded to a temporary name, renamed and recorded in
        /// R_ActualizaSistemas, a table separate from R_Actualizaciones.
        /// </summary>
        public void FTPNET_MAct_SistemaPuntodeVenta(string _RutaActualizanSistemaPuntodeVenta, string _RutaDestinoActualizacionSistemaPV, SqlConnection _ConexionSQL)
        {
            {
                TimerTarea7FTPNET.Enabled = false;

                int Estatus = 0;
                string RutaDestino = "";

                //verifica directorio exista en svr
                RutaDestino = "ftp://";
                RutaDestino += this.PtoIpServidorFtp.Trim();
                // Split at the last '/' as in the update pulls. A path with no '/' throws and ends
                // the pass.
                RutaDestino += _RutaActualizanSistemaPuntodeVenta.Trim().Substring(0, _RutaActualizanSistemaPuntodeVenta.Trim().LastIndexOf("/"));

                string NomCarpetaSvr = _RutaActualizanSistemaPuntodeVenta.Trim().Substring(_RutaActualizanSistemaPuntodeVenta.Trim().LastIndexOf("/") + 1, (_RutaActualizanSistemaPuntodeVenta.Trim().Length) - (_RutaActualizanSistemaPuntodeVenta.Trim().LastIndexOf("/") + 1));


                if (_FTPNET.ValidaDirectorioFTP(RutaDestino, NomCarpetaSvr, UsuarioFTP.Trim(), PasswordFTP.Trim()))
                {
                    if (!System.IO.Directory.Exists(_RutaDestinoActualizacionSistemaPV))
                    {
                        System.IO.Directory.CreateDirectory(_RutaDestinoActualizacionSistemaPV);
                    }

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));
                    _DtDatos.Columns.Add("Estatus", typeof(string));

                    RutaDestino = "ftp://";
                    RutaDestino += this.PtoIpServidorFtp.Trim();
                    RutaDestino += _RutaActualizanSistemaPuntodeVenta.Trim();

                    _DtDatos = _FTPNET.ObtieneArchivosCarpetasFTP(RutaDestino, UsuarioFTP.Trim(), PasswordFTP.Trim());

                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                            _ConexionSQL = MConectarSQL();
                        }
                    }

                    SqlCommand myCommand;
                    SqlDataReader myReader;
                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        myCommand = new SqlCommand("", _ConexionSQL);
                        // The applied list comes from R_ActualizaSistemas. A name recorded there
                        // is never downloaded again, even if the local copy is gone.
                        myCommand.CommandText = "Select A_Archivo from R_ActualizaSistemas order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();

                            //revisa los items cargados y los identifica como ya actualizados
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();

                        Estatus = 1;
                    }
                    else
                    {
                        Estatus = 0;
                    }




                    //Lee los items cargados en Oficinas y Los Que No esten actualizados los Carga

                    if (Estatus == 1)
                    {
                        System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                        foreach (System.Data.DataRowView selectedrow in dv)
                        {

                            if (selectedrow["Estatus"].ToString().Trim() == "0")
                            {
                                string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();

                                if (ArchivoOrigen.IndexOf(".") > 0)
                                {
                                    // Only names whose text from the first dot is .ZIP, in any
                                    // case, are taken.
                                    if (ArchivoOrigen.Trim().Substring(ArchivoOrigen.IndexOf("."), (ArchivoOrigen.Trim().Length) - (ArchivoOrigen.IndexOf("."))).ToUpper() == ".ZIP")
                                    {

                                        string SubDirectorioDestinoLocal = _RutaDestinoActualizacionSistemaPV.Trim();
                                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                                        {
                                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                                        }

                                        string ArchivoOrigenPath = System.IO.Path.Combine(_RutaActualizanSistemaPuntodeVenta, ArchivoOrigen);
                                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(_RutaDestinoActualizacionSistemaPV, ArchivoOrigen);
                                        // Cutting five characters from a .ZIP name also drops the
                                        // character before the dot, e.g. SETUP1.ZIP gives
                                        // SETUP.Tmp. The temporary file is renamed to the full
                                        // name right after download.
                                        string DestLocalPath = ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";
                                        string ArchivoDestinoLocalPathTemporal = System.IO.Path.Combine(_RutaDestinoActualizacionSistemaPV, DestLocalPath);

                                        // A package already present locally under its final name
                                        // is neither downloaded nor recorded.
                                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                                        {
                                            //Copiar archivo

                                            try
                                            {

                                                string Origen = "";
                                                Origen = "ftp://";
                                                Origen += this.PtoIpServidorFtp.Trim();
                                                Origen += _RutaActualizanSistemaPuntodeVenta.Trim();
                                                Origen += "/";
                                                Origen += ArchivoOrigen;

                                                if (System.IO.File.Exists(ArchivoDestinoLocalPathTemporal))
                                                {
                                                    System.IO.File.Delete(ArchivoDestinoLocalPathTemporal);
                                                }

                                                string EstatusDescarga = "0";

                                                //Descargo el archivo
                                                if (_FTPNET.CopiaOficinasAtienda(Origen, ArchivoDestinoLocalPathTemporal))
                                                {
                                                    EstatusDescarga = "1";
                                                }

                                                //Realizar Modificacion en la Base de Datos
                                                if (EstatusDescarga == "1")
                                                {
                                                        // The rename follows a successful download directly,
                                                        // and the record is inserted only after it.
                                                        System.IO.File.Move(ArchivoDestinoLocalPathTemporal, ArchivoDestinoLocalPath);

                                                        myCommand = new SqlCommand("", _ConexionSQL);

                                                        // Records the package in R_ActualizaSistemas with
                                                        // the branch keys and server time, so later passes
                                                        // mark it applied.
                                                        myCommand.CommandText = "Insert into R_ActualizaSistemas (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                                        myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                                        myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                                        myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                                        myReader = myCommand.ExecuteReader();
                                                        myReader.Close();
                                                }

                                            }
                                            catch
                                            {
                                            }
                                        }

                                    }
                                }
                            }
                        }
                    }

                }
            }

            // Re-enabled only when the pass ends normally.
            if (!TimerTarea7FTPNET.Enabled)
            {
                TimerTarea7FTPNET.Enabled = true;
            }
        }


        /// <summary>
        /// Runs the inbox pass. The finally restarts TimerTarea3 when the pass throws before its
        /// own Start.
        /// </summary>
        private void tarea3(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                MCopiarYMoverOficinas(this.RutaOrigen, this.RutaDestino);
            }
            finally
            {
                TimerTarea3.Start();
            }
        }


        /// <summary>
        /// Runs one send pass outside the timer. The pass still stops and starts TimerTarea2, so
        /// IniciaTarea2 must have run first.
        /// </summary>
        private void MPaso2()
        {
            MCopiarYMoverSucursal(this.RutaOrigen, this.RutaDestino, this.RutaDestinoOficinas);
        }

        /// <summary>
        /// Runs one inbox pass directly. It stops and starts TimerTarea3, so IniciaTarea3 must have
        /// run first.
        /// </summary>
        private void MPaso3()
        {
            MCopiarYMoverOficinas(this.RutaOrigen, this.RutaDestino);
        }

        //Crea El Timer y Lo Inicia 4
        public void IniciaTarea4()
        {
            // Timer for the share pull of all-branch updates, on TiempoActualizaciondesdeOficinas.
            TimerTarea4 = new System.Timers.Timer(this.TiempoActualizaciondesdeOficinas);
            TimerTarea4.AutoReset = true;
            TimerTarea4.Elapsed += (new System.Timers.ElapsedEventHandler(tarea4));
            TimerTarea4.Start();
        }

        /// <summary>
        /// There is no restart here, because MActualizacionesDesdeOficina stops TimerTarea4 on
        /// entry and starts it in its own finally. The connection is disposed after the pass, and
        /// exceptions are discarded.
        /// </summary>
        private void tarea4(object sender, System.Timers.ElapsedEventArgs e)
        {

            try
            {
                using (SqlConnection _ConexionSQL4 = MConectarSQL())
                {
                    MActualizacionesDesdeOficina(RutaActualizacionesOficinas, this.RutaDestinoActualizaciones, _ConexionSQL4);
                }
            }
            catch
            {
            }

        }


        /// <summary>
        /// Same as one tick of task 4, called directly. TimerTarea4 has to exist because the pass
        /// stops and starts it.
        /// </summary>
        private void MPaso4()
        {
            try
            {
                using (SqlConnection _ConexionSQL4 = MConectarSQL())
                {
                    MActualizacionesDesdeOficina(RutaActualizacionesOficinas, this.RutaDestinoActualizaciones, _ConexionSQL4);
                }
            }
            catch
            {
            }
        }

        //Crea El Timer y Lo Inicia 4
        public void IniciaTarea5()
        {
            // Timer for the share pull of branch-only updates, on
            // TiempoActualizacionTiendadesdeOficinas.
            TimerTarea5 = new System.Timers.Timer(this.TiempoActualizacionTiendadesdeOficinas);
            TimerTarea5.AutoReset = true;
            TimerTarea5.Elapsed += (new System.Timers.ElapsedEventHandler(tarea5));
            TimerTarea5.Start();
        }

        /// <summary>
        /// As in tarea4, the pass method stops and starts TimerTarea5, and exceptions reaching here
        /// are discarded.
        /// </summary>
        private void tarea5(object sender, System.Timers.ElapsedEventArgs e)
        {

            try
            {
                using (SqlConnection _ConexionSQL5 = MConectarSQL())
                {
                    MAct_SoloParaLaTiendaDesdeOficinas(RutaActualizacionesASucursaldesdeOficinas, this.RutaDestinoActualizaciones, _ConexionSQL5);
                }
            }
            catch
            {
            }

            
        }


        /// <summary>
        /// Runs one branch-only pull directly. On any exception it shows a message box whose text
        /// includes the current connection string.
        /// </summary>
        private void MPaso5()
        {
            try
            {
                using (SqlConnection _ConexionSQL5 = MConectarSQL())
                {
                    MAct_SoloParaLaTiendaDesdeOficinas(RutaActualizacionesASucursaldesdeOficinas, this.RutaDestinoActualizaciones, _ConexionSQL5);
                }
            }
            catch
            {
                MessageBox.Show("Se produjo un error al intentar abrir la conexion a SQL." + _ConexionServidor, "Error en SQL");

            }
        }


        /// <summary>
        /// Returns the last IPv4 address in the local host's DNS entry, or an empty string when
        /// none is listed. With several adapters the one listed last wins, e.g. IPv4 entries A then
        /// B return B.
        /// </summary>
        public string MIPPCLocal()
        {

            IPHostEntry ipHostInfo;
            string IpLocal = "";

            // Resolve the DNS name of the local machine.
            ipHostInfo = Dns.GetHostEntry(Dns.GetHostName());

            // Loop over each Ip associated to local machine.
            foreach (IPAddress ipAddress in ipHostInfo.AddressList)
            {
                // Only keep IP4 addresses.
                if (ipAddress.AddressFamily.ToString() == "InterNetwork")
                {
                    // AddressFamily "InterNetwork" is IPv4, and each match overwrites the previous
                    // one.
                    IpLocal = ipAddress.ToString();
                }
            }

            return IpLocal;

        }


        /// <summary>
        /// Setting this bypasses Risc.Con. MConectarSQL uses the value as is, and an empty value
        /// makes the retry branches read Risc.Con again.
        /// </summary>
        public string ConexionServidor
        {
            get
            {
                return _ConexionServidor;
            }
            set
            {
                _ConexionServidor = value;
            }
        }

        public string NombrePC
        {
            get
            {
                return _NombrePC;
            }
            set
            {
                _NombrePC = value;
            }
        }

        /// <summary>
        /// In milliseconds. It is read only when a timer is created, so later changes need a new
        /// IniciaTarea call.
        /// </summary>
        public float TiempoRefresh
        {
            get
            {
                return _TiempoRefresh;
            }
            set
            {
                _TiempoRefresh = value;
            }
        }

        public float TiempoActualizaciondesdeOficinas
        {
            get
            {
                return _TiempoActualizaciondesdeOficinas;
            }
            set
            {
                _TiempoActualizaciondesdeOficinas = value;
            }
        }

        public float TiempoActualizacionTiendadesdeOficinas
        {
            get
            {
                return _TiempoActualizacionTiendadesdeOficinas;
            }
            set
            {
                _TiempoActualizacionTiendadesdeOficinas = value;
            }
        }

        public float TiempoActualizacionSistemaPuntoVenta
        {
            get
            {
                return _TiempoActualizacionSistemaPuntoVenta;
            }
            set
            {
                _TiempoActualizacionSistemaPuntoVenta = value;
            }
        }


        public string RutaOrigen
        {
            get
            {
                return _RutaOrigen;
            }
            set
            {
                _RutaOrigen = value;
            }
        }

        public string RutaDestino
        {
            get
            {
                return _RutaDestino;
            }
            set
            {
                _RutaDestino = value;
            }
        }

        public string RutaDestinoActualizaciones
        {
            get
            {
                return _RutaDestinoActualizaciones;
            }
            set
            {
                _RutaDestinoActualizaciones = value;
            }
        }


        public string RutaActualizacionesOficinas
        {
            get
            {
                return _RutaActualizacionesOficinas;
            }
            set
            {
                _RutaActualizacionesOficinas = value;
            }
        }


        public string RutaActualizacionesASucursaldesdeOficinas
        {
            get
            {
                return _RutaActualizacionesASucursaldesdeOficinas;
            }
            set
            {
                _RutaActualizacionesASucursaldesdeOficinas = value;
            }
        }

        public string RutaDestinoOficinas
        {
            get
            {
                return _RutaDestinoOficinas;
            }
            set
            {
                _RutaDestinoOficinas = value;
            }
        }

        public string SucursalActual
        {
            get
            {
                return _SucursalActual;
            }
            set
            {
                _SucursalActual = value;
            }
        }

        public string EjecutandoEnSucursal
        {
            get 
            {
                return _EjecutandoEnSucursal;
            }
            set 
            { 
                _EjecutandoEnSucursal = value; 
            }
        }


        public string RutaActualizanSistemaPuntodeVenta
        {
            get
            {
                return _RutaActualizanSistemaPuntodeVenta;
            }
            set
            {
                _RutaActualizanSistemaPuntodeVenta = value;
            }
        }

        public string RutaDestinoActualizacionSistemaPV
        {
            get
            {
                return _RutaDestinoActualizacionSistemaPV;
            }
            set
            {
                _RutaDestinoActualizacionSistemaPV = value;
            }
        }


        /// <summary>
        /// Recorre La Carpeta Origen Y Verifica Que Los Archivos No Hallan Sido Cargados En La Sucursal Y Los Carga.
        /// </summary>
        public void MActualizacionesDesdeOficina(string _DirectorioOrigenOficinas, string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            // The whole pass sits in try/finally, so TimerTarea4 is restarted whatever happens,
            // including when the office folder does not exist and the pass does nothing.
            try
            {
                TimerTarea4.Stop();

                if (System.IO.Directory.Exists(_DirectorioOrigenOficinas))
                {
                    if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                    {
                        System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                    }

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));
                    _DtDatos.Columns.Add("Estatus", typeof(string));

                   
                    // Every listed file starts as pending (Estatus "0"), and the check below flips
                    // applied ones to "1".
                    string[] GetFiles = System.IO.Directory.GetFiles(_DirectorioOrigenOficinas, "*.Risc");
                    foreach (string FilesI in GetFiles)
                    {
                        _DtDatos.Rows.Add(new object[] {System.IO.Path.GetFileName(FilesI),"0"});
                    }

                    // Opening here throws on failure. The finally still restarts the timer, and
                    // the exception reaches tarea4, which discards it.
                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                              _ConexionSQL = MConectarSQL();
                        }
                    }

                    SqlCommand myCommand;
                    SqlDataReader myReader;
                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        // Branch keys come from r_tienda. The last row with t_suc != 0 wins, and
                        // with no row both keys stay empty.
                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        myCommand = new SqlCommand("", _ConexionSQL);
                        // Names already in R_Actualizaciones are marked applied. Matching is exact
                        // and case-sensitive, and listed names keep the case the file system
                        // reports.
                        myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();

                 
                    }


                    // Pending files are processed in ascending name order.
                    System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                    foreach (System.Data.DataRowView selectedrow in dv)
                    {

                        if (selectedrow["Estatus"].ToString().Trim() == "0")
                        {
                            string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                            string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal;
                            if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                            {
                                System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                            }

                            string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigenOficinas, ArchivoOrigen);
                            string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                            // A local copy with the same name counts as applied, so the file is
                            // skipped without running or recording it.
                            if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                            {
                                //Copiar archivo

                                try
                                {
                                    // The office file is copied, not moved, so it stays in the
                                    // office folder. Repeats are prevented by the database record
                                    // and the local copy.
                                    if (MEjecutaArchivoSQL(ArchivoOrigenPath, _ConexionSQL) == "1")
                                    {
                                        myCommand = new SqlCommand("", _ConexionSQL);
                                        System.IO.File.Copy(ArchivoOrigenPath, ArchivoDestinoLocalPath);

                                        myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                        myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                        myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                        myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                        myReader = myCommand.ExecuteReader();
                                        myReader.Close();
                                    }
                                }
                                catch
                                {
                                }
                            }

                        }

                    }

                }
            }
            finally
            {
                // Runs even when the pass throws, so the timer is never left stopped.
                TimerTarea4.Start();
            }
        }


        /// <summary>
        /// Share pull of branch-only updates, with the same steps as MActualizacionesDesdeOficina,
        /// using TimerTarea5. It records into the same R_Actualizaciones table, so a name applied
        /// from either folder is skipped in both.
        /// </summary>
        public void MAct_SoloParaLaTiendaDesdeOficinas(string _DirectorioOrigen_OficinasASucursal, string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            try
            {
                TimerTarea5.Stop();

                if (System.IO.Directory.Exists(_DirectorioOrigen_OficinasASucursal))
                {
                    if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                    {
                        System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                    }

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));
                    _DtDatos.Columns.Add("Estatus", typeof(string));


                    // Names are listed with Estatus "0" and compared case-sensitively against the
                    // applied list.
                    string[] GetFiles = System.IO.Directory.GetFiles(_DirectorioOrigen_OficinasASucursal, "*.Risc");
                    foreach (string FilesI in GetFiles)
                    {
                        _DtDatos.Rows.Add(new object[] { System.IO.Path.GetFileName(FilesI), "0" });
                    }

                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                            _ConexionSQL = MConectarSQL();
                        }
                    }

                    SqlCommand myCommand;
                    SqlDataReader myReader;
                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();


                    }


                    System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                    foreach (System.Data.DataRowView selectedrow in dv)
                    {

                        if (selectedrow["Estatus"].ToString().Trim() == "0")
                        {
                            string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                            string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal;
                            if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                            {
                                System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                            }

                            string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen_OficinasASucursal, ArchivoOrigen);
                            string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                            if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                            {
                                //Copiar archivo

                                try
                                {
                                    // Runs the file as SQL. Only a commit leads to the local copy
                                    // and the record.
                                    if (MEjecutaArchivoSQL(ArchivoOrigenPath, _ConexionSQL) == "1")
                                    {
                                        myCommand = new SqlCommand("", _ConexionSQL);
                                        System.IO.File.Copy(ArchivoOrigenPath, ArchivoDestinoLocalPath);

                                        myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                        myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                        myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                        myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                        myReader = myCommand.ExecuteReader();
                                        myReader.Close();
                                    }
                                }
                                catch
                                {
                                }
                            }

                        }

                    }

                }
            }
            finally
            {
                // Runs even when the pass throws, so the timer is never left stopped.
                TimerTarea5.Start();
            }
        }

        /// <summary>
        /// Obtiene la sucursal Actual de la Info del SQL
        /// </summary>
        public void MObtieneSucursal()
        {

            // MConectarSQL swallows its own failure. If the connection is closed, the Open below
            // throws and the exception leaves this method.
            SqlConnection _ConexionSQL3 = MConectarSQL();

            if (_ConexionSQL3.State.ToString() != "Open")
            {
                _ConexionSQL3.Open();
                if (_ConexionSQL3.State.ToString() != "Open")
                {
                    if (_ConexionServidor.Length == 0)
                    {
                        MObtieneCadenaCon();
                    }
                    _ConexionSQL3 = MConectarSQL();
                }
            }

            SqlCommand myCommand = new SqlCommand("", _ConexionSQL3);
            SqlDataReader myReader;
            string paso = "";

            if (_ConexionSQL3.State.ToString() == "Open")
            {
                // Only T_Suc is read, and the last row with t_suc != 0 wins.
                myCommand.CommandText = "select T_Suc from r_tienda where t_suc != 0";

                myReader = myCommand.ExecuteReader();

                while (myReader.Read())
                {
                    paso = myReader.GetValue(0).ToString().Trim();
                }

                // Left-padded with zeros to three characters, e.g. "7" becomes "007". Longer
                // values such as "1234" are unchanged, and no row gives "000".
                SucursalActual = paso.PadLeft(3, '0');

                myReader.Close();

            }
            _ConexionSQL3.Close();
             
        }

        public string PtoIpServidorFtp
        {
            get
            {
                return this._PtoIpServidorFtp;
            }
            set
            {
                this._PtoIpServidorFtp = value;
            }
        }
        public string UsuarioFTP
        {
            get
            {
                return this._UsuarioFTP;
            }
            set
            {
                this._UsuarioFTP = value;
            }
        }
        public string PasswordFTP
        {
            get
            {
                return this._PasswordFTP;
            }
            set
            {
                this._PasswordFTP = value;
            }
        }

        public string RutaEjecucionDT
        {
            get
            {
                return this._RutaEjecucionDT;
            }
            set
            {
                this._RutaEjecucionDT = value;
            }
        }

        /// <summary>
        /// ftp.exe pull of branch-only updates. It checks the remote folder chain with the files
        /// numbered 9 and lists the folder with those numbered 10. After marking names already in
        /// R_Actualizaciones, it downloads each pending file as .Tmp with the files numbered 11,
        /// runs it through MEjecutaArchivoSQL5, renames it and records it. The first download that
        /// leaves no listing file, or any exception, ends the pass.
        /// </summary>
        public void FTPMAct_SoloParaLaTiendaDesdeOficinas(string _DirectorioOrigen_OficinasASucursal, string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            int Estatus = 0;

            //comandos de ftp
            string Elimina = "";
            // Leftover script and listing files from an earlier run are deleted first, so a stale
            // listing cannot be mistaken for a fresh ftp result.
            Elimina += this.RutaEjecucionDT.Trim();
            Elimina += "\\ListaArchivos9.Txt";
            if (System.IO.File.Exists(Elimina))
            {
                System.IO.File.Delete(Elimina);
            }

            Elimina = "";
            Elimina += this.RutaEjecucionDT.Trim();
            Elimina += "\\ComandosFTP9.ini";
            if (System.IO.File.Exists(Elimina))
            {
                System.IO.File.Delete(Elimina);
            }

            // Listing names are passed with a leading backslash because they are appended directly
            // to RutaEjecucionDT. Script names get their separator added by the callee.
            if (FTPValidarDirectorioOficinasSoloparatienda(_DirectorioOrigen_OficinasASucursal, "ComandosFTP9.ini", "\\ListaArchivos9.Txt") == 1)//DirectorioRemoto REAL
            {
                if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                {
                    System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                }

                System.Data.DataTable _DtDatos = new System.Data.DataTable();

                _DtDatos.Columns.Add("Archivo", typeof(string));
                _DtDatos.Columns.Add("Estatus", typeof(string));

                string Elimina2 = "";
                Elimina2 += this.RutaEjecucionDT.Trim();
                Elimina2 += "\\ListaArchivos10.Txt";
                if (System.IO.File.Exists(Elimina2))
                {
                    System.IO.File.Delete(Elimina2);
                }

                Elimina2 = "";
                Elimina2 += this.RutaEjecucionDT.Trim();
                Elimina2 += "\\ComandosFTP10.ini";
                if (System.IO.File.Exists(Elimina2))
                {
                    System.IO.File.Delete(Elimina2);
                }

                // Writes and runs a script that changes into the update folder and saves its name
                // listing to ListaArchivos10.Txt.
                FTPObtieneArchivosDeOficinasUnaTienda(_DirectorioOrigen_OficinasASucursal, "ComandosFTP10.ini", "\\ListaArchivos10.Txt");


                string validar = "";
                validar += this.RutaEjecucionDT.Trim();
                validar += "\\ListaArchivos10.Txt";

                // No listing file means ftp did not run or could not connect, and the pass ends
                // with nothing applied.
                if (System.IO.File.Exists(validar))
                {
                    System.IO.FileStream fs = null;
                    try
                    {
                        fs = new System.IO.FileStream(validar, System.IO.FileMode.Open);

                        System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                        string TextLine = "";
                        string TextLineB = " ";
                        while (TextLine != null)
                        {
                            TextLine = myFile.ReadLine();
                            if (TextLine != null && TextLine.Trim().Length != 0)
                            {
                                TextLineB = TextLine;
                                if (TextLineB.Contains(".") == true)
                                {
                                    // Only entries containing a dot are taken, which drops
                                    // subfolder names. The extension is not checked here. Each
                                    // name is upper-cased and trimmed, so the names this method
                                    // records later are upper case too.
                                    _DtDatos.Rows.Add(new object[] { TextLineB.ToUpper().Trim(), "0" });
                                }
                            }

                        }



                        myFile.Close();


                        Estatus = 1;
                    }
                    catch
                    {
                        Estatus = 0;
                    }
                    finally
                    {
                        if (fs != null) { fs.Close(); }
                        // The listing is deleted whether or not reading succeeded, so each pass
                        // lists afresh.
                        System.IO.File.Delete(validar);
                    }
                }
                else
                {


                    Estatus = 0;
                }


                if (Estatus == 1)
                {
                    // The connection is opened only now, after the listing succeeded. An Open
                    // failure throws out of the pass and the calling handler discards it.
                    if (_ConexionSQL.State.ToString() != "Open")
                    {
                        _ConexionSQL.Open();
                        if (_ConexionSQL.State.ToString() != "Open")
                        {
                            if (_ConexionServidor.Length == 0)
                            {
                                MObtieneCadenaCon();
                            }
                            _ConexionSQL = MConectarSQL();
                        }
                    }

                    string EmpresaSucursal = "";
                    string NumeroSucursal = "";

                    //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        SqlCommand myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                        SqlDataReader myReader;
                        myReader = myCommand.ExecuteReader();
                        while (myReader.Read())
                        {
                            EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                            NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                        }
                        myReader.Close();

                        myCommand = new SqlCommand("", _ConexionSQL);
                        myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                        myReader = myCommand.ExecuteReader();
                        string getValue = "";
                        while (myReader.Read())
                        {
                            getValue = myReader.GetValue(0).ToString().Trim();

                            //revisa los items cargados y los identifica como ya actualizados
                            string Filtrorevisa = "";
                            foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                            {
                                Filtrorevisa = Actualizar["Archivo"].ToString();
                                // Exact, case-sensitive match between the trimmed database value
                                // and the upper-cased listed name, e.g. a record "UPD1.RISC"
                                // matches but "Upd1.Risc" does not.
                                if (getValue == Filtrorevisa)
                                {
                                    Actualizar["Estatus"] = "1";
                                }
                            }
                        }
                        myReader.Close();

                        Estatus = 1;
                    }
                    else
                    {
                        Estatus = 0;
                    }


                    //Lee los items cargados en Oficinas y Los Que No esten actualizados los Carga

                    if (Estatus == 1)
                    {
                        System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                        foreach (System.Data.DataRowView selectedrow in dv)
                        {

                            if (selectedrow["Estatus"].ToString().Trim() == "0")
                            {
                                string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();

                                string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal.Trim();
                                if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                                {
                                    System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                                }

                                string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen_OficinasASucursal, ArchivoOrigen);
                                string ArchivoDestinoLocalPath = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen);

                                // A local file already carrying the final name is skipped without
                                // downloading or recording.
                                if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                                {
                                    //Copiar archivo

                                    try
                                    {

                                        // Clears the files numbered 11, so the existence check
                                        // below reflects only this download.
                                        string delele2 = "";
                                        delele2 += this.RutaEjecucionDT.Trim();
                                        delele2 += "\\ListaArchivos11.Txt";
                                        if (System.IO.File.Exists(delele2))
                                        {
                                            System.IO.File.Delete(delele2);
                                        }

                                        delele2 = "";
                                        delele2 += this.RutaEjecucionDT.Trim();
                                        delele2 += "\\ComandosFTP11.ini";
                                        if (System.IO.File.Exists(delele2))
                                        {
                                            System.IO.File.Delete(delele2);
                                        }

                                        // Runs a get into the local folder under the .Tmp name,
                                        // then an ls that writes ListaArchivos11.Txt.
                                        FTPCopiarArchivodeOficinasASucursalUnaTienda(ArchivoOrigen, SubDirectorioDestinoLocal, _DirectorioOrigen_OficinasASucursal, "ComandosFTP11.ini", "\\ListaArchivos11.Txt");
                                        string ValidaArchivoExiste = "";
                                        ValidaArchivoExiste += this.RutaEjecucionDT.Trim();
                                        ValidaArchivoExiste += "\\";
                                        ValidaArchivoExiste += "ListaArchivos11.Txt";

                                        // The listing file shows only that the script reached its
                                        // ls line. If it is missing, break ends the whole pass and
                                        // later files wait for the next tick.
                                        if (System.IO.File.Exists(ValidaArchivoExiste))
                                        {
                                            System.IO.File.Delete(ValidaArchivoExiste);
                                        }
                                        else
                                        {
                                            break; //Termina Ciclo
                                        }

                                        string Origen = "";
                                        // Must match the get target, which joins the folder and
                                        // temporary name with no separator. Here a backslash is
                                        // inserted, so the two agree only when
                                        // RutaDestinoActualizaciones ends with a backslash, and
                                        // Windows treats the doubled separator as one.
                                        Origen = SubDirectorioDestinoLocal.Trim() + "\\" + ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";

                                        string Destino = "";
                                        Destino = SubDirectorioDestinoLocal.Trim() + "\\" + ArchivoOrigen.Trim();

                                        // A SQL failure leaves the .Tmp and writes no record, so
                                        // the file is downloaded and tried again next pass.
                                        if (MEjecutaArchivoSQL5(Origen, _ConexionSQL) == "1")
                                        {
                                            System.IO.File.Move(Origen, Destino);

                                            SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                                            myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                            myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                            myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                            myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                            SqlDataReader myReader;
                                            myReader = myCommand.ExecuteReader();
                                            myReader.Close();
                                        }

                                    }
                                    catch
                                    {
                                        // Any exception ends the pass rather than moving on to the
                                        // next file.
                                        break;
                                    }
                                }

                            }
                        }

                    }

                }
            }
        }

        /// <summary>
        /// ftp.exe pull of updates for all branches. It follows the same steps as the branch-only
        /// pull, using the files numbered 6 (folder check), 7 (listing) and 8 (download) and
        /// MEjecutaArchivoSQL4. It records into the same R_Actualizaciones table.
        /// </summary>
        public void FTPMActualizacionesDesdeOficina(string _DirectorioOrigenOficinas, string _SubDirectorioDestinoLocal, SqlConnection _ConexionSQL)
        {
            {
                int Estatus = 0;

                //comandos de ftp
                string Elimina = "";
                Elimina += this.RutaEjecucionDT.Trim();
                Elimina += "\\ListaArchivos6.Txt";
                if (System.IO.File.Exists(Elimina))
                {
                    System.IO.File.Delete(Elimina);
                }

                Elimina = "";
                Elimina += this.RutaEjecucionDT.Trim();
                Elimina += "\\ComandosFTP6.ini";
                if (System.IO.File.Exists(Elimina))
                {
                    System.IO.File.Delete(Elimina);
                }

                // Continues only when the folder check returns 1, meaning the backslash-separated
                // segments it examined were found in their parents' listings.
                if (FTPValidarDirectorioOficinastodaslastiendas(_DirectorioOrigenOficinas, "ComandosFTP6.ini", "\\ListaArchivos6.Txt") == 1)//DirectorioRemoto REAL
                {
                        if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                        {
                            System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                        }

                        System.Data.DataTable _DtDatos = new System.Data.DataTable();

                        _DtDatos.Columns.Add("Archivo", typeof(string));
                        _DtDatos.Columns.Add("Estatus", typeof(string));

                        string Elimina2 = "";
                        Elimina2 += this.RutaEjecucionDT.Trim();
                        Elimina2 += "\\ListaArchivos7.Txt";
                        if (System.IO.File.Exists(Elimina2))
                        {
                            System.IO.File.Delete(Elimina2);
                        }

                        Elimina2 = "";
                        Elimina2 += this.RutaEjecucionDT.Trim();
                        Elimina2 += "\\ComandosFTP7.ini";
                        if (System.IO.File.Exists(Elimina2))
                        {
                            System.IO.File.Delete(Elimina2);
                        }

                        // Saves the folder's name listing into ListaArchivos7.Txt through ftp.exe.
                        FTPObtieneArchivosDeOficinasTodasTiendas(_DirectorioOrigenOficinas, "ComandosFTP7.ini", "\\ListaArchivos7.Txt");

                  
                        string validar = "";
                        validar += this.RutaEjecucionDT.Trim();
                        validar += "\\ListaArchivos7.Txt";

                        if (System.IO.File.Exists(validar))
                        {
                            System.IO.FileStream fs = null;
                            try
                            {
                                fs = new System.IO.FileStream(validar, System.IO.FileMode.Open);

                                System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                                string TextLine = "";
                                string TextLineB = " ";
                                while (TextLine != null)
                                {
                                    TextLine = myFile.ReadLine();
                                    if (TextLine != null && TextLine.Trim().Length != 0)
                                    {
                                        TextLineB = TextLine;

                                        if (TextLineB.Contains(".") == true)
                                        {
                                            // Only dotted entries are kept, upper-cased. The
                                            // server's listing order does not matter because the
                                            // DataView sorts by name later.
                                            _DtDatos.Rows.Add(new object[] { TextLineB.ToUpper().Trim(), "0" });
                                        }
                                    }

                                }

                                myFile.Close();

                                Estatus = 1;
                            }
                            catch
                            {
                                Estatus = 0;
                            }
                            finally
                            {
                                if (fs != null) { fs.Close(); }
                                System.IO.File.Delete(validar);
                            }
                        }
                        else
                        {
                            Estatus = 0;
                        }



                        if (Estatus == 1)
                        {
                            // The connection is opened only after a usable listing was read.
                            if (_ConexionSQL.State.ToString() != "Open")
                            {
                                _ConexionSQL.Open();
                                if (_ConexionSQL.State.ToString() != "Open")
                                {
                                    if (_ConexionServidor.Length == 0)
                                    {
                                        MObtieneCadenaCon();
                                    }
                                    _ConexionSQL = MConectarSQL();
                                }
                            }

                            string EmpresaSucursal = "";
                            string NumeroSucursal = "";

                            //Carga Los Registros Que Ya Han Sido Ejecutados En Est Sucursal
                            if (_ConexionSQL.State.ToString() == "Open")
                            {
                                SqlCommand myCommand = new SqlCommand("", _ConexionSQL);
                                myCommand.CommandText = "select T_empresa,T_Suc from r_tienda where t_suc != 0";
                                SqlDataReader myReader;
                                myReader = myCommand.ExecuteReader();
                                while (myReader.Read())
                                {
                                    EmpresaSucursal = myReader.GetValue(0).ToString().Trim();
                                    NumeroSucursal = myReader.GetValue(1).ToString().Trim();
                                }
                                myReader.Close();

                                myCommand = new SqlCommand("", _ConexionSQL);
                                myCommand.CommandText = "Select A_Archivo from R_Actualizaciones order by A_Archivo";
                                myReader = myCommand.ExecuteReader();
                                string getValue = "";
                                while (myReader.Read())
                                {
                                    getValue = myReader.GetValue(0).ToString().Trim();

                                    //revisa los items cargados y los identifica como ya actualizados
                                    string Filtrorevisa = "";
                                    foreach (System.Data.DataRow Actualizar in _DtDatos.Rows)
                                    {
                                        Filtrorevisa = Actualizar["Archivo"].ToString();
                                        // Exact match against upper-cased listed names. Records
                                        // written by this method store those same upper-cased
                                        // names, so they are recognised on later passes.
                                        if (getValue == Filtrorevisa)
                                        {
                                            Actualizar["Estatus"] = "1";
                                        }
                                    }
                                }
                                myReader.Close();

                                Estatus = 1;
                            }
                            else
                            {
                                Estatus = 0;
                            }

                            //Lee los items cargados en Oficinas y Los Que No esten actualizados los Carga

                            if (Estatus == 1)
                            {
                                System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                                foreach (System.Data.DataRowView selectedrow in dv)
                                {

                                    if (selectedrow["Estatus"].ToString().Trim() == "0")
                                    {
                                        string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();


                                        string SubDirectorioDestinoLocal = _SubDirectorioDestinoLocal.Trim();
                                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                                        {
                                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                                        }

                                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigenOficinas, ArchivoOrigen);
                                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen);

                                        if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                                        {
                                            //Copiar archivo

                                            try
                                            {

                                                // The files numbered 8 are cleared first, so the
                                                // existence check after the download reflects this
                                                // run only.
                                                string Elimina3 = "";
                                                Elimina3 += this.RutaEjecucionDT.Trim();
                                                Elimina3 += "\\ListaArchivos8.Txt";
                                                if (System.IO.File.Exists(Elimina3))
                                                {
                                                    System.IO.File.Delete(Elimina3);
                                                }

                                                Elimina3 = "";
                                                Elimina3 += this.RutaEjecucionDT.Trim();
                                                Elimina3 += "\\ComandosFTP8.ini";
                                                if (System.IO.File.Exists(Elimina3))
                                                {
                                                    System.IO.File.Delete(Elimina3);
                                                }

                                                // Runs a get into the local folder under the .Tmp
                                                // name, then an ls into ListaArchivos8.Txt.
                                                FTPCopiarArchivodeOficinasASucursal(ArchivoOrigen, SubDirectorioDestinoLocal, _DirectorioOrigenOficinas, "ComandosFTP8.ini", "\\ListaArchivos8.Txt");

                                                string ValidaArchivoExiste = "";
                                                ValidaArchivoExiste += this.RutaEjecucionDT.Trim();
                                                ValidaArchivoExiste += "\\";
                                                ValidaArchivoExiste += "ListaArchivos8.Txt";

                                                // No listing file means the script did not reach its
                                                // ls, and the pass ends here.
                                                if (System.IO.File.Exists(ValidaArchivoExiste))
                                                {
                                                    System.IO.File.Delete(ValidaArchivoExiste);
                                                }
                                                else
                                                {
                                                    break;
                                                }

                                                string Origen = "";
                                                // Temporary and final local paths. The folder needs
                                                // a trailing backslash for these to match the get
                                                // target.
                                                Origen = SubDirectorioDestinoLocal.Trim() + "\\" + ArchivoOrigen.Substring(0, ArchivoOrigen.Length - 5) + ".Tmp";

                                                string Destino = "";
                                                Destino = SubDirectorioDestinoLocal.Trim() + "\\" + ArchivoOrigen.Trim();

                                                //Realizar Modificacion en la Base de Datos
                                                if (MEjecutaArchivoSQL4(Origen, _ConexionSQL) == "1")
                                                {
                                                    // The file is renamed and recorded only after its
                                                    // SQL committed.
                                                    System.IO.File.Move(Origen, Destino);

                                                    SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                                                    myCommand.CommandText = "Insert into R_Actualizaciones (A_Empresa,A_Suc,A_Archivo,A_Fecha) values (@Empresa,@Suc,@Archivo,getdate())";
                                                    myCommand.Parameters.AddWithValue("@Empresa", EmpresaSucursal);
                                                    myCommand.Parameters.AddWithValue("@Suc", NumeroSucursal);
                                                    myCommand.Parameters.AddWithValue("@Archivo", ArchivoOrigen.Trim());

                                                    SqlDataReader myReader;
                                                    myReader = myCommand.ExecuteReader();
                                                    myReader.Close();

                                                }

                                            }
                                            catch
                                            {
                                                // Any exception ends the pass.
                                                break;
                                            }
                                        }

                                    }
                                }

                            }
                        }
                }
            }
        }

        /// <summary>
        /// ftp.exe send. It first makes sure the office folder chain exists, creating it if the
        /// check fails. Then, for each local *.Risc file in name order, it uploads it under a .Tmp
        /// name, renames it remotely and archives the local file under the subfolder from
        /// characters 7 to 12. The first upload or rename that fails, or any exception in those
        /// steps, ends the pass, and files already handled stay sent.
        /// </summary>
        public void FTPMCopiarYMoverSucursal(string _DirectorioOrigen, string _SubDirectorioDestinoLocal, string _DirectorioDestinoServidor)
        {

            if (System.IO.Directory.Exists(_DirectorioOrigen))
            {
                if (!System.IO.Directory.Exists(_SubDirectorioDestinoLocal))
                {
                    System.IO.Directory.CreateDirectory(_SubDirectorioDestinoLocal);
                }

                //comandos de ftp
                string EstaActiva = "0";

                // Clears the folder-check files, so a stale listing cannot pass the check.
                string Elimina = "";
                Elimina += this.RutaEjecucionDT.Trim();
                Elimina += "\\ListaArchivos.Txt";
                if (System.IO.File.Exists(Elimina))
                {
                    System.IO.File.Delete(Elimina);
                }

                Elimina = "";
                Elimina += this.RutaEjecucionDT.Trim();
                Elimina += "\\ComandosFTP.ini";
                if (System.IO.File.Exists(Elimina))
                {
                    System.IO.File.Delete(Elimina);
                }

                //Intenta Verificar Si Sigue Activa la Direccion Destino
                if (FTPValidarDirectorioOficinas(_DirectorioDestinoServidor, "ComandosFTP.ini", "\\ListaArchivos.Txt") == 0)//DirectorioRemoto FALSO
                {
                    // A failed check tries to create each missing segment. Only a 1 from that walk
                    // lets files be sent.
                    try
                    {
                        if (FTPValidaYCreaDirectorioOficinas(_DirectorioDestinoServidor) == 1)
                        {
                            EstaActiva = "1";
                        }
                        else
                        {
                            EstaActiva = "0";
                        }
                    }
                    catch (Exception)
                    {
                        EstaActiva = "0";
                    }

                }
                else
                {
                    EstaActiva = "1";
                }

                if (EstaActiva == "1")
                {

                    System.Data.DataTable _DtDatos = new System.Data.DataTable();

                    _DtDatos.Columns.Add("Archivo", typeof(string));

                    //' Obtiene Un Array Con los Archivos Que Se Encuentra En la Carpeta Direcion de Salida y Ordenamos
                    string[] Files = System.IO.Directory.GetFiles(_DirectorioOrigen, "*.Risc");

                    foreach (string _Archivoel in Files)
                    {
                        _DtDatos.Rows.Add(new object[] { System.IO.Path.GetFileName(_Archivoel) });
                    }

                    System.Data.DataView dv = new System.Data.DataView(_DtDatos, "Archivo <> '*' ", "Archivo", System.Data.DataViewRowState.CurrentRows);

                    foreach (System.Data.DataRowView selectedrow in dv)
                    {

                        string ArchivoOrigen = selectedrow["Archivo"].ToString().Trim();
                        // The archive subfolder comes from characters 7 to 12. Names shorter than
                        // 13 characters throw, and with no catch here the pass ends; tarea2FTP
                        // restarts the timer.
                        string SubDirectorioDestinoLocal = System.IO.Path.Combine(_SubDirectorioDestinoLocal, ArchivoOrigen.Substring(7, 6));//7 posicion donde empieza el numero de sucursal, 6 el total de digitos del numero de sucursal
                        if (!System.IO.Directory.Exists(SubDirectorioDestinoLocal))
                        {
                            System.IO.Directory.CreateDirectory(SubDirectorioDestinoLocal);
                        }

                        string ArchivoOrigenPath = System.IO.Path.Combine(_DirectorioOrigen, ArchivoOrigen);
                        string ArchivoDestinoLocalPath = System.IO.Path.Combine(SubDirectorioDestinoLocal, ArchivoOrigen);

                        string banderacopia = "0";

                        //Copiar Archivo Servidor
                        try
                        {

                            // Clears the files numbered 4, so the upload is judged by a fresh
                            // listing.
                            string delele = "";
                            delele += this.RutaEjecucionDT.Trim();
                            delele += "\\ListaArchivos4.Txt";
                            if (System.IO.File.Exists(delele))
                            {
                                System.IO.File.Delete(delele);
                            }

                            delele = "";
                            delele += this.RutaEjecucionDT.Trim();
                            delele += "\\ComandosFTP4.ini";
                            if (System.IO.File.Exists(delele))
                            {
                                System.IO.File.Delete(delele);
                            }

                            //Se Copia el archivo a oficinas
                            if (FTPCopiarArchivosSucursalAOficinas(ArchivoOrigen, _DirectorioOrigen, _DirectorioDestinoServidor, "ComandosFTP4.ini", "\\ListaArchivos4.Txt") == 1)
                            {

                                // The upload reported success. The files numbered 5 are cleared
                                // before the rename script runs.
                                string delele2 = "";
                                delele2 += this.RutaEjecucionDT.Trim();
                                delele2 += "\\ListaArchivos5.Txt";
                                if (System.IO.File.Exists(delele2))
                                {
                                    System.IO.File.Delete(delele2);
                                }

                                delele2 = "";
                                delele2 += this.RutaEjecucionDT.Trim();
                                delele2 += "\\ComandosFTP5.ini";
                                if (System.IO.File.Exists(delele2))
                                {
                                    System.IO.File.Delete(delele2);
                                }

                                // Renames the .Tmp file to its final name on the server. Only
                                // after that is the local file archived.
                                if (FTPRenombrarArchivoOficinas(ArchivoOrigen, _DirectorioDestinoServidor, "ComandosFTP5.ini", "\\ListaArchivos5.Txt") == 1)
                                {
                                    banderacopia = "1";
                                }
                                else
                                {
                                    banderacopia = "0";
                                    // break ends the whole pass, not just this file.
                                    break;
                                }

                            }
                            else
                            {
                                banderacopia = "0";
                                break;
                            }

                        }
                        catch
                        {
                            banderacopia = "0";
                            break;
                        }

                        //Copia Exitosa
                        if (banderacopia == "1")
                        {
                            // The local file is moved into the archive, or deleted when the
                            // archive already has that name. Failures leave the file to be sent
                            // again next pass.
                            if (!System.IO.File.Exists(ArchivoDestinoLocalPath))
                            {
                                //Copiar Local en Sucursal
                                try
                                {
                                    System.IO.File.Move(ArchivoOrigenPath, ArchivoDestinoLocalPath);
                                }
                                catch
                                {
                                }
                            }
                            else
                            {
                                try
                                {
                                    System.IO.File.Delete(ArchivoOrigenPath);
                                }
                                catch
                                { }
                            }
                        }

                        //fin copia, mover
                    }
                }
            }

        }

        /// <summary>
        /// Walks a backslash-separated remote path one segment at a time. For each segment it lists
        /// the parent with ftp.exe and issues mkdir for the path built so far when the segment is
        /// missing. It returns 1 after the last segment, and 0 when a listing is missing or
        /// unreadable, the mkdir run leaves no listing, or anything throws. Example: "ofi\env"
        /// lists the root for "ofi", then lists "ofi\" for "env".
        /// </summary>
        public int FTPValidaYCreaDirectorioOficinas(string DirectorioValidar)
        {
            string Root = "";
            string StrCarpetasAcumular = "";
            string ruta = "";
            string FilesPut = "";
            string DirectorioaValidar = "";

            DirectorioaValidar = DirectorioValidar.Trim();

            int Continuar = 1;
            int BuscarA_Pos = 0;
            int BuscarA_PosActual = 0;
            int NumeroCiclo = 0;

            try
            {
                while (Continuar == 1)
                {
                    // Finds the next backslash at or after BuscarA_Pos. -1 means the current
                    // segment is the last one.
                    BuscarA_PosActual = DirectorioaValidar.IndexOf("\\", BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                    NumeroCiclo += 1;

                    if (BuscarA_PosActual != -1)
                    {
                        Root = DirectorioaValidar.Substring(BuscarA_Pos, BuscarA_PosActual - BuscarA_Pos);
                    }
                    else
                    {
                        Root = DirectorioaValidar.Substring(BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                        Continuar = 0;
                    }

                    // An empty segment, from a leading or doubled backslash, makes everything
                    // after that backslash one final segment and ends the walk. For example,
                    // "\ofi\env" is handled as the single segment "ofi\env".
                    if (Root.Trim().Length == 0)
                    {
                        Root = DirectorioaValidar.Substring(BuscarA_Pos + 1, DirectorioaValidar.Length - (BuscarA_Pos + 1));
                        BuscarA_PosActual = DirectorioaValidar.Length - 1;
                        Continuar = 0;
                    }
                    else
                    {
                        BuscarA_Pos = BuscarA_PosActual + 1;
                    }

                    // Accumulated path handed to mkdir. It always ends with a backslash, e.g.
                    // "ofi\env\" after two segments.
                    StrCarpetasAcumular += Root.Trim();
                    StrCarpetasAcumular += "\\";

                    if (Root.Trim().Length >= 0)
                    {
                        //lee archivo e inicia proceso ejecutaar del ftp

                        //Valida la existencia de la carpeta
                        string Elimina = "";
                        Elimina += this.RutaEjecucionDT.Trim();
                        Elimina += "\\ListaArchivos2.Txt";
                        if (System.IO.File.Exists(Elimina))
                        {
                            System.IO.File.Delete(Elimina);
                        }

                        Elimina = "";
                        Elimina += this.RutaEjecucionDT.Trim();
                        Elimina += "\\ComandosFTP2.ini";
                        if (System.IO.File.Exists(Elimina))
                        {
                            System.IO.File.Delete(Elimina);
                        }

                        // The first segment is looked for in the root listing and later ones in
                        // the listing of the path built so far. ruta is extended after each cycle.
                        if (NumeroCiclo == 1)
                        {
                            GeneraArchivoFTPCarpetasArchivosCreaCarpeta("\\", "ComandosFTP2.ini", "\\ListaArchivos2.Txt");
                            ruta += Root.Trim();
                            ruta += "\\";
                        }
                        else
                        {
                            GeneraArchivoFTPCarpetasArchivosCreaCarpeta(ruta, "ComandosFTP2.ini", "\\ListaArchivos2.Txt");
                            ruta += Root.Trim();
                            ruta += "\\";
                        }

                        FilesPut = "";
                        FilesPut += " -v -s:";
                        FilesPut += this.RutaEjecucionDT.Trim();
                        FilesPut += "\\ComandosFTP2.ini";

                        // -s: makes ftp.exe read its commands from the script, and -v suppresses
                        // display of server replies. The call returns once ftp closes its output.
                        EjecutaCmd("ftp", FilesPut);

                        FilesPut = "";
                        FilesPut += this.RutaEjecucionDT.Trim();
                        FilesPut += "\\ListaArchivos2.Txt";

                        int EncontroCarpeta = 0;//0 no encontro 1 encontrado

                        if (System.IO.File.Exists(FilesPut))
                        {

                            System.IO.FileStream fs = null;
                            try
                            {
                                fs = new System.IO.FileStream(FilesPut, System.IO.FileMode.Open);

                                System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                                string TextLine = "";
                                string TextLineB = " ";
                                while (TextLine != null)
                                {
                                    TextLine = myFile.ReadLine();
                                    if (TextLine != null && TextLine.Trim().Length != 0)
                                    {
                                        TextLineB = TextLine;

                                        // Entries containing a dot are taken as files and ignored.
                                        // A folder matches when its name equals the segment,
                                        // ignoring case.
                                        if (TextLineB.Contains(".") == false)
                                        {
                                            if (TextLineB.ToUpper().Trim() == Root.ToUpper().Trim())
                                            {
                                                EncontroCarpeta++;
                                            }
                                        }
                                    }

                                }



                                myFile.Close();

                            }
                            catch
                            {
                                if (fs != null) { fs.Close(); }
                                return 0;//Posible Error de Permisos en Carpeta
                            }
                            finally
                            {
                                if (fs != null) { fs.Close(); }
                                // The listing is deleted after reading in every case, so the next
                                // segment starts without a stale file.
                                System.IO.File.Delete(FilesPut);
                            }

                            //EncontroCarpeta
                            string Elimina2 = "";

                            // Segment not found: mkdir the accumulated path. The run counts as
                            // successful only if its trailing ls produced ListaArchivos3.Txt,
                            // which shows the script ran rather than what mkdir answered.
                            if (EncontroCarpeta < 1)//si no encontro ninguna carpeta
                            {
                                Elimina2 = "";
                                Elimina2 += this.RutaEjecucionDT.Trim();
                                Elimina2 += "\\ListaArchivos3.Txt";
                                if (System.IO.File.Exists(Elimina2))
                                {
                                    System.IO.File.Delete(Elimina2);
                                }

                                Elimina2 = "";
                                Elimina2 += this.RutaEjecucionDT.Trim();
                                Elimina2 += "\\ComandosFTP3.ini";
                                if (System.IO.File.Exists(Elimina2))
                                {
                                    System.IO.File.Delete(Elimina2);
                                }

                                CreaCarpetaFTP(StrCarpetasAcumular, "ComandosFTP3.ini", "\\ListaArchivos3.Txt");

                                FilesPut = "";
                                FilesPut += " -v -s:";
                                FilesPut += this.RutaEjecucionDT.Trim();
                                FilesPut += "\\ComandosFTP3.ini";

                                EjecutaCmd("ftp", FilesPut);

                                FilesPut = "";
                                FilesPut += this.RutaEjecucionDT.Trim();
                                FilesPut += "\\ListaArchivos3.Txt";

                                if (!System.IO.File.Exists(FilesPut))
                                {
                                    return 0;//Devuelve error imposible crear carpeta
                                }
                                System.IO.File.Delete(FilesPut);
                            }
                        }
                        else
                        {
                            return 0;//Archivo No Obtenido VERIFICAR CONEXION
                        }



                        EncontroCarpeta = 0;
                        // fin validacion
                    }

                }
            }
            catch
            {
                return 0;//Si hay error retorna 0
            }
                return 1;
        }

        /// <summary>
        /// Checks with ftp.exe that each backslash-separated segment of a remote path appears in
        /// its parent's listing, using the caller's script and listing names. It returns 1 when at
        /// least one segment was found and no checked segment was reported missing, otherwise 0.
        /// The walk stops at the first missing segment. A segment whose listing file is not
        /// produced leaves the count unchanged, and the walk goes on.
        /// </summary>
        public int FTPValidarDirectorioOficinas(string DirectorioValidar, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string Root = "";
            string StrCarpetasAcumular = "";
            string ruta = "";
            string FilesPut = "";
            string DirectorioaValidar = "";

            DirectorioaValidar = DirectorioValidar.Trim();

            int Continuar = 1;
            int BuscarA_Pos = 0;
            int BuscarA_PosActual = 0;
            int ArchivosIncluidos = 0;

            int NumeroCiclo = 0;

            while (Continuar == 1)
            {
                // Segments are split exactly as in FTPValidaYCreaDirectorioOficinas, including the
                // empty-segment case.
                BuscarA_PosActual = DirectorioaValidar.IndexOf("\\", BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                NumeroCiclo += 1;

                if (BuscarA_PosActual != -1)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, BuscarA_PosActual - BuscarA_Pos);
                }
                else
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                    Continuar = 0;
                }

                if (Root.Trim().Length == 0)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos + 1, DirectorioaValidar.Length - (BuscarA_Pos + 1));
                    BuscarA_PosActual = DirectorioaValidar.Length - 1;
                    Continuar = 0;
                }
                else
                {
                    BuscarA_Pos = BuscarA_PosActual + 1;
                }

                StrCarpetasAcumular += Root.Trim();
                StrCarpetasAcumular += "\\";



                if (Root.Trim().Length >= 0)
                {
                    //lee archivo e inicia proceso ejecutaar del ftp


                    //Valida la existencia de la carpeta

                    
                    if (NumeroCiclo == 1)
                    {
                        // Writes the listing script for the parent folder: the root on the first
                        // cycle, then the path built so far.
                        GeneraArchivoFTPCarpetasArchivos("\\", strArchivoEjecutaFTP.Trim() , strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }
                    else
                    {
                        GeneraArchivoFTPCarpetasArchivos(ruta, strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }


                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += "\\";
                    FilesPut += strArchivoEjecutaFTP.Trim();

                    string Elimina;

                    // The script runs only if it was written, and is deleted right after the run.
                    if (System.IO.File.Exists(FilesPut))
                    {

                        Elimina = FilesPut;

                        FilesPut = "";
                        FilesPut += " -v -s:";
                        FilesPut += this.RutaEjecucionDT.Trim();
                        FilesPut += "\\";
                        FilesPut += strArchivoEjecutaFTP.Trim();

                        EjecutaCmd("ftp", FilesPut);

                        System.IO.File.Delete(Elimina);
                    }




                    // The listing name already starts with a backslash, so it is appended to
                    // RutaEjecucionDT without one.
                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += strArchivoRetorno.Trim();

                    int EncontroCarpeta = 0;//0 no encontro 1 encontrado

                    if (System.IO.File.Exists(FilesPut))
                    {

                        System.IO.FileStream fs = null;
                        try
                        {
                            fs = new System.IO.FileStream(FilesPut, System.IO.FileMode.Open);

                            System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                            string TextLine = "";
                            string TextLineB = " ";
                            while (TextLine != null)
                            {
                                TextLine = myFile.ReadLine();
                                if (TextLine != null && TextLine.Trim().Length != 0)
                                {
                                    TextLineB = TextLine;

                                    if (TextLineB.Contains(".") == false)//si encuentra punto no es archivo
                                    {
                                        if (TextLineB.ToUpper().Trim() == Root.ToUpper().Trim())
                                        {
                                            EncontroCarpeta++;
                                        }
                                    }
                                }

                            }

                            myFile.Close();

                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (fs != null) { fs.Close(); }
                            System.IO.File.Delete(FilesPut);

                            // This check sits in the finally, so the count updates even when
                            // reading failed. A found segment adds one, while a missing one resets
                            // the count to 0 and stops the walk.
                            if (EncontroCarpeta >= 1)
                            {
                                ArchivosIncluidos++;
                            }
                            else //si no lo encontro en la estructura
                            {
                                ArchivosIncluidos = 0;
                                Continuar = 0;
                            }
                        }
                    }
                    EncontroCarpeta = 0;
                }
            }

            // Positive count means success, e.g. "ofi\env" with both segments found counts 2 and
            // returns 1.
            if (ArchivosIncluidos > 0)
            {
                return 1;
            }
            else
            {
                return 0;
            }

        }

        /// <summary>
        /// Same segment check as FTPValidarDirectorioOficinas. It writes its scripts with
        /// GeneraArchivoFTPCarpetasArchivosSoloParaTienda, runs them through EjecutaCmd5 and serves
        /// the branch-only ftp pull.
        /// </summary>
        public int FTPValidarDirectorioOficinasSoloparatienda(string DirectorioValidar, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string Root = "";
            string StrCarpetasAcumular = "";
            string ruta = "";
            string FilesPut = "";
            string DirectorioaValidar = "";

            DirectorioaValidar = DirectorioValidar.Trim();

            int Continuar = 1;
            int BuscarA_Pos = 0;
            int BuscarA_PosActual = 0;
            int ArchivosIncluidos = 0;

            int NumeroCiclo = 0;

            while (Continuar == 1)
            {
                BuscarA_PosActual = DirectorioaValidar.IndexOf("\\", BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                NumeroCiclo += 1;

                if (BuscarA_PosActual != -1)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, BuscarA_PosActual - BuscarA_Pos);
                }
                else
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                    Continuar = 0;
                }

                if (Root.Trim().Length == 0)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos + 1, DirectorioaValidar.Length - (BuscarA_Pos + 1));
                    BuscarA_PosActual = DirectorioaValidar.Length - 1;
                    Continuar = 0;
                }
                else
                {
                    BuscarA_Pos = BuscarA_PosActual + 1;
                }

                StrCarpetasAcumular += Root.Trim();
                StrCarpetasAcumular += "\\";



                if (Root.Trim().Length >= 0)
                {
                    //lee archivo e inicia proceso ejecutaar del ftp


                    //Valida la existencia de la carpeta


                    if (NumeroCiclo == 1)
                    {
                        GeneraArchivoFTPCarpetasArchivosSoloParaTienda("\\", strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }
                    else
                    {
                        GeneraArchivoFTPCarpetasArchivosSoloParaTienda(ruta, strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }


                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += "\\";
                    FilesPut += strArchivoEjecutaFTP.Trim();

                    string Elimina;

                    if (System.IO.File.Exists(FilesPut))
                    {

                        Elimina = FilesPut;

                        FilesPut = "";
                        FilesPut += " -v -s:";
                        FilesPut += this.RutaEjecucionDT.Trim();
                        FilesPut += "\\";
                        FilesPut += strArchivoEjecutaFTP.Trim();

                        // EjecutaCmd5 runs ftp hidden and waits for its output to close, like
                        // EjecutaCmd.
                        EjecutaCmd5("ftp", FilesPut);

                        System.IO.File.Delete(Elimina);
                    }




                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += strArchivoRetorno.Trim();

                    int EncontroCarpeta = 0;//0 no encontro 1 encontrado

                    if (System.IO.File.Exists(FilesPut))
                    {

                        System.IO.FileStream fs = null;
                        try
                        {
                            fs = new System.IO.FileStream(FilesPut, System.IO.FileMode.Open);

                            System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                            string TextLine = "";
                            string TextLineB = " ";
                            while (TextLine != null)
                            {
                                TextLine = myFile.ReadLine();
                                if (TextLine != null && TextLine.Trim().Length != 0)
                                {
                                    TextLineB = TextLine;

                                    if (TextLineB.Contains(".") == false)//si encuentra punto no es archivo
                                    {
                                        if (TextLineB.ToUpper().Trim() == Root.ToUpper().Trim())
                                        {
                                            EncontroCarpeta++;
                                        }
                                    }
                                }

                            }

                            myFile.Close();

                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (fs != null) { fs.Close(); }
                            System.IO.File.Delete(FilesPut);

                            // A found segment adds one, while a missing one resets the count and
                            // ends the walk.
                            if (EncontroCarpeta >= 1)
                            {
                                ArchivosIncluidos++;
                            }
                            else //si no lo encontro en la estructura
                            {
                                ArchivosIncluidos = 0;
                                Continuar = 0;
                            }
                        }
                    }
                    EncontroCarpeta = 0;
                }
            }

            if (ArchivosIncluidos > 0)
            {
                return 1;
            }
            else
            {
                return 0;
            }

        }

        /// <summary>
        /// Same segment check as FTPValidarDirectorioOficinas. It writes its scripts with
        /// GeneraArchivoFTPCarpetasArchivosTodasTienda, runs them through EjecutaCmd4 and serves
        /// the all-branch ftp pull.
        /// </summary>
        public int FTPValidarDirectorioOficinastodaslastiendas(string DirectorioValidar, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string Root = "";
            string StrCarpetasAcumular = "";
            string ruta = "";
            string FilesPut = "";
            string DirectorioaValidar = "";

            DirectorioaValidar = DirectorioValidar.Trim();

            int Continuar = 1;
            int BuscarA_Pos = 0;
            int BuscarA_PosActual = 0;
            int ArchivosIncluidos = 0;

            int NumeroCiclo = 0;

            while (Continuar == 1)
            {
                BuscarA_PosActual = DirectorioaValidar.IndexOf("\\", BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                NumeroCiclo += 1;

                if (BuscarA_PosActual != -1)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, BuscarA_PosActual - BuscarA_Pos);
                }
                else
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos, DirectorioaValidar.Length - BuscarA_Pos);
                    Continuar = 0;
                }

                if (Root.Trim().Length == 0)
                {
                    Root = DirectorioaValidar.Substring(BuscarA_Pos + 1, DirectorioaValidar.Length - (BuscarA_Pos + 1));
                    BuscarA_PosActual = DirectorioaValidar.Length - 1;
                    Continuar = 0;
                }
                else
                {
                    BuscarA_Pos = BuscarA_PosActual + 1;
                }

                StrCarpetasAcumular += Root.Trim();
                StrCarpetasAcumular += "\\";



                if (Root.Trim().Length >= 0)
                {
                    //lee archivo e inicia proceso ejecutaar del ftp


                    //Valida la existencia de la carpeta


                    if (NumeroCiclo == 1)
                    {
                        GeneraArchivoFTPCarpetasArchivosTodasTienda("\\", strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }
                    else
                    {
                        GeneraArchivoFTPCarpetasArchivosTodasTienda(ruta, strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());
                        ruta += Root.Trim();
                        ruta += "\\";
                    }


                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += "\\";
                    FilesPut += strArchivoEjecutaFTP.Trim();

                    string Elimina;

                    if (System.IO.File.Exists(FilesPut))
                    {

                        Elimina = FilesPut;

                        FilesPut = "";
                        FilesPut += " -v -s:";
                        FilesPut += this.RutaEjecucionDT.Trim();
                        FilesPut += "\\";
                        FilesPut += strArchivoEjecutaFTP.Trim();

                        // Runs the listing script hidden and returns once ftp has finished.
                        EjecutaCmd4("ftp", FilesPut);

                        System.IO.File.Delete(Elimina);
                    }




                    FilesPut = "";
                    FilesPut += this.RutaEjecucionDT.Trim();
                    FilesPut += strArchivoRetorno.Trim();

                    int EncontroCarpeta = 0;//0 no encontro 1 encontrado

                    if (System.IO.File.Exists(FilesPut))
                    {

                        System.IO.FileStream fs = null;
                        try
                        {
                            fs = new System.IO.FileStream(FilesPut, System.IO.FileMode.Open);

                            System.IO.StreamReader myFile = new System.IO.StreamReader(fs);
                            string TextLine = "";
                            string TextLineB = " ";
                            while (TextLine != null)
                            {
                                TextLine = myFile.ReadLine();
                                if (TextLine != null && TextLine.Trim().Length != 0)
                                {
                                    TextLineB = TextLine;

                                    if (TextLineB.Contains(".") == false)//si encuentra punto no es archivo
                                    {
                                        if (TextLineB.ToUpper().Trim() == Root.ToUpper().Trim())
                                        {
                                            EncontroCarpeta++;
                                        }
                                    }
                                }

                            }

                            myFile.Close();

                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (fs != null) { fs.Close(); }
                            System.IO.File.Delete(FilesPut);

                            if (EncontroCarpeta >= 1)
                            {
                                ArchivosIncluidos++;
                            }
                            else //si no lo encontro en la estructura
                            {
                                ArchivosIncluidos = 0;
                                Continuar = 0;
                            }
                        }
                    }
                    EncontroCarpeta = 0;
                }
            }

            if (ArchivosIncluidos > 0)
            {
                return 1;
            }
            else
            {
                return 0;
            }

        }
 
        /// <summary>
        /// Writes a script that changes into the given folder and saves its listing, runs it
        /// through EjecutaCmd4, then deletes the script. The caller reads and deletes the listing
        /// file.
        /// </summary>
        public void FTPObtieneArchivosDeOficinasTodasTiendas(string DirectorioContenedorArchivos, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string FilesPut = "";

            GeneraArchivoFTPCarpetasArchivosObtienedeOficinas(DirectorioContenedorArchivos, strArchivoEjecutaFTP.Trim() , strArchivoRetorno.Trim());

            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP.Trim();

            string Elimina;

            if (System.IO.File.Exists(FilesPut))
            {

                Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd4("ftp", FilesPut);

                System.IO.File.Delete(Elimina);
            }
        }

        /// <summary>
        /// Same listing step for the branch-only pull, run through EjecutaCmd5.
        /// </summary>
        public void FTPObtieneArchivosDeOficinasUnaTienda(string DirectorioContenedorArchivos, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string FilesPut = "";

            GeneraArchivoFTPCarpetasArchivosObtienedeOficinas(DirectorioContenedorArchivos, strArchivoEjecutaFTP.Trim(), strArchivoRetorno.Trim());

            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP.Trim();

            string Elimina;

            if (System.IO.File.Exists(FilesPut))
            {

                Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd5("ftp", FilesPut);

                System.IO.File.Delete(Elimina);
            }

        }

        /// <summary>
        /// Writes a listing script for a remote folder but does not run it.
        /// </summary>
        public void FTPObtieneArchivos_CarpetasRemotamente(string strDirectorioRemoto, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string FilesPut = this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP.Trim();

            string FilesPut2 = this.RutaEjecucionDT.Trim();
            FilesPut2 += strArchivoRetorno;

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(FilesPut);

            // Script layout shared by every ftp.exe helper: open the host, answer the user and
            // password prompts with the next two lines, change folder, save the listing to a local
            // file, toggle prompting, then quit.
            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = _PasswordFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "cd " + strDirectorioRemoto.Trim();
            sw.WriteLine(AbrirFTP);

            // ls writes the remote listing into the local file named as its last argument. Callers
            // treat that file's existence as proof the script ran.
            AbrirFTP = "ls -t " + FilesPut2;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();
        }

        /// <summary>
        /// Downloads one remote file into the local folder under its .Tmp name with ftp.exe's get.
        /// The script then runs an ls that writes the listing file the caller checks, and is
        /// deleted after the run.
        /// </summary>
        public void FTPCopiarArchivodeOficinasASucursal(string strArchivoOrigen, string strDirectorioLocal, string strDirectorioRemoto, string strArchivoEjecutaFTP, string strArchivoRetorno) 
        {
            string EnvioSucursal = this.RutaEjecucionDT.Trim();
            EnvioSucursal += "\\";
            EnvioSucursal += strArchivoEjecutaFTP.Trim();

            string EnvioSucursal2 = this.RutaEjecucionDT.Trim();
            EnvioSucursal2 += strArchivoRetorno;

            System.IO.StreamWriter sw2;
            sw2 = new System.IO.StreamWriter(EnvioSucursal);

            string AbrirFTP2 = "Open " + PtoIpServidorFtp;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = UsuarioFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = _PasswordFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "cd " + strDirectorioRemoto.Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            // The local target is strDirectorioLocal followed directly by the name with its last
            // five characters replaced by ".Tmp", with no separator inserted. For example, folder
            // "D:\Act\" and UPD1.RISC give D:\Act\UPD1.Tmp.
            AbrirFTP2 = "get " + strArchivoOrigen + " " + strDirectorioLocal + strArchivoOrigen.Substring(0, strArchivoOrigen.Length - 5) + ".Tmp".Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "ls -t " + EnvioSucursal2;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "quit";
            sw2.WriteLine(AbrirFTP2);

            sw2.Close();

            string FilesPut = "";
            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP;

            string Elimina;

            if (System.IO.File.Exists(FilesPut))
            {

                Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd4("ftp", FilesPut);

                System.IO.File.Delete(Elimina);
            }

        }

        
        /// <summary>
        /// Same download as FTPCopiarArchivodeOficinasASucursal, run through EjecutaCmd5 for the
        /// branch-only pull.
        /// </summary>
        public void FTPCopiarArchivodeOficinasASucursalUnaTienda(string strArchivoOrigen, string strDirectorioLocal, string strDirectorioRemoto, string strArchivoEjecutaFTP, string strArchivoRetorno) 
        {
            string EnvioSucursal = this.RutaEjecucionDT.Trim();
            EnvioSucursal += "\\";
            EnvioSucursal += strArchivoEjecutaFTP.Trim();

            string EnvioSucursal2 = this.RutaEjecucionDT.Trim();
            EnvioSucursal2 += strArchivoRetorno;

            System.IO.StreamWriter sw2;
            sw2 = new System.IO.StreamWriter(EnvioSucursal);

            string AbrirFTP2 = "Open " + PtoIpServidorFtp;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = UsuarioFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = _PasswordFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "cd " + strDirectorioRemoto.Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "get " + strArchivoOrigen + " " + strDirectorioLocal + strArchivoOrigen.Substring(0, strArchivoOrigen.Length - 5) + ".Tmp".Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "ls -t " + EnvioSucursal2;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "quit";
            sw2.WriteLine(AbrirFTP2);

            sw2.Close();

            

            string FilesPut = "";
            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP;

            string Elimina;

            if (System.IO.File.Exists(FilesPut))
            {

                Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd5("ftp", FilesPut);

                System.IO.File.Delete(Elimina);
            }
            
        }

        /// <summary>
        /// Uploads one local file to the remote folder under its .Tmp name with ftp.exe. It returns
        /// 1 when the script's trailing ls produced the listing file, which is then deleted. It
        /// returns 0 when the listing is missing or the script file was not found. The listing
        /// shows the script ran; the put's own reply is not examined.
        /// </summary>
        public int FTPCopiarArchivosSucursalAOficinas(string strArchivoOrigen, string strDirectorioLocal, string strDirectorioRemoto, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string EnvioSucursal = this.RutaEjecucionDT.Trim();
            EnvioSucursal += "\\";
            EnvioSucursal += strArchivoEjecutaFTP.Trim();

            string EnvioSucursal2 = this.RutaEjecucionDT.Trim();
            EnvioSucursal2 += strArchivoRetorno;

            System.IO.StreamWriter sw2;
            sw2 = new System.IO.StreamWriter(EnvioSucursal);

            string AbrirFTP2 = "Open " + PtoIpServidorFtp;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = UsuarioFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = _PasswordFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "cd " + strDirectorioRemoto.Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            // put joins strDirectorioLocal and the file name with a backslash. The remote name
            // drops the last five characters (".Risc") and adds ".Tmp", e.g. ABCDEFG123456X.Risc
            // becomes ABCDEFG123456X.Tmp.
            AbrirFTP2 = "put " + strDirectorioLocal + "\\" + strArchivoOrigen.Trim() + " " + strArchivoOrigen.Substring(0, strArchivoOrigen.Length - 5) + ".Tmp";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "ls -t " + EnvioSucursal2;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "quit";
            sw2.WriteLine(AbrirFTP2);

            sw2.Close();

            string FilesPut = "";
            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP.Trim();

            string Elimina;

            if (System.IO.File.Exists(FilesPut))
            {

                Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd("ftp", FilesPut);

                System.IO.File.Delete(Elimina);

                if (System.IO.File.Exists(EnvioSucursal2))
                {
                    System.IO.File.Delete(EnvioSucursal2);
                    return 1;
                
                }
                else
                {
                    return 0;
                }

            }
            else
            {
                return 0;
            }

            
        }

        /// <summary>
        /// Renames the remote .Tmp upload to its final name. It returns 1 when the listing file
        /// appeared and 0 otherwise; the rename's own reply is not examined.
        /// </summary>
        public int FTPRenombrarArchivoOficinas(string strArchivoOrigen, string strDirectorioRemoto, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {

            string EnvioSucursal = this.RutaEjecucionDT.Trim();
            EnvioSucursal += "\\";
            EnvioSucursal += strArchivoEjecutaFTP.Trim();

            string EnvioSucursal2 = this.RutaEjecucionDT.Trim();
            EnvioSucursal2 += strArchivoRetorno;

            System.IO.StreamWriter sw2;
            sw2 = new System.IO.StreamWriter(EnvioSucursal);

            string AbrirFTP2 = "Open " + PtoIpServidorFtp;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = UsuarioFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = _PasswordFTP;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "cd " + strDirectorioRemoto.Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            // The old name is built the same way as in the upload, by cutting five characters and
            // adding ".Tmp", so the two always refer to the same remote file.
            AbrirFTP2 = "rename " + strArchivoOrigen.Substring(0, strArchivoOrigen.Length - 5) + ".Tmp " + strArchivoOrigen.Trim();
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "ls -t " + EnvioSucursal2;
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "prompt";
            sw2.WriteLine(AbrirFTP2);

            AbrirFTP2 = "quit";
            sw2.WriteLine(AbrirFTP2);

            sw2.Close();

            string FilesPut = "";
            FilesPut = "";
            FilesPut += this.RutaEjecucionDT.Trim();
            FilesPut += "\\";
            FilesPut += strArchivoEjecutaFTP.Trim();

            if (System.IO.File.Exists(FilesPut))
            {

                string Elimina = FilesPut;

                FilesPut = "";
                FilesPut += " -v -s:";
                FilesPut += this.RutaEjecucionDT.Trim();
                FilesPut += "\\";
                FilesPut += strArchivoEjecutaFTP.Trim();

                EjecutaCmd("ftp", FilesPut);

                System.IO.File.Delete(Elimina);

                if (System.IO.File.Exists(EnvioSucursal2))
                {
                    System.IO.File.Delete(EnvioSucursal2);
                    return 1;

                }
                else
                {
                    return 0;
                }

            }
            else
            {
                return 0;
            }
            
        }

        /// <summary>
        /// Writes, but does not run, a script that lists StrCarpetaRaiz into the listing file. The
        /// listing path is RutaEjecucionDT with strArchivoRetorno appended directly.
        /// </summary>
        public void GeneraArchivoFTPCarpetasArchivos(string StrCarpetaRaiz, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string comandolist = this.RutaEjecucionDT.Trim();
            comandolist += "\\";
            comandolist += strArchivoEjecutaFTP.Trim();

            string KeyFtpmverremoto = this.RutaEjecucionDT.Trim();
            KeyFtpmverremoto += strArchivoRetorno;

            System.IO.StreamWriter sw;
            // A StreamWriter opened on a path replaces any earlier script of the same name.
            sw = new System.IO.StreamWriter(comandolist);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = _PasswordFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "cd " + StrCarpetaRaiz.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + KeyFtpmverremoto;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();


        }

        
        /// <summary>
        /// Writes the same listing script as GeneraArchivoFTPCarpetasArchivos. The branch-only
        /// folder check uses it.
        /// </summary>
        public void GeneraArchivoFTPCarpetasArchivosSoloParaTienda(string StrCarpetaRaiz, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string comandolist = this.RutaEjecucionDT.Trim();
            comandolist += "\\";
            comandolist += strArchivoEjecutaFTP.Trim();

            string KeyFtpmverremoto = this.RutaEjecucionDT.Trim();
            KeyFtpmverremoto += strArchivoRetorno;

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(comandolist);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = _PasswordFTP;
            sw.WriteLine(AbrirFTP);
            
            AbrirFTP = "cd " + StrCarpetaRaiz.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + KeyFtpmverremoto;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();


        }

        /// <summary>
        /// Writes the same listing script as GeneraArchivoFTPCarpetasArchivos. The all-branch
        /// folder check uses it.
        /// </summary>
        public void GeneraArchivoFTPCarpetasArchivosTodasTienda(string StrCarpetaRaiz, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string comandolist = this.RutaEjecucionDT.Trim();
            comandolist += "\\";
            comandolist += strArchivoEjecutaFTP.Trim();

            string KeyFtpmverremoto = this.RutaEjecucionDT.Trim();
            KeyFtpmverremoto += strArchivoRetorno;

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(comandolist);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = _PasswordFTP;
            sw.WriteLine(AbrirFTP);
            
            AbrirFTP = "cd " + StrCarpetaRaiz.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + KeyFtpmverremoto;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();


        }

        /// <summary>
        /// Same listing script again. FTPValidaYCreaDirectorioOficinas uses it with the files
        /// numbered 2.
        /// </summary>
        public void GeneraArchivoFTPCarpetasArchivosCreaCarpeta (string StrCarpetaRaiz, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string comandolist = this.RutaEjecucionDT.Trim();
            comandolist += "\\";
            comandolist += strArchivoEjecutaFTP.Trim();

            string KeyFtpmverremoto = this.RutaEjecucionDT.Trim();
            KeyFtpmverremoto += strArchivoRetorno;

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(comandolist);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = PasswordFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "cd " + StrCarpetaRaiz.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + KeyFtpmverremoto;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();

        }

        /// <summary>
        /// Same listing script, used to list the update folder whose file names the ftp pulls read.
        /// </summary>
        public void GeneraArchivoFTPCarpetasArchivosObtienedeOficinas(string StrCarpetaRaiz, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string comandolist = this.RutaEjecucionDT.Trim();
            comandolist += "\\";
            comandolist += strArchivoEjecutaFTP.Trim();

            string KeyFtpmverremoto = this.RutaEjecucionDT.Trim();
            KeyFtpmverremoto += strArchivoRetorno;

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(comandolist);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = PasswordFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "cd " + StrCarpetaRaiz.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + KeyFtpmverremoto;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();
        }
        
        /// <summary>
        /// Writes a script that issues mkdir for the given path, backslashes included, and then an
        /// ls into the listing file. The caller runs it and checks for the listing.
        /// </summary>
        public void CreaCarpetaFTP(string strCarpetaNueva, string strArchivoEjecutaFTP, string strArchivoRetorno)
        {
            string FileSalida = this.RutaEjecucionDT.Trim();
            FileSalida += strArchivoRetorno;

            string Comando = this.RutaEjecucionDT.Trim();
            Comando += "\\";
            Comando += strArchivoEjecutaFTP.Trim();

            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(Comando);

            string AbrirFTP = "Open " + PtoIpServidorFtp;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = UsuarioFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = _PasswordFTP;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "mkdir " + strCarpetaNueva.Trim();
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "ls -t " + FileSalida;
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "prompt";
            sw.WriteLine(AbrirFTP);

            AbrirFTP = "quit";
            sw.WriteLine(AbrirFTP);

            sw.Close();

        }

        /// <summary>
        /// Runs a command hidden and without the shell, and returns everything it wrote to standard
        /// output. If the process cannot start, for example when ftp is not found, the error is
        /// swallowed and an empty string is returned. Callers in this class do not use the returned
        /// text.
        /// </summary>
        private string EjecutaCmd(string strComando, string strCadenaEjecutar)
        {
            string output = "";
            // Set up the process with the ProcessStartInfo class.
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            try
            {
               
                System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo(strComando, strCadenaEjecutar);
                // Redirecting standard output requires UseShellExecute to be false.
                startInfo.UseShellExecute = false;
                startInfo.RedirectStandardOutput = true;
                process.StartInfo = startInfo;

               
                startInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                process.StartInfo.CreateNoWindow = true;
                process.Start();

                // ReadToEnd blocks until the process closes its output, so the method waits for
                // ftp to finish and ftp never stalls on a full pipe.
                output = process.StandardOutput.ReadToEnd();

            }
            catch
            {
            }
            finally
            {
                // Close frees the Process object's resources; it does not end the process.
                process.Close();
            }
            return output;
        }

        /// <summary>
        /// Same as EjecutaCmd. The all-branch pull and its folder check use it.
        /// </summary>
        private string EjecutaCmd4(string strComando, string strCadenaEjecutar)
        {
            string output = "";
            // Set up the process with the ProcessStartInfo class.
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            try
            {

                System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo(strComando, strCadenaEjecutar);
                startInfo.UseShellExecute = false;
                startInfo.RedirectStandardOutput = true;
                process.StartInfo = startInfo;


                startInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                process.StartInfo.CreateNoWindow = true;
                process.Start();

                output = process.StandardOutput.ReadToEnd();

            }
            catch
            {
            }
            finally
            {
                process.Close();
            }
            return output;
        }

        /// <summary>
        /// Same as EjecutaCmd. The branch-only pull and its folder check use it.
        /// </summary>
        private string EjecutaCmd5(string strComando, string strCadenaEjecutar)
        {
            string output = "";
            // Set up the process with the ProcessStartInfo class.
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            try
            {

                System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo(strComando, strCadenaEjecutar);
                startInfo.UseShellExecute = false;
                startInfo.RedirectStandardOutput = true;
                process.StartInfo = startInfo;


                startInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                process.StartInfo.CreateNoWindow = true;
                process.Start();

                output = process.StandardOutput.ReadToEnd();

            }
            catch
            {
            }
            finally
            {
                process.Close();
            }
            return output;
        }

        /// <summary>
        /// Appends the end-of-file marker text to a file in place. FileShare.None keeps any other
        /// handle from opening it during the write.
        /// </summary>
        private void AgregarFinArchivo(string strArchivo)
        {
            System.IO.FileStream fs = new System.IO.FileStream(strArchivo, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None);
            // GetBytes returns only the text's UTF-8 bytes. The true argument affects GetPreamble,
            // not these bytes, so no byte-order mark is written.
            byte[] info = new System.Text.UTF8Encoding(true).GetBytes("FIN  DE ARCHIVO RISC");
            // Seeking to the end appends the marker after the existing content instead of
            // overwriting its start.
            fs.Seek(0, System.IO.SeekOrigin.End);
            fs.Write(info, 0, info.Length);
            fs.Flush();
            fs.Close();
        }

        /// <summary>
        /// Same contract as MEjecutaArchivoSQL: one statement per nonblank line, all in one
        /// transaction, returning "1" or "0". The difference is that here the transaction commits
        /// before the reader is closed.
        /// </summary>
        public string FTPMEjecutaArchivoSQL(string NombreFichero, SqlConnection _ConexionSQL)
        {

            string EstatusEjecucion = "0";
            string bandera = "0";
            string bandera2 = "0";

            try
            {
                if (_ConexionSQL.State.ToString() != "Open")
                {
                    _ConexionSQL.Open();
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        bandera2 = "1";
                    }
                    else
                    {
                        if (_ConexionServidor.Length == 0)
                        {
                            MObtieneCadenaCon();
                        }

                        _ConexionSQL = MConectarSQL();
                        bandera = "1";
                    }
                }


                if (_ConexionSQL.State.ToString() == "Open" && System.IO.File.Exists(NombreFichero))
                {

                    SqlTransaction sqlTran = _ConexionSQL.BeginTransaction();
                    System.IO.StreamReader myFile = null;

                    try
                    {
                        myFile = new System.IO.StreamReader(NombreFichero);
                        string TextLine = "";
                        SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                        while (TextLine != null)
                        {
                            TextLine = myFile.ReadLine();
                            if (TextLine != null && TextLine.Trim().Length != 0)
                            {

                                myCommand.CommandText = TextLine;
                                myCommand.Transaction = sqlTran;
                                myCommand.ExecuteNonQuery();

                            }

                        }

                        sqlTran.Commit();
                        myFile.Close();
                        EstatusEjecucion = "1";

                    }
                    catch (Exception)
                    {
                        if (myFile != null) { myFile.Close(); }
                        sqlTran.Rollback();
                        EstatusEjecucion = "0";
                    }

                }
            }
            catch (Exception)
            {
                EstatusEjecucion = "0";
            }

            if (bandera == "1")
            {
                _ConexionSQL.Close();
            }
            if (bandera2 == "1")
            {
                _ConexionSQL.Close();
            }

            return EstatusEjecucion;


        }

        /// <summary>
        /// Same contract as MEjecutaArchivoSQL. The ftp.exe branch-only pull uses it.
        /// </summary>
        public string MEjecutaArchivoSQL5(string NombreFichero, SqlConnection _ConexionSQL)
        {

            string EstatusEjecucion = "0";
            string bandera = "0";
            string bandera2 = "0";

            try
            {
                if (_ConexionSQL.State.ToString() != "Open")
                {
                    _ConexionSQL.Open();
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        bandera2 = "1";
                    }
                    else
                    {
                        if (_ConexionServidor.Length == 0)
                        {
                            MObtieneCadenaCon();
                        }

                        _ConexionSQL = MConectarSQL();
                        bandera = "1";
                    }
                }


                if (_ConexionSQL.State.ToString() == "Open" && System.IO.File.Exists(NombreFichero))
                {

                    // One transaction covers the whole file, so a failing line rolls back every
                    // earlier line.
                    SqlTransaction sqlTran = _ConexionSQL.BeginTransaction();
                    System.IO.StreamReader myFile = null;

                    try
                    {
                        myFile = new System.IO.StreamReader(NombreFichero);
                        string TextLine = "";
                        SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                        while (TextLine != null)
                        {
                            TextLine = myFile.ReadLine();
                            if (TextLine != null && TextLine.Trim().Length != 0)
                            {

                                myCommand.CommandText = TextLine;
                                myCommand.Transaction = sqlTran;
                                myCommand.ExecuteNonQuery();

                            }

                        }

                        myFile.Close();
                        sqlTran.Commit();
                        EstatusEjecucion = "1";

                    }
                    catch (Exception)
                    {
                        if (myFile != null) { myFile.Close(); }
                        sqlTran.Rollback();
                        EstatusEjecucion = "0";
                    }

                }
            }
            catch (Exception)
            {
                EstatusEjecucion = "0";
            }

            if (bandera == "1")
            {
                _ConexionSQL.Close();
            }
            if (bandera2 == "1")
            {
                _ConexionSQL.Close();
            }

            return EstatusEjecucion;


        }

        /// <summary>
        /// Same contract as MEjecutaArchivoSQL. The ftp.exe all-branch pull and both FTPNET update
        /// pulls use it.
        /// </summary>
        public string MEjecutaArchivoSQL4(string NombreFichero, SqlConnection _ConexionSQL)
        {

            string EstatusEjecucion = "0";
            string bandera = "0";
            string bandera2 = "0";
            
            try
            {
                if (_ConexionSQL.State.ToString() != "Open")
                {
                    _ConexionSQL.Open();
                    if (_ConexionSQL.State.ToString() == "Open")
                    {
                        bandera2 = "1";
                    }
                    else
                    {
                        if (_ConexionServidor.Length == 0)
                        {
                            MObtieneCadenaCon();
                        }

                        _ConexionSQL = MConectarSQL();
                        bandera = "1";
                    }
                }


                // A missing file or a connection that is not open returns "0" with no error
                // raised.
                if (_ConexionSQL.State.ToString() == "Open" && System.IO.File.Exists(NombreFichero))
                {

                    SqlTransaction sqlTran = _ConexionSQL.BeginTransaction();
                    System.IO.StreamReader myFile = null;

                    try
                    {
                        myFile = new System.IO.StreamReader(NombreFichero);
                        string TextLine = "";
                        SqlCommand myCommand = new SqlCommand("", _ConexionSQL);

                        while (TextLine != null)
                        {
                            TextLine = myFile.ReadLine();
                            if (TextLine != null && TextLine.Trim().Length != 0)
                            {

                                myCommand.CommandText = TextLine;
                                myCommand.Transaction = sqlTran;
                                myCommand.ExecuteNonQuery();

                            }

                        }

                        myFile.Close();
                        sqlTran.Commit();
                        EstatusEjecucion = "1";

                    }
                    catch (Exception)
                    {
                        if (myFile != null) { myFile.Close(); }
                        sqlTran.Rollback();
                        EstatusEjecucion = "0";
                    }

                }
            }
            catch (Exception)
            {
                EstatusEjecucion = "0";
            }

            // Only connections opened or created here are closed; one that arrived open stays open
            // for the caller.
            if (bandera == "1")
            {
                _ConexionSQL.Close();
            }
            if (bandera2 == "1")
            {
                _ConexionSQL.Close();
            }

            return EstatusEjecucion;


        }

        //FIN FTP
    }
}
