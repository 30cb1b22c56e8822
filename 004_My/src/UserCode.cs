using Foxtable;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Windows;
using System.Windows.Forms;

[global::Microsoft.VisualBasic.CompilerServices.OptionText()]
[global::Microsoft.VisualBasic.CompilerServices.StandardModule()]
public sealed class UserCode
{
	public static void PrepareEdit(global::Foxtable.RowColEventArgs e)
	{
		e.Cancel = true;
	}
	public static void DrawCell(global::Foxtable.DrawCellEventArgs e)
	{
		if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Col.Name, "shbz", true) == 0 && !e.Row.IsNull(e.Col.Name) && global::Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual((object)e.Row[e.Col.Name], "0", true))
		{
			e.Style = "未审核";
		}
		if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Col.Name, "jzbz", true) == 0 && !e.Row.IsNull(e.Col.Name) && global::Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual((object)e.Row[e.Col.Name], "未结帐", true))
		{
			e.Style = "未结帐";
		}
	}
}
