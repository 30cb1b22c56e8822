' Part of the host stand-in: the project's forms, built from the project file each time one opens, and the
' Windows Forms controls with the members the handlers use added.
Imports System.Drawing

Namespace Foxtable

    Public Class Form
        Public ReadOnly Name As String
        Friend ReadOnly Def As New List(Of String())
        Private ReadOnly Events As Dictionary(Of String, String)
        Public Window As System.Windows.Forms.Form

        Public Sub New(name As String, events As Dictionary(Of String, String))
            Me.Name = name
            Me.Events = events
        End Sub

        Public ReadOnly Property Opened As Boolean
            Get
                Return Window IsNot Nothing AndAlso Window.Visible
            End Get
        End Property

        Public Property Text As String
            Get
                Return Window.Text
            End Get
            Set(value As String)
                Window.Text = value
            End Set
        End Property

        Public Function Controls(name As String) As Object
            Return Window.Controls.Find(name, True).FirstOrDefault()
        End Function

        Public Sub Close()
            Window.Close()
        End Sub

        ''' <summary>Builds the form's controls, wires their events, shows it and raises AfterLoad.</summary>
        Public Sub Open(x As Integer, y As Integer)
            If Opened Then
                Window.Activate()
                Return
            End If
            Window = New System.Windows.Forms.Form With {.Text = Name, .Size = New Size(900, 560)}
            Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            For Each w In Def
                Dim kv = w.Skip(2).Select(Function(s) s.Split({"="c}, 2)).ToDictionary(Function(s) s(0), Function(s) s(1))
                Dim c As Control
                Select Case w(0)
                    Case "Table" : c = New WinForm.Table(Tables(Name & "_" & w(1))) With {.Dock = DockStyle.Fill}
                    Case "Button" : c = New Button With {.Text = w(1), .AutoSize = True}
                    Case "TextBox" : c = New WinForm.TextBox With {.Width = 150}
                    Case "ComboBox" : c = New WinForm.ComboBox
                    Case "ListBox" : c = New WinForm.ListBox With {.Height = 300}
                    Case Else : c = New DateTimePicker With {.Width = 130}
                End Select
                c.Name = w(1)
                If kv.ContainsKey("caption") Then
                    flow.Controls.Add(New Label With {.Text = kv("caption"), .AutoSize = True, .Anchor = AnchorStyles.Left})
                    c.Tag = kv("caption")
                End If
                If kv.ContainsKey("bind") Then c.DataBindings.Add("Text", Tables(kv("bind").Split("."c)(0)).Binding, kv("bind").Split("."c)(1), True)
                If kv.ContainsKey("items") Then CType(c, ComboBox).Items.AddRange(kv("items").Split(","c))
                AddHandler c.Disposed, Sub() c.DataBindings.Clear()
                Dim target = If(TypeOf c Is WinForm.Table, CType(c, WinForm.Table).Grid, c)
                Dim args As New ControlEventArgs With {.Form = Me, .Sender = c}
                For Each ev In kv
                    Dim handler = ev.Value
                    Select Case ev.Key
                        Case "Click" : AddHandler target.Click, Sub() Syscmd.Project.Raise(handler, args)
                        Case "DoubleClick" : AddHandler target.DoubleClick, Sub() Syscmd.Project.Raise(handler, args)
                        Case "Enter" : AddHandler target.Enter, Sub() Syscmd.Project.Raise(handler, args)
                        Case "Validating" : AddHandler target.Validating, Sub() Syscmd.Project.Raise(handler, args)
                    End Select
                Next
                If TypeOf c Is WinForm.Table Then Window.Controls.Add(c) Else flow.Controls.Add(c)
            Next
            Window.Controls.Add(flow)
            AddHandler Window.FormClosed, Sub() Raise("AfterClose")
            Window.Show()
            Raise("AfterLoad")
        End Sub

        Private Sub Raise(name As String)
            If Events.ContainsKey(name) Then Syscmd.Project.Raise(Events(name), New FormEventArgs With {.Form = Me})
        End Sub

        ''' <summary>A document of the form's title and each captioned control's value.</summary>
        Public Function GernatePrintDoc() As PrintDoc
            Dim doc As New PrintDoc
            doc.Body.Children.Add(New C1.C1Preview.RenderText With {.Text = Text})
            For Each c As Control In Window.Controls.OfType(Of FlowLayoutPanel).First().Controls
                If c.Tag IsNot Nothing Then doc.Body.Children.Add(New C1.C1Preview.RenderText With {.Text = c.Tag & ": " & c.Text})
            Next
            Return doc
        End Function
    End Class

End Namespace

Namespace Foxtable.WinForm

    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        Private Shared ReadOnly Errors As New ErrorProvider

        Public Property Value As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Property [Error] As String
            Get
                Return Errors.GetError(Me)
            End Get
            Set(value As String)
                Errors.SetError(Me, value)
            End Set
        End Property
    End Class

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox

        Public Property Value As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Sub OpenDropDown()
            DroppedDown = True
        End Sub
    End Class

    Public Class ListBox
        Inherits System.Windows.Forms.ListBox
    End Class

    ''' <summary>A Table control: the grid of a view, a check box per row, and its subtotal lines below.</summary>
    Public Class Table
        Inherits Panel
        Public ReadOnly View As Foxtable.Table
        Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .RowHeadersVisible = False}
        Private ReadOnly Totals As New Label With {.Dock = DockStyle.Bottom, .AutoSize = True}

        Public Sub New(view As Foxtable.Table)
            Me.View = view
            Grid.AllowUserToAddRows = False
            Grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Width = 30, .ReadOnly = True})
            Grid.DataSource = view.Binding
            Controls.Add(Grid)
            Controls.Add(Totals)
            AddHandler Grid.CellClick, Sub(s, e) If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then view.CheckRow(e.RowIndex)
            AddHandler Grid.CellBeginEdit, Sub(s, e) e.Cancel = Not view.PrepareEdit()
            AddHandler Grid.CellFormatting, AddressOf Format
            AddHandler Grid.DataBindingComplete, Sub() Changed()
            AddHandler view.Changed, AddressOf Changed
            AddHandler Disposed, Sub()
                                     RemoveHandler view.Changed, AddressOf Changed
                                     Grid.DataSource = Nothing
                                 End Sub
            Changed()
        End Sub

        Private Sub Changed()
            For Each c As DataGridViewColumn In Grid.Columns
                If c.DataPropertyName <> "" Then c.Visible = Not View.Hidden.Contains(c.DataPropertyName)
            Next
            Totals.Text = String.Join(vbLf, View.SubtotalLines)
            Grid.Invalidate()
        End Sub

        Private Sub Format(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 Then Return
            If e.ColumnIndex = 0 Then
                e.Value = View.Checked.Contains(View.View(e.RowIndex).Row)
                Return
            End If
            Dim style = View.DrawCell(e.RowIndex, Grid.Columns(e.ColumnIndex).DataPropertyName)
            If style IsNot Nothing Then e.CellStyle.BackColor = Syscmd.Project.Styles(style)
        End Sub
    End Class

End Namespace
