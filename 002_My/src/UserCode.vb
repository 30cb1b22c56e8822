' Moves hydj's position to the event table's new current row, only while 欠款未收回_Table1 has rows.
Option Compare Text

Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode
Public Sub CurrentChanged(e As TableEventArgs)
    If Tables("欠款未收回_Table1").Rows.Count > 0 Then
        Dim r As Foxtable.DataRow = e.Table.Current.DataRow
        Dim rid As Integer = Tables("hydj").FindRow(r)
        ' A negative index means the row wasn't found, so the position stays unchanged.
        If rid >= 0 Then
            Tables("hydj").Position = rid
        End If
    End If
End Sub
End Module
