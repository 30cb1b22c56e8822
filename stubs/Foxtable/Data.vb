' Part of the host stand-in: its tables, table views and SQL commands, with PostgreSQL (through Npgsql) in place
' of SQL Server. The few SQL Server forms the given SQL uses are rewritten here or served by stubs/sqlserver.sql.
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Foxtable

    Friend Module Sql
        ''' <summary>Outside string literals: {table} to table, [Name] to "name", DateDiff(m, to DateDiff('m',.</summary>
        Function Translate(text As String) As String
            Dim parts = Regex.Split(text, "('(?:[^']|'')*')")
            For i = 0 To parts.Length - 1 Step 2
                Dim p = Regex.Replace(parts(i), "\{(\w+)\}", "$1")
                ' SQL Server resolves a bracketed name as written, under the database's usually
                ' case-insensitive collation, whereas this stub lowercases it and double-quotes
                ' it, and PostgreSQL matches quoted identifiers case-sensitively, so [BillNo] only
                ' finds a column stored as billno.
                p = Regex.Replace(p, "\[(\w+)\]", Function(m) """" & m.Groups(1).Value.ToLower() & """")
                ' SQL Server's DATEDIFF takes its date part as a bare keyword such as m or yy,
                ' whereas PostgreSQL has no DateDiff of its own, so this stub turns the part into
                ' a quoted string argument, and a DateDiff function with that signature must exist
                ' in the database for the rewritten text to run.
                parts(i) = Regex.Replace(p, "(?i)\bDateDiff\(\s*(\w+)\s*,", "DateDiff('$1',")
            Next
            Return String.Concat(parts)
        End Function

        Function Command(text As String, connectionName As String) As NpgsqlCommand
            Return New NpgsqlCommand(Translate(text), Syscmd.Project.Connections(connectionName))
        End Function
    End Module

    Public Class SQLCommand
        Public ConnectionName As String
        Public CommandText As String

        Public Function ExecuteScalar() As Object
            Using c = Sql.Command(CommandText, ConnectionName)
                Return c.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using c = Sql.Command(CommandText, ConnectionName)
                Return c.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As DataTable
            Dim t As New DataTable("")
            Using a As New NpgsqlDataAdapter(Sql.Command(CommandText, ConnectionName))
                a.Fill(t.Base)
            End Using
            Return t
        End Function
    End Class

    ''' <summary>One table's rows in memory, loaded from the table of the same name in sqldb.</summary>
    Public Class DataTable
        Public ReadOnly Base As New System.Data.DataTable
        Public LoadFilter As String = ""
        Public Event Loaded()

        Public Sub New(name As String)
            Base.TableName = name
        End Sub

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return Base.Rows.Cast(Of System.Data.DataRow).Select(Function(r) New DataRow(r)).ToList()
            End Get
        End Property

        ''' <summary>Replaces the rows by those that match LoadFilter (all when it is empty).</summary>
        Public Sub Load()
            Dim text = "select * from " & Base.TableName & If(LoadFilter = "", "", " where " & LoadFilter) & " order by _Identify"
            Base.Clear()
            Using a As New NpgsqlDataAdapter(Sql.Command(text, "sqldb"))
                a.Fill(Base)
            End Using
            RaiseEvent Loaded()
        End Sub

        Public Sub Load(merge As Boolean, state As Object)
            Load()
        End Sub

        ''' <summary>Writes the added, changed and deleted rows back.</summary>
        Public Sub Save()
            For Each r In Base.Select("", "", DataViewRowState.Added Or DataViewRowState.ModifiedCurrent Or DataViewRowState.Deleted)
                SaveRow(r)
            Next
        End Sub

        Friend Sub SaveRow(r As System.Data.DataRow)
            Dim cols = Base.Columns.Cast(Of DataColumn).Where(Function(x) x.ColumnName <> "_identify").ToList()
            Dim c As New NpgsqlCommand("", Syscmd.Project.Connections("sqldb"))
            Select Case r.RowState
                Case DataRowState.Added
                    ' Columns left empty take the table's defaults; the row reads back what was stored.
                    Dim given = cols.Where(Function(x) Not r.IsNull(x)).ToList()
                    c.CommandText = "insert into " & Base.TableName & If(given.Count = 0, " default values", " (" & String.Join(",", given.Select(Function(x) """" & x.ColumnName & """")) &
                        ") values (" & String.Join(",", given.Select(Function(x) "@p" & x.Ordinal)) & ")") & " returning *"
                Case DataRowState.Modified
                    c.CommandText = "update " & Base.TableName & " set " & String.Join(",", cols.Select(Function(x) """" & x.ColumnName & """=@p" & x.Ordinal)) & " where _identify=@id"
                Case DataRowState.Deleted
                    c.CommandText = "delete from " & Base.TableName & " where _identify=@id"
                Case Else
                    Return
            End Select
            If r.RowState = DataRowState.Deleted Then
                c.Parameters.AddWithValue("id", r("_identify", DataRowVersion.Original))
            Else
                For Each x In cols
                    c.Parameters.AddWithValue("p" & x.Ordinal, r(x))
                Next
                c.Parameters.AddWithValue("id", r("_identify"))
            End If
            Using reader = c.ExecuteReader()
                While reader.Read()
                    For i = 0 To reader.FieldCount - 1
                        r(reader.GetName(i)) = reader(i)
                    Next
                End While
            End Using
            r.AcceptChanges()
        End Sub
    End Class

    Public Class DataRow
        Public ReadOnly Base As System.Data.DataRow

        Public Sub New(row As System.Data.DataRow)
            Base = row
        End Sub

        ''' <summary>A column's value; Nothing where it is null.</summary>
        Default Public Property Item(name As String) As Object
            Get
                Return If(Base.IsNull(name), Nothing, Base(name))
            End Get
            Set(value As Object)
                Base(name) = If(value, DBNull.Value)
            End Set
        End Property

        Public Function IsNull(name As String) As Boolean
            Return Base.IsNull(name)
        End Function

        Public Sub Delete()
            Base.Delete()
        End Sub
    End Class

    ''' <summary>A row as a view shows it.</summary>
    Public Class Row
        Inherits DataRow

        Public Sub New(row As System.Data.DataRow)
            MyBase.New(row)
        End Sub

        Public ReadOnly Property DataRow As Foxtable.DataRow
            Get
                Return New Foxtable.DataRow(Base)
            End Get
        End Property

        Public Sub Save()
            Base.EndEdit()
            If Base.Table IsNot Nothing Then DataTables(Base.Table.TableName).SaveRow(Base)
        End Sub

        Public Sub Reject()
            Base.RejectChanges()
        End Sub
    End Class

    Public Class Col
        Private ReadOnly Table As Table
        Public ReadOnly Name As String

        Public Sub New(table As Table, name As String)
            Me.Table = table
            Me.Name = name
        End Sub

        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                If value Then Table.Hidden.Remove(Name) Else Table.Hidden.Add(Name)
                Table.Refresh()
            End Set
        End Property
    End Class

    Public Enum AggregateEnum
        Sum
    End Enum

    Public Enum DateGroupEnum
        None
        Year
        Day
    End Enum

    Public Class SubtotalGroup
        Public Aggregate As AggregateEnum
        Public GroupOn As String
        Public TotalOn As String
        Public DateGroup As DateGroupEnum
        Public Caption As String
    End Class

    ''' <summary>A view of a DataTable: the main view, or a Table control on a form, with its own order,
    ''' current row, checked rows and subtotals.</summary>
    Public Class Table
        Public ReadOnly View As DataView
        Public ReadOnly Binding As BindingSource
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Public ReadOnly SubtotalLines As New List(Of String)
        Friend ReadOnly Hidden As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Checked As New HashSet(Of System.Data.DataRow)
        Friend ReadOnly Events As Dictionary(Of String, String)
        Public Event Changed()

        Public Sub New(table As DataTable, events As Dictionary(Of String, String))
            Me.Events = events
            View = New DataView(table.Base)
            Binding = New BindingSource(View, "")
            AddHandler Binding.CurrentChanged, Sub() If Events.ContainsKey("CurrentChanged") Then Syscmd.Project.Raise(Events("CurrentChanged"), New TableEventArgs With {.Table = Me})
            AddHandler table.Loaded, Sub()
                                         Checked.Clear()
                                         SubtotalLines.Clear()
                                         Refresh()
                                     End Sub
        End Sub

        Friend Sub Refresh()
            RaiseEvent Changed()
        End Sub

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return View.Cast(Of DataRowView).Select(Function(v) New Row(v.Row)).ToList()
            End Get
        End Property

        Public ReadOnly Property Current As Row
            Get
                Return If(Binding.Position < 0, Nothing, New Row(CType(Binding.Current, DataRowView).Row))
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return Binding.Position
            End Get
            Set(value As Integer)
                Binding.Position = value
            End Set
        End Property

        Public Property Sort As String
            Get
                Return View.Sort
            End Get
            Set(value As String)
                View.Sort = value
            End Set
        End Property

        Public Function FindRow(row As DataRow) As Integer
            For i = 0 To View.Count - 1
                If View(i).Row Is row.Base Then Return i
            Next
            Return -1
        End Function

        Public Function Cols(name As String) As Col
            Return New Col(Me, name)
        End Function

        Public Function GetCheckedRows() As List(Of Row)
            Return Rows.Where(Function(r) Checked.Contains(r.Base)).ToList()
        End Function

        Public Sub ClearCheckedRows()
            Checked.Clear()
            Refresh()
        End Sub

        ''' <summary>Checks or unchecks the row at that index, as its check box in the grid does.</summary>
        Public Sub CheckRow(index As Integer)
            Dim r = View(index).Row
            If Not Checked.Remove(r) Then Checked.Add(r)
            Refresh()
        End Sub

        ''' <summary>The style the DrawCell event gives that cell, or Nothing.</summary>
        Public Function DrawCell(index As Integer, col As String) As String
            If Not Events.ContainsKey("DrawCell") Then Return Nothing
            Dim e As New DrawCellEventArgs With {.Row = New Row(View(index).Row), .Col = Cols(col)}
            Syscmd.Project.Raise(Events("DrawCell"), e)
            Return e.Style
        End Function

        ''' <summary>Whether the PrepareEdit event lets a cell be edited.</summary>
        Public Function PrepareEdit() As Boolean
            If Not Events.ContainsKey("PrepareEdit") Then Return True
            Dim e As New RowColEventArgs
            Syscmd.Project.Raise(Events("PrepareEdit"), e)
            Return Not e.Cancel
        End Function

        ''' <summary>Sums the TotalOn columns per GroupOn value (* for all rows), one line a group.</summary>
        Public Sub Subtotal()
            SubtotalLines.Clear()
            For Each g In SubtotalGroups
                Dim cols = g.TotalOn.Split(","c)
                Dim sums As New Dictionary(Of String, Decimal())
                For Each r As DataRowView In View
                    Dim key = If(g.GroupOn = "*", "", GroupValue(r(g.GroupOn), g.DateGroup))
                    If Not sums.ContainsKey(key) Then sums(key) = New Decimal(cols.Length - 1) {}
                    For i = 0 To cols.Length - 1
                        If Not IsDBNull(r(cols(i))) Then sums(key)(i) += CDec(r(cols(i)))
                    Next
                Next
                For Each s In sums
                    SubtotalLines.Add(g.Caption.Replace("{0}", s.Key) & String.Concat(cols.Select(Function(c, i) "  " & c & "=" & s.Value(i))))
                Next
            Next
            Refresh()
        End Sub

        Private Shared Function GroupValue(v As Object, group As DateGroupEnum) As String
            If TypeOf v Is Date AndAlso group = DateGroupEnum.Day Then Return CDate(v).ToString("yyyy-MM-dd")
            Return v.ToString()
        End Function
    End Class

End Namespace
