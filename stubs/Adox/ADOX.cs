// Stand-in for ADOX (Microsoft ADO Ext. for DDL and Security, COM): Catalog, Tables, Table and
// Properties with the members the callers use. Catalog.Create makes the (empty) database file,
// failing like ADOX when it already exists; Tables keeps the appended tables by name.
using System;
using System.Collections.Generic;
using System.IO;

namespace ADOX
{
    public class Catalog
    {
        public object ActiveConnection { get; set; }
        public Tables Tables { get; } = new Tables();

        public object Create(string connectString)
        {
            string path = JetPath.DataSource(connectString);
            if (File.Exists(path)) throw new IOException("Database already exists: " + path);
            File.WriteAllBytes(path, new byte[0]);
            var cn = new ADODB.Connection { ConnectionString = connectString };
            cn.Open();
            ActiveConnection = cn;
            return cn;
        }
    }

    public class Tables
    {
        private readonly Dictionary<string, Table> items = new Dictionary<string, Table>(StringComparer.OrdinalIgnoreCase);

        public int Count => items.Count;

        /// <summary>
        /// An integer index is looked up here as a name (0 becomes "0"), whereas ADOX's Tables also
        /// accepts an ordinal position.
        /// </summary>
        public Table this[object item] => items[item.ToString()];

        public void Append(object item)
        {
            var table = (Table)item;
            if (string.IsNullOrEmpty(table.Name)) throw new ArgumentException("The table has no name.");
            if (items.ContainsKey(table.Name)) throw new ArgumentException("Table '" + table.Name + "' already exists.");
            items.Add(table.Name, table);
        }

        public void Delete(object item)
        {
            if (!items.Remove(item.ToString())) throw new ArgumentException("Item cannot be found in the collection: " + item);
        }
    }

    public class Table
    {
        public string Name { get; set; }
        public Catalog ParentCatalog { get; set; }
        public Properties Properties { get; } = new Properties();
    }

    public class Properties
    {
        private readonly Dictionary<string, Property> items = new Dictionary<string, Property>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// An unknown name adds an empty property here; ADOX raises an error for a name the
        /// provider does not define.
        /// </summary>
        public Property this[object item]
        {
            get
            {
                string name = item.ToString();
                if (!items.TryGetValue(name, out Property p)) items.Add(name, p = new Property { Name = name });
                return p;
            }
        }
    }

    public class Property
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }
}
