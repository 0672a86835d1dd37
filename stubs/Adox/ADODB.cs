// Stand-in for ADODB (Microsoft ActiveX Data Objects, COM): Connection with the members the
// callers use. Open checks that the Jet file named by the Data Source exists.
namespace ADODB
{
    public class Connection
    {
        public string ConnectionString { get; set; }
        public int State { get; private set; }

        public void Open()
        {
            ADOX.JetPath.MustExist(ADOX.JetPath.DataSource(ConnectionString));
            State = 1;
        }

        public void Close()
        {
            State = 0;
        }
    }
}
