// Stand-in for SMO (Microsoft.SqlServer.Management.Smo): each member sends the T-SQL that
// SQL Server takes, values as parameters wherever T-SQL allows them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.SqlServer.Management.Common;

namespace Microsoft.SqlServer.Management.Smo
{
    public enum DeviceType { File }
    public enum BackupActionType { Database }
    public enum RestoreActionType { Database }

    public class Server
    {
        public ServerConnection ConnectionContext { get; } = new ServerConnection();

        /// <summary>
        /// Each read queries sys.databases again, so attaches and drops show at once. SMO's
        /// Server.Databases keeps what it loaded until it is refreshed.
        /// </summary>
        public DatabaseCollection Databases => new DatabaseCollection(this);

        public void AttachDatabase(string name, StringCollection files)
        {
            var sql = "EXEC sp_attach_db @dbname = @dbname";
            var parameters = new List<string> { "dbname", name };
            for (int i = 1; i <= files.Count; i++)
            {
                sql += $", @filename{i} = @filename{i}";
                parameters.AddRange(new[] { "filename" + i, files[i - 1] });
            }
            ConnectionContext.Query(sql, parameters.ToArray());
        }

        public void DetachDatabase(string name, bool updateStatistics) =>
            ConnectionContext.Query("EXEC sp_detach_db @dbname = @dbname, @skipchecks = @skipchecks", "dbname", name, "skipchecks", updateStatistics ? "false" : "true");

        public void KillAllProcesses(string databaseName)
        {
            foreach (object[] session in ConnectionContext.Query("SELECT session_id FROM sys.dm_exec_sessions WHERE database_id = DB_ID(@name)", "name", databaseName))
                ConnectionContext.Query("KILL " + Convert.ToInt32(session[0]));
        }
    }

    public class DatabaseCollection : IEnumerable
    {
        private readonly Server server;
        private readonly List<string> names;

        internal DatabaseCollection(Server server)
        {
            this.server = server;
            names = server.ConnectionContext.Query("SELECT name FROM sys.databases").Select(row => (string)row[0]).ToList();
        }

        public int Count => names.Count;

        /// <summary>null when the server holds no database of that name.</summary>
        public Database this[string name] =>
            names.Where(n => string.Equals(n, name, StringComparison.OrdinalIgnoreCase)).Select(n => new Database(server, n)).FirstOrDefault();

        public IEnumerator GetEnumerator() => names.Select(n => new Database(server, n)).GetEnumerator();
    }

    public class DataFile
    {
        public string Name { get; internal set; }
        public string FileName { get; internal set; }
    }

    public class LogFile : DataFile { }

    public class FileGroup
    {
        public List<DataFile> Files { get; } = new List<DataFile>();
    }

    public class Database
    {
        private readonly Server server;

        internal Database(Server server, string name)
        {
            this.server = server;
            Name = name;
            var primary = new FileGroup();
            FileGroups.Add(primary);
            foreach (object[] file in server.ConnectionContext.Query("SELECT name, physical_name, type FROM sys.master_files WHERE database_id = DB_ID(@name)", "name", name))
            {
                if (Convert.ToInt32(file[2]) == 1)
                    LogFiles.Add(new LogFile { Name = (string)file[0], FileName = (string)file[1] });
                else
                    primary.Files.Add(new DataFile { Name = (string)file[0], FileName = (string)file[1] });
            }
        }

        public string Name { get; }
        public List<FileGroup> FileGroups { get; } = new List<FileGroup>();
        public List<LogFile> LogFiles { get; } = new List<LogFile>();

        /// <summary>The folder of the primary data file, without a trailing separator.</summary>
        public string PrimaryFilePath
        {
            get
            {
                string file = FileGroups[0].Files[0].FileName;
                return file.Substring(0, Math.Max(0, file.LastIndexOfAny(new[] { '\\', '/' })));
            }
        }

        public void Drop() => server.ConnectionContext.Query("DROP DATABASE [" + Name.Replace("]", "]]") + "]");
    }

