/*
 * Wraps SQL Server Management Objects calls that list servers and databases, attach, detach, drop,
 * back up and restore databases, and read a database's primary file folder. Each method that takes
 * a server builds its own Server object with SQL Server authentication from the given instance,
 * login and password. It connects, does one operation and disconnects, so no connection or state
 * is kept between calls. Failures are not thrown. String methods return text starting with
 * "#Error" plus the exception message, the methods that change databases return an empty string on
 * success, and BasesCount returns 0.
 */
using Microsoft.SqlServer.Management.Common;
using Microsoft.SqlServer.Management.Smo;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Specialized;
using System.Data;
using System.Diagnostics;
using System.IO;
namespace LanraFen
{
    /// <summary>
    /// Errors can be told apart from paths and comma lists by their leading "#Error"; the methods
    /// that change a database return "" only on success.
    /// </summary>
    public class ConexionSQL : IConexionSQL
    {
        [DebuggerNonUserCode]
        public ConexionSQL()
        {
        }

        /// <summary>
        /// Returns the folder SMO reports as the primary file path of database sBase. A failure to
        /// connect or a failed lookup of the database ends in the catch and comes back as an
        /// "#Error obteniendo path" message.
        /// </summary>
        public string PathBase(string sServidor, string sBase, string sUsuario, string sPass = "")
        {
            string str;
            // LoginSecure = false selects SQL Server authentication, so sUsuario and sPass are
            // sent as the login; every method here repeats this setup.
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
                str = server.Databases[sBase].PrimaryFilePath;
                server.ConnectionContext.Disconnect();
            }
            catch (Exception exception)
            {
                // SetProjectError and ClearProjectError set the Visual Basic Err object from the
                // caught exception and then reset it, so no error state is left behind for the
                // caller.
                ProjectData.SetProjectError(exception);
                // Disconnect is called here even when Connect itself was the step that failed.
                server.ConnectionContext.Disconnect();
                str = "#Error obteniendo path: " + exception.Message;
                ProjectData.ClearProjectError();
            }
            return str;
        }

