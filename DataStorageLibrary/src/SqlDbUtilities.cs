/*
 * Static helpers that each run one SQL command against SQL Server. Each call opens its own
 * connection from the given connection string, executes the command, and disposes the command and
 * the connection before returning. Calls share no state, so they can be made in any order.
 */
using System.Data.SqlClient;
using System.Data;
using System.Collections.Generic;

namespace DataStorageLibrary
{
    public class SqlDbUtilities
    {
        public SqlDbUtilities() { }

        public static void ExecuteNonQuery(string ConnectionString, string CommandText)
        {
            using (SqlConnection connect = new SqlConnection(ConnectionString))
            {
                connect.Open();
                using (SqlCommand cmd = new SqlCommand(CommandText, connect))
                {
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public static void ExecuteNonQuery(string ConnectionString, string CommandText, List<SqlParameter> Parameters)
        {
            using (SqlConnection connect = new SqlConnection(ConnectionString))
            {
                connect.Open();
                using (SqlCommand cmd = new SqlCommand(CommandText, connect))
                {
                    // Parameters must not be null in this overload; only GetDataTable accepts a
                    // null list.
                    foreach (SqlParameter parm in Parameters)
                    {
                        cmd.Parameters.Add(parm);
                    }
                    cmd.ExecuteNonQuery();
                }
            }
        }
        public static object ExecuteScalar(string ConnectionString, string CommandText)
        {
            using (SqlConnection connect = new SqlConnection(ConnectionString))
            {
                connect.Open();
                using (SqlCommand cmd = new SqlCommand(CommandText, connect))
                {
                    // This returns the first column of the first row: null when no rows come back,
                    // or DBNull.Value when that column is database null.
                    return cmd.ExecuteScalar();
                }
            }
        }

        public static DataTable GetDataTable(string ConnectionString, string CommandText, List<SqlParameter> Parameters = null)
        {
            using (SqlConnection connect = new SqlConnection(ConnectionString))
            {
                connect.Open();
                using (SqlCommand cmd = new SqlCommand(CommandText, connect))
                {
                    if (Parameters != null) cmd.Parameters.AddRange(Parameters.ToArray());
                    using (SqlDataAdapter adap = new SqlDataAdapter(cmd))
                    {
                        DataTable dt = new DataTable();
                        // Fill builds the columns from the result schema, so an empty result still
                        // gives a table with columns but no rows.
                        adap.Fill(dt);
                        return dt;
                    }
                }
            }
        }
    }
}
