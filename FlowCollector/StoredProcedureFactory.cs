/*
 * Builds a SqlCommand that runs the named stored procedure. With bBuild set, DeriveParameters asks
 * the server for the procedure's parameter list, which needs an open connection.
 */
using System.Data;
using System.Data.SqlClient;

public sealed class StoredProcedureFactory
{
    public static SqlCommand CreateCommand(SqlConnection connection, string procedureName, bool bBuild)
    {
        SqlCommand cmd = new SqlCommand(procedureName, connection);
        cmd.CommandType = CommandType.StoredProcedure;

        if (bBuild)
        {
            SqlCommandBuilder.DeriveParameters(cmd);
        }

        return cmd;
    }
}
