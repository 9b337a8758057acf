// Makes the program's database on the SQL Server stand-in the first time the programs start,
// through 006's own AONewDB: CREATE DATABASE, logins, the create-tables script. Its master-file
// step (MasterDB.cdb through OLE DB) fails on Mono and is reported; the master rows script
// that ships beside the create-tables script then runs through the same AONewDB.gf_CreateTables.
// The folders that 005's folder settings would save (templates, project and contact documents,
// legacy invoices) are set to folders of this machine under documentsFolder, and the company name
// (which 005's New asks for) to companyName.
// Usage: mono MakeDatabase.exe server database user password scriptsFolder documentsFolder companyName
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
        using (var cn = new SqlConnection(conn))
        {
            cn.Open();
            var cmd = new SqlCommand("UPDATE preferences SET doc_storage_path_win = @templates, doc_link_path_win = @documents; UPDATE invoice_defaults SET invoices_path_pc = @invoices; UPDATE ol_client SET company_name = @company", cn);
            cmd.Parameters.AddWithValue("@templates", Path.Combine(args[5], "Templates2016"));
            cmd.Parameters.AddWithValue("@documents", args[5]);
            cmd.Parameters.AddWithValue("@invoices", Path.Combine(args[5], "Invoices"));
            cmd.Parameters.AddWithValue("@company", args[6]);
            cmd.ExecuteNonQuery();
        }
        foreach (var folder in new[] { "Templates2016", "Invoices", Path.Combine("Storage", "Templates") })
            Directory.CreateDirectory(Path.Combine(args[5], folder));
        Console.WriteLine("database " + db.gs_DatabaseName + " made");
        return 0;
    }
}
