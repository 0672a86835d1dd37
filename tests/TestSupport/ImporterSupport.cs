using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Xml;
using Microsoft.Win32;

namespace TestSupport
{
    /// <summary>One SQL Server stand-in with db/FlexReport.sql for all tests of a class (IClassFixture).</summary>
    public sealed class SqlServerFixture : IDisposable
    {
        public readonly SqlServerStandIn Sql = new SqlServerStandIn();

        /// <summary>Each row's columns joined by spaces; dates as "MM-dd HH:mm".</summary>
        public string[] Rows(string query) => Rows(Sql.ConnectionString(), query);

        /// <summary>Each row of the query's result, its columns joined by separator; dates in dateFormat.</summary>
        public static string[] Rows(string connectionString, string query, string separator = " ", string dateFormat = "MM-dd HH:mm")
        {
            var rows = new List<string>();
            using (var c = new SqlConnection(connectionString))
            using (var cmd = new SqlCommand(query, c))
            {
                c.Open();
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                    {
                        var cells = new string[r.FieldCount];
                        for (int i = 0; i < cells.Length; i++)
                            cells[i] = r[i] is DateTime d ? d.ToString(dateFormat) : r[i].ToString();
                        rows.Add(string.Join(separator, cells));
                    }
            }
            return rows.ToArray();
        }

        public void Dispose() => Sql.Dispose();
    }

    /// <summary>
    /// The importers' registry key (HKLM, in the test registry). Mono caches an open key and writes
    /// it later: values set here are flushed and the key closed before a program reads them.
    /// </summary>
    public static class CoreRegistry
    {
        public const string Key = @"SOFTWARE\FENROTOR World\FENROTOR FlexReport Core";

        public static void Set(Action<RegistryKey> set)
        {
            TestRegistry.Use();
            using (var k = Registry.LocalMachine.CreateSubKey(Key))
            {
                set(k);
                k.Flush();
            }
        }

        /// <summary>A multi-string value as the program left it, read from the file Mono keeps it in
        /// (this process may still hold the key's older values).</summary>
        public static string[] GetStrings(string name)
        {
            var doc = new XmlDocument();
            doc.Load(Path.Combine(TestRegistry.Folder, "LocalMachine", Key.ToLowerInvariant().Replace('\\', Path.DirectorySeparatorChar), "values.xml"));
            var nodes = doc.SelectNodes("/values/value[@name='" + name + "']/string");
            var values = new string[nodes.Count];
            for (int i = 0; i < values.Length; i++) values[i] = nodes[i].InnerText;
            return values;
        }
    }
}
