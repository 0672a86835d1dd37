// Example: prints the two tables ClsLM_X.GetData returns for the LM-X status file named on the command line.
using System;
using System.Data;
using System.Linq;
using LM_X_DLL;

class Program
{
    static void Main(string[] args)
    {
        DataSet ds = new ClsLM_X().GetData(args[0]);
        foreach (DataTable table in ds.Tables)
        {
            Console.WriteLine(string.Join(" | ", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName)));
            foreach (DataRow row in table.Rows)
                Console.WriteLine(string.Join(" | ", row.ItemArray));
            Console.WriteLine();
        }
    }
}
