/*
 * Grid event handlers that make every cell read-only and give cells in the "shbz" and "jzbz"
 * columns a named style when their value matches.
 */
using Foxtable;
using Microsoft.VisualBasic.CompilerServices;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Windows;
using System.Windows.Forms;

[OptionText]
[StandardModule]
public sealed class UserCode
{
	public static void PrepareEdit(RowColEventArgs e)
	{
		// Cancelling here stops editing of any cell.
		e.Cancel = true;
	}
	public static void DrawCell(DrawCellEventArgs e)
	{
		// Column names match case-insensitively, and null cells are skipped before the value is
		// compared as text.
		if (Operators.CompareString(e.Col.Name, "shbz", true) == 0 && !e.Row.IsNull(e.Col.Name) && Operators.ConditionalCompareObjectEqual(e.Row[e.Col.Name], "0", true))
		{
			e.Style = "未审核";
		}
		if (Operators.CompareString(e.Col.Name, "jzbz", true) == 0 && !e.Row.IsNull(e.Col.Name) && Operators.ConditionalCompareObjectEqual(e.Row[e.Col.Name], "未结帐", true))
		{
			e.Style = "未结帐";
		}
	}
}
