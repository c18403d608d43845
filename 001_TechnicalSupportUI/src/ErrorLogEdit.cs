/*
 * Writes the first ErrorData row's ErrorLog and Zimusyo values and today's date onto the CORTEQMT
 * form with layers B and C, then closes the form.
 */
using Jalnorex.Pap05.Framework.Report.Engine;
using Microsoft.VisualBasic;

namespace TechnicalSupport.UI
{
	public class ErrorLogEdit : EditBase
	{
		public override void OutputEdit(EngineBase Report, OutputInfoItem info)
		{
			Report.FormOpen("CORTEQMT", true);
			Report.LayerSet("B,C");

			// エラーログ書き出し
			Report.Text("ErrLog", info.Data.Tables["ErrorData"].Rows[0]["ErrorLog"]);
			//Zimusyo
            Report.Text("Zimusyo", info.Data.Tables["ErrorData"].Rows[0]["Zimusyo"]);
            // The date is zero-padded as four-digit year, two-digit month and two-digit day, with
            // Japanese unit characters between them.
            Report.Text("Hiduke", Strings.Format(DateAndTime.Now, "yyyy年MM月dd日"));
			Report.FormClose();
		}
	}
}
