// Example: prints the error-log support report (form CORTEQMT) for an error text and an office name.
// Usage: ErrorLogReport.exe "<error text>" "<office name>"
using System;
using System.Data;
using Jalnorex.Pap05.Framework.Report.Engine;
using TechnicalSupport.UI;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: ErrorLogReport <error text> <office name>");
            return 2;
        }
        var table = new DataTable("ErrorData");
        table.Columns.Add("ErrorLog");
        table.Columns.Add("Zimusyo");
        table.Rows.Add(args[0], args[1]);
        var data = new DataSet();
        data.Tables.Add(table);

        new ErrorLogEdit().OutputEdit(new EngineBase(Console.Out), new OutputInfoItem { Data = data });
        return 0;
    }
}
