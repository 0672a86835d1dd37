// Stand-in helper for ADODB, ADOX and JRO (COM libraries of Microsoft ADO / Jet): reads the
// "Data Source" of a Jet OLE DB connection string.
using System;
using System.IO;

namespace ADOX
{
    internal static class JetPath
    {
        internal static string DataSource(string connectionString)
        {
            foreach (string part in (connectionString ?? "").Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0 && part.Substring(0, eq).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))
                    return part.Substring(eq + 1).Trim();
            }
            throw new ArgumentException("No Data Source in the connection string.");
        }

        internal static void MustExist(string path)
        {
            if (!File.Exists(path)) throw new FileNotFoundException("Could not find file '" + path + "'.", path);
        }
    }
}
