// Makes the program's database on the SQL Server stand-in the first time the programs start,
// through 006's own AONewDB: CREATE DATABASE, logins, the create-tables script. Its master-file
// step (MasterDB.cdb through OLE DB) fails on Mono and is reported; the master rows script
// that ships beside the create-tables script then runs through the same AONewDB.gf_CreateTables.
// Usage: mono MakeDatabase.exe server database user password scriptsFolder
using System;
using System.Data.SqlClient;
using System.IO;

static class MakeDatabase
{
    static int Main(string[] args)
    {
        var db = new _MLibCommon.AONewDB
        {
            gs_ServerName = args[0], gs_DatabaseName = args[1], gs_UserName = args[2], gs_Password = args[3],
            gb_WindowsAuthentication = false,
            gs_ScriptPath = Path.Combine(args[4], "AO2016_CreateTables.sql"),
            gs_MasterDBPath = Path.Combine(args[4], "MasterDB.cdb"),
        };
        string conn = "User ID=" + db.gs_UserName + ";Pwd=" + db.gs_Password + ";Data Source=" + db.gs_ServerName + ";database=" + db.gs_DatabaseName + ";";
        try
        {
            using (var cn = new SqlConnection(conn + "Pooling=false;"))
            {
                cn.Open();
                new SqlCommand("SELECT COUNT(*) FROM ol_client", cn).ExecuteScalar();
                Console.WriteLine("database " + db.gs_DatabaseName + " is there");
                return 0;
            }
        }
        catch (SqlException) { }
        string err = "";
        if (!db.gf_CreateDatabase(ref err))
            Console.WriteLine("AONewDB: " + err);
        err = "";
        if (!db.gf_CreateTables(Path.Combine(args[4], "AO2016_MasterRows.sql"), conn, ref err))
        {
            Console.WriteLine("master rows: " + err);
            return 1;
        }
        Console.WriteLine("database " + db.gs_DatabaseName + " made");
        return 0;
    }
}
