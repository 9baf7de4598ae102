// Stand-in for SMO's Microsoft.SqlServer.Management.Common.ServerConnection: a SQL Server
// connection through System.Data.SqlClient, with the helpers the Smo stand-in sends T-SQL with.
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Microsoft.SqlServer.Management.Common
{
    public class ServerConnection
    {
        private SqlConnection connection;

        public string ServerInstance { get; set; }
        public bool LoginSecure { get; set; } = true;
        public string Login { get; set; }
        public string Password { get; set; }

        /// <summary>
        /// In this stub, Query only uses the connection opened here, so Connect must come first.
        /// SMO's ServerConnection opens its connection by itself when it is first used.
        /// </summary>
        public void Connect()
        {
            var builder = new SqlConnectionStringBuilder { DataSource = ServerInstance, IntegratedSecurity = LoginSecure, Pooling = false };
            if (!LoginSecure)
            {
                builder.UserID = Login;
                builder.Password = Password;
            }
            connection = new SqlConnection(builder.ConnectionString);
            connection.Open();
        }

        public void Disconnect()
        {
            connection?.Dispose();
            connection = null;
        }

        /// <summary>Runs sql with the given name/value pairs as parameters and returns its rows.</summary>
        internal List<object[]> Query(string sql, params string[] namesAndValues)
        {
            var rows = new List<object[]>();
            using (var command = new SqlCommand(sql, connection))
            {
                for (int i = 0; i < namesAndValues.Length; i += 2)
                    command.Parameters.AddWithValue("@" + namesAndValues[i], namesAndValues[i + 1]);
                using (SqlDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        var row = new object[reader.FieldCount];
                        reader.GetValues(row);
                        rows.Add(row);
                    }
            }
            return rows;
        }
    }
}
