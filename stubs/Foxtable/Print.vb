' Stand-in for the print-preview library's render objects and for the printer, a device: PrintDoc.Print writes
' the document as text into the folder "spool" beside the project file; Preview shows that text in a window.

Namespace C1.C1Preview

    Public Enum AlignHorzEnum
        Left
        Center
        Right
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Class Spacing
        Public All As Double
        Public Bottom As Double
    End Class

    Public Class Style
        Public FontBold As Boolean
        Public FontSize As Double
        Public TextAlignHorz As AlignHorzEnum
        Public TextAlignVert As AlignVertEnum
        Public ReadOnly Spacing As New Spacing
    End Class

    ''' <summary>
    ''' Style and Height only hold values here; ToText ignores them, so fonts, alignment and spacing
    ''' never change the output, unlike the preview library, which lays out by them.
    ''' </summary>
    Public MustInherit Class RenderObject
        Public ReadOnly Style As New Style
        Public Height As Double
        Public MustOverride Function ToText() As String
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Text As String

        Public Overrides Function ToText() As String
            Return Text
        End Function
    End Class

    Public Class TableCell
        Public Text As String
    End Class

    Public Class TableCol
        Public Width As Double
    End Class

    Public Class TableRows
        Public Count As Integer
    End Class

    Public Class TableCols
        Public Count As Integer
        Private ReadOnly Items As New Dictionary(Of Integer, TableCol)

        Default Public ReadOnly Property Item(index As Integer) As TableCol
            Get
                If Not Items.ContainsKey(index) Then Items(index) = New TableCol
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class TableCells
        Private ReadOnly Items As New Dictionary(Of String, TableCell)

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As TableCell
            Get
                Dim key = row & "," & col
                If Not Items.ContainsKey(key) Then Items(key) = New TableCell
                Return Items(key)
            End Get
        End Property
    End Class

    Public Class RenderTable
        Inherits RenderObject
        Public ReadOnly Rows As New TableRows
        Public ReadOnly Cols As New TableCols
        Public ReadOnly Cells As New TableCells
        Public ReadOnly CellStyle As New Style

        ''' <summary>One line a row, its cells parted by tabs.</summary>
        Public Overrides Function ToText() As String
            ' Only cells within Rows.Count and Cols.Count appear, and those counts change only
            ' when set, unlike the preview library's RenderTable, which grows as cells beyond them
            ' are used.
            Return String.Join(vbLf, Enumerable.Range(0, Rows.Count).Select(Function(r) String.Join(vbTab, Enumerable.Range(0, Cols.Count).Select(Function(c) Cells(r, c).Text))))
        End Function
    End Class

End Namespace

Namespace Foxtable

    Public Class PageSetting
        Public Width, Height, LeftMargin, RightMargin, TopMargin, BottomMargin As Double
    End Class

    Public Class DocBody
        Public ReadOnly Children As New List(Of C1.C1Preview.RenderObject)
    End Class

    Public Class PrintDoc
        Public ReadOnly PageSetting As New PageSetting
        Public ReadOnly Body As New DocBody

        Public Function ToText() As String
            Return String.Join(vbLf, Body.Children.Select(Function(c) c.ToText()))
        End Function

        ''' <summary>Sends the document to the printer: a numbered text file in the spool folder.</summary>
        Public Sub Print()
            Dim dir = IO.Path.Combine(IO.Path.GetDirectoryName(Syscmd.Project.Path), "spool")
            IO.Directory.CreateDirectory(dir)
            IO.File.WriteAllText(IO.Path.Combine(dir, (IO.Directory.GetFiles(dir).Length + 1).ToString("00000") & ".txt"), ToText())
        End Sub

        Public Sub Preview()
            Dim w As New System.Windows.Forms.Form With {.Text = "预览", .Size = New Drawing.Size(500, 600)}
            w.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .Text = ToText().Replace(vbLf, vbCrLf)})
            w.Show()
        End Sub
    End Class

End Namespace