    public class BackupDeviceItem
    {
        public BackupDeviceItem(string name, DeviceType deviceType)
        {
            Name = name;
            DeviceType = deviceType;
        }

        public string Name { get; }
        public DeviceType DeviceType { get; }
    }

    public class BackupDeviceList : List<BackupDeviceItem>
    {
        public void AddDevice(string name, DeviceType deviceType) => Add(new BackupDeviceItem(name, deviceType));
    }

    public class Backup
    {
        public BackupDeviceList Devices { get; } = new BackupDeviceList();
        public string Database { get; set; }
        public BackupActionType Action { get; set; }

        /// <summary>
        /// Only the first device is used, and Action is ignored. SMO writes a backup across every
        /// device in the list.
        /// </summary>
        public void SqlBackup(Server server) =>
            server.ConnectionContext.Query("BACKUP DATABASE @name TO DISK = @disk", "name", Database, "disk", Devices[0].Name);
    }

    public class RelocateFile
    {
        public RelocateFile(string logicalFileName, string physicalFileName)
        {
            LogicalFileName = logicalFileName;
            PhysicalFileName = physicalFileName;
        }

        public string LogicalFileName { get; }
        public string PhysicalFileName { get; }
    }

    public class Restore
    {
        public BackupDeviceList Devices { get; } = new BackupDeviceList();
        public string Database { get; set; }
        public bool ReplaceDatabase { get; set; }
        public bool NoRecovery { get; set; }
        public RestoreActionType Action { get; set; }
        public List<RelocateFile> RelocateFiles { get; } = new List<RelocateFile>();

        /// <summary>
        /// Only the first device is read, and Action is ignored. SMO restores from all the devices
        /// in the list.
        /// </summary>
        public void SqlRestore(Server server)
        {
            var options = new List<string>();
            var parameters = new List<string> { "name", Database, "disk", Devices[0].Name };
            if (ReplaceDatabase)
                options.Add("REPLACE");
            for (int i = 0; i < RelocateFiles.Count; i++)
            {
                options.Add($"MOVE @logical{i} TO @physical{i}");
                parameters.AddRange(new[] { "logical" + i, RelocateFiles[i].LogicalFileName, "physical" + i, RelocateFiles[i].PhysicalFileName });
            }
            options.Add(NoRecovery ? "NORECOVERY" : "RECOVERY");
            server.ConnectionContext.Query("RESTORE DATABASE @name FROM DISK = @disk WITH " + string.Join(", ", options), parameters.ToArray());
        }
    }

    public static class SmoApplication
    {
        /// <summary>
        /// Asks the SQL Server Browser (UDP 1434) of the host in the environment variable
        /// SQLBROWSER_HOST, this machine when unset, instead of broadcasting to the network.
        /// </summary>
        public static DataTable EnumAvailableSqlServers(bool localOnly)
        {
            // Only Server and Instance columns are filled. SMO's table also has Name, IsClustered,
            // Version and IsLocal.
            var table = new DataTable();
            table.Columns.Add("Server");
            table.Columns.Add("Instance");
            byte[] answer;
            using (var udp = new UdpClient())
            {
                udp.Client.ReceiveTimeout = 2000;
                // localOnly is ignored here.
                udp.Send(new byte[] { 3 }, 1, Environment.GetEnvironmentVariable("SQLBROWSER_HOST") ?? "localhost", 1434);
                var from = new IPEndPoint(IPAddress.Any, 0);
                try
                {
                    answer = udp.Receive(ref from);
                }
                catch (SocketException)
                {
                    return table;
                }
            }
            // 0x05, a two-byte length, then "ServerName;X;InstanceName;Y;...;;" for each instance.
            foreach (string instance in Encoding.ASCII.GetString(answer, 3, answer.Length - 3).Split(new[] { ";;" }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = instance.Split(';');
                table.Rows.Add(parts[1], parts[3]);
            }
            return table;
        }
    }
}