        /// <summary>
        /// Counts every database SMO lists on the server, system databases included, and returns 0
        /// on any failure.
        /// </summary>
        public int BasesCount(string sServidor, string sUsuario, string sPass = "")
        {
            int intBases;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
                intBases = server.Databases.Count;
                server.ConnectionContext.Disconnect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                intBases = 0;
                ProjectData.ClearProjectError();
            }
            return intBases;
        }

        /// <summary>
        /// Attaches a data file as a database, named sNombreBase or, when that is empty, after the
        /// file name. The name is derived by assuming the extension is exactly four characters,
        /// such as ".mdf".
        /// </summary>
        public string AdjuntarBase(string sRutaBaseOrigen, string sServidor, string sUsuario, string sPass = "", string sNombreBase = "")
        {
            string str;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            try
            {
                // Example: for "C:\Datos\Ventas.mdf", InStrRev finds the last backslash at 9, so
                // Mid from 10 gives "Ventas.mdf", and trimming 4 characters below leaves "Ventas".
                string sNombre = Strings.Mid(sRutaBaseOrigen, Strings.InStrRev(sRutaBaseOrigen, @"\") + 1);
                // Same example: the path has length 19, the first 15 characters are
                // "C:\Datos\Ventas", and appending gives "C:\Datos\Ventas_log.ldf".
                string sRutaLog = Strings.Mid(sRutaBaseOrigen, 1, Strings.Len(sRutaBaseOrigen) - 4) + "_log.ldf";
                sNombre = Strings.Mid(sNombre, 1, Strings.Len(sNombre) - 4);
                StringCollection filesToAttach = new StringCollection();
                filesToAttach.Add(sRutaBaseOrigen);
                // The log file is added only if this process can see it at that path; otherwise
                // only the data file is passed to AttachDatabase.
                if (File.Exists(sRutaLog))
                {
                    filesToAttach.Add(sRutaLog);
                }
                // A null sNombreBase falls back to the derived name too.
                if (string.IsNullOrEmpty(sNombreBase))
                {
                    server.AttachDatabase(sNombre, filesToAttach);
                }
                else
                {
                    server.AttachDatabase(sNombreBase, filesToAttach);
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                str = "#Error adjuntando base :" + sRutaBaseOrigen + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            server.ConnectionContext.Disconnect();
            return "";
        }

        /// <summary>
        /// Drops database sNombreBase. No sessions are ended first, so if the database is in use,
        /// or the name is not found on the server, the failure comes back as "#Error borrando
        /// base".
        /// </summary>
        public string EliminarBase(string sNombreBase, string sServidor, string sUsuario, string sPass = "")
        {
            string str;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                // A failed connect returns at once without calling Disconnect.
                server.ConnectionContext.Connect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            try
            {
                server.Databases[sNombreBase].Drop();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                str = "#Error borrando base :" + sNombreBase + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            server.ConnectionContext.Disconnect();
            return "";
        }

        public string SepararBase(string sNombreBase, string sServidor, string sUsuario, string sPass = "")
        {
            string str;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            try
            {
                // Ending the database's sessions first keeps DetachDatabase from failing on open
                // connections. The false argument skips updating statistics before the detach.
                server.KillAllProcesses(sNombreBase);
                server.DetachDatabase(sNombreBase, false);
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                str = "#Error separando base :" + sNombreBase + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            server.ConnectionContext.Disconnect();
            return "";
        }

        /// <summary>
        /// Restores a backup file over database sNombreBase, which is replaced if it already
        /// exists. It relocates the restored files when the target name differs from the backup's.
        /// </summary>
        public string RestaurarCopia(string sRutaBaseOrigen, string sNombreBase, string sServidor, string sUsuario, string sPass = "")
        {
            string str;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            try
            {
                // Example: for "D:\Copias\Ventas.bak", sCarpeta is "D:\Copias\" with its trailing
                // backslash, and sNombreCopia ends up as "Ventas" after the four-character
                // extension is cut.
                string sCarpeta = Strings.Mid(sRutaBaseOrigen, 1, Strings.InStrRev(sRutaBaseOrigen, @"\"));
                string sNombreCopia = Strings.Mid(sRutaBaseOrigen, Strings.InStrRev(sRutaBaseOrigen, @"\") + 1);
                sNombreCopia = Strings.Mid(sNombreCopia, 1, Strings.Len(sNombreCopia) - 4);
                Restore restore = new Restore();
                restore.Devices.AddDevice(sRutaBaseOrigen, DeviceType.File);
                restore.Database = sNombreBase;
                // ReplaceDatabase lets the restore overwrite an existing database of that name.
                restore.ReplaceDatabase = true;
                restore.Action = RestoreActionType.Database;
                // InStr uses binary, case-sensitive comparison. If sNombreBase does not appear in
                // the path, as with "Ventas2" and "D:\Copias\Ventas.bak", the files are relocated.
                // Otherwise they keep the paths stored in the backup.
                if (Strings.InStr(sRutaBaseOrigen, sNombreBase) == 0)
                {
                    // The logical file names are taken from a database on the server named like
                    // the backup file. No relocation is added when no such database is found.
                    Database database = server.Databases[sNombreCopia];
                    if (database != null)
                    {
                        // Only the first data file and the first log file are relocated. For the
                        // example, they move to "D:\Copias\Ventas2.mdf" and
                        // "D:\Copias\Ventas2_log.ldf".
                        string sNombreDatos = database.FileGroups[0].Files[0].Name;
                        string sNombreLog = database.LogFiles[0].Name;
                        // With NoRecovery false, the database is brought online once the restore
                        // finishes.
                        restore.NoRecovery = false;
                        restore.RelocateFiles.Add(new RelocateFile(sNombreDatos, sCarpeta + sNombreBase + ".mdf"));
                        restore.RelocateFiles.Add(new RelocateFile(sNombreLog, sCarpeta + sNombreBase + "_log.ldf"));
                    }
                }
                restore.SqlRestore(server);
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                str = "#Error restaurando copia de la base :" + sRutaBaseOrigen + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            server.ConnectionContext.Disconnect();
            return "";
        }

        /// <summary>
        /// Writes a full backup of sNombreBase to sRutaDestino. The server performs the write, so
        /// the path is read on the SQL Server machine.
        /// </summary>
        public string RealizarCopia(string sRutaDestino, string sNombreBase, string sServidor, string sUsuario, string sPass = "")
        {
            string str;
            Server server = new Server()
            {
                ConnectionContext = { ServerInstance = sServidor, LoginSecure = false, Login = sUsuario, Password = sPass }
            };
            try
            {
                server.ConnectionContext.Connect();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            try
            {
                Backup backup = new Backup();
                backup.Devices.AddDevice(sRutaDestino, DeviceType.File);
                backup.Database = sNombreBase;
                backup.Action = BackupActionType.Database;
                backup.SqlBackup(server);
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                server.ConnectionContext.Disconnect();
                str = "#Error realizando copia de la base :" + sNombreBase + " " + exception.Message;
                ProjectData.ClearProjectError();
                return str;
            }
            server.ConnectionContext.Disconnect();
            return "";
        }

        /// <summary>
        /// Returns visible SQL Server instances as a comma-separated list, "" when none are found,
        /// or an "#Error" message if enumeration fails.
        /// </summary>
        public string ServidoresSQL()
        {
            string str;
            string sLista = "";
            try
            {
                // The false argument enumerates servers across the network rather than only local
                // ones.
                foreach (DataRow drFila in SmoApplication.EnumAvailableSqlServers(false).Rows)
                {
                    // Named instances become "Server\Instance", and a null or empty Instance
                    // leaves just the server. Example: rows (PC1, SQLEXPRESS) and (PC2, null) give
                    // "PC1\SQLEXPRESS,PC2".
                    string sServidor = !(drFila["Instance"] == DBNull.Value) & (Strings.Len(drFila["Instance"].ToString()) > 0) ? (drFila["Server"].ToString() + @"\" + drFila["Instance"].ToString()) : drFila["Server"].ToString();
                    sLista += Strings.Len(sLista) > 0 ? "," + sServidor : sServidor;
                }
                str = sLista;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con servidores: " + exception.Message;
                ProjectData.ClearProjectError();
            }
            return str;
        }

        /// <summary>
        /// Returns the names of all databases on the server as a comma-separated list, such as
        /// "master,model,Ventas".
        /// </summary>
        public string BasesSQL(string sServidor, string sUsuario, string sPass = "")
        {
            string str;
            string sLista = "";
            Server server = new Server();
            try
            {
                server.ConnectionContext.ServerInstance = sServidor;
                server.ConnectionContext.LoginSecure = false;
                server.ConnectionContext.Login = sUsuario;
                server.ConnectionContext.Password = sPass;
                // A failed connect is reported here with the server name, apart from the later
                // listing failures.
                try
                {
                    server.ConnectionContext.Connect();
                }
                catch (Exception exception)
                {
                    ProjectData.SetProjectError(exception);
                    str = "#Error conectando con servidor :" + sServidor + " " + exception.Message;
                    ProjectData.ClearProjectError();
                    return str;
                }
                foreach (Database oDatabase in server.Databases)
                {
                    sLista += Strings.Len(sLista) > 0 ? "," + oDatabase.Name : oDatabase.Name;
                }
                server.ConnectionContext.Disconnect();
                str = sLista;
            }
            catch (Exception exception)
            {
                // This outer handler covers failures while reading the database list after the
                // connection succeeded.
                ProjectData.SetProjectError(exception);
                str = "#Error conectando con bases: " + exception.Message;
                ProjectData.ClearProjectError();
            }
            return str;
        }
    }
}
