/*
 * The test builds a one-table DataSet named ErrorData with the columns ErrorLog and Zimusyo and
 * two rows, and passes it to ErrorLogEdit.OutputEdit on a fresh EngineBase. It then expects
 * exactly one closed page on form CORTEQMT with layers "B,C". That page must hold the fields
 * ErrorLog, Zimusyo and Hiduke in that order, filled from the first row and today's date.
 */
using System;
using System.Data;
using Jalnorex.Pap05.Framework.Report.Engine;
using TechnicalSupport.UI;
using Xunit;

public class ErrorLogEditTests
{
    static OutputInfoItem Info(params string[][] rows)
    {
        var table = new DataTable("ErrorData");
        table.Columns.Add("ErrorLog");
        table.Columns.Add("Zimusyo");
        foreach (var r in rows) table.Rows.Add(r[0], r[1]);
        var ds = new DataSet();
        ds.Tables.Add(table);
        return new OutputInfoItem { Data = ds };
    }

    [Fact]
    public void OutputEdit_WritesFirstErrorRowAndTodayOnCORTEQMT()
    {
        var engine = new EngineBase();
        // The second row is there to show that only the first row reaches the page.
        new ErrorLogEdit().OutputEdit(engine, Info(new[] { "E001 落ちました", "東京事務所" }, new[] { "E002", "大阪" }));

        var page = Assert.Single(engine.Pages);
        Assert.Equal("CORTEQMT", page.Form);
        Assert.Equal("B,C", page.Layers);
        Assert.Equal(new[] { "ErrLog", "Zimusyo", "Hiduke" }, page.Fields.ConvertAll(f => f.Key));
        Assert.Equal("E001 落ちました", page["ErrLog"]);
        Assert.Equal("東京事務所", page["Zimusyo"]);
        Assert.Equal(DateTime.Now.ToString("yyyy年MM月dd日"), page["Hiduke"]);
        Assert.True(page.Closed);
    }
}
