// Stand-in for JRO (Microsoft Jet and Replication Objects, COM): JetEngine.CompactDatabase.
// Without the Jet engine the compacted database is a copy of the source; as with Jet, the
// source must exist and the destination must not.
using System.IO;

namespace JRO
{
    public class JetEngine
    {
        public void CompactDatabase(string SourceConnection, string Destconnection)
        {
            string source = ADOX.JetPath.DataSource(SourceConnection);
            string dest = ADOX.JetPath.DataSource(Destconnection);
            ADOX.JetPath.MustExist(source);
            if (File.Exists(dest)) throw new IOException("Database already exists: " + dest);
            File.Copy(source, dest);
        }
    }

    public class JetEngineClass : JetEngine
    {
    }
}
