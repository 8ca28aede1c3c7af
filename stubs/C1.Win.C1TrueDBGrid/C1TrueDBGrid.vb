' Stand-in for ComponentOne's True DBGrid (C1TrueDBGrid), drawn with one DataGridView: its
' columns are the Visible display columns of every split, in split order, each headed by its
' split's caption over its own. The DataGridView is unbound, filled from the DataView by hand and
' written back by UpdateData, because Mono's DataGridView breaks when a typed new row is
' committed into a bound list.
Public Class C1TrueDBGrid
    Inherits UserControl
    Protected Friend WithEvents Griglia As New DataGridView
    Private WithEvents Vista As DataView
    ' True while grid and table are being brought into line, so their events are ignored.
    Private Sincro As Boolean
    Public ReadOnly Columns As New C1DataColumnCollection(Me)
    Public ReadOnly Splits As New SplitCollection
    Public AllowAddNew, AllowDelete, AllowColMove, AllowColSelect As Boolean
    Public Event ButtonClick(ByVal sender As Object, ByVal e As ColEventArgs)
    Public Event FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs)

    Public Sub New()
        With Griglia
            .Dock = DockStyle.Fill
            .AutoGenerateColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        End With
        Controls.Add(Griglia)
        Splits.Add(New Split)
    End Sub

    Public Sub InsertHorizontalSplit(ByVal Indice As Integer)
        Dim s As New Split
        For Each c In Columns : s.DisplayColumns.Add(New C1DisplayColumn(c)) : Next
        Splits.Insert(Indice, s)
    End Sub

    Public Sub SetDataBinding(ByVal DataSource As Object, ByVal DataMember As String, ByVal HoldFields As Boolean)
        ' DataMember and HoldFields are ignored in this stub: the column layout is always kept and
        ' the source must be a DataView or DataTable. The ComponentOne grid also takes a DataSet
        ' with DataMember naming its table, and rebuilds its columns from the data when HoldFields
        ' is False.
        Vista = If(TryCast(DataSource, DataView), CType(DataSource, DataTable).DefaultView)
        Ricostruisci()
    End Sub

    ''' <summary>Rebuilds the DataGridView columns from the splits' display columns and refills it
    ''' (not an override of Refresh: Mono calls Refresh itself, e.g. while a dialog is shown).</summary>
    Protected Sub Ricostruisci()
        Dim Righe = 1
        With Griglia
            .Columns.Clear()
            .AllowUserToAddRows = AllowAddNew
            .AllowUserToDeleteRows = AllowDelete
            .AllowUserToOrderColumns = AllowColMove
            .SelectionMode = If(Splits(0).MarqueeStyle = MarqueeEnum.HighlightRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            For Each s In Splits
                For Each d In s.DisplayColumns.Where(Function(x) x.Visible)
                    Dim c As DataGridViewColumn
                    If d.ButtonAlways Then c = New DataGridViewButtonColumn Else c = New DataGridViewTextBoxColumn
                    c.HeaderText = d.DataColumn.Caption
                    c.HeaderCell.Tag = s
                    If s.Caption <> "" Then Righe = 2
                    c.Tag = d
                    c.Width = d.Width
                    c.ReadOnly = d.Locked
                    c.SortMode = DataGridViewColumnSortMode.NotSortable
                    c.DefaultCellStyle.Alignment = Allinea(d.Style.HorizontalAlignment)
                    c.DefaultCellStyle.Format = d.DataColumn.NumberFormat
                    .Columns.Add(c)
                Next
            Next
            .ColumnHeadersHeight = Righe * Font.Height + 8
        End With
        Riempi()
    End Sub

    Private Sub Riempi()
        Sincro = True
        Griglia.Rows.Clear()
        If Vista IsNot Nothing AndAlso Griglia.ColumnCount > 0 Then
            For Each v As DataRowView In Vista
                Dim r = Griglia.Rows.Add()
                For Each c As DataGridViewColumn In Griglia.Columns
                    If Vista.Table.Columns.Contains(Campo(c.Index)) Then Griglia(c.Index, r).Value = v(Campo(c.Index))
                Next
            Next
        End If
        Sincro = False
    End Sub

    Private Sub Vista_ListChanged(ByVal sender As Object, ByVal e As ComponentModel.ListChangedEventArgs) Handles Vista.ListChanged
        If Not Sincro Then Riempi()
    End Sub

    Private Shared Function Allinea(ByVal a As AlignHorzEnum) As DataGridViewContentAlignment
        ' General maps to the DataGridView's default alignment here, so numbers sit left; in the
        ' ComponentOne grid General aligns text left and numbers right.
        Return {DataGridViewContentAlignment.NotSet, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight}(a)
    End Function

    Private Function Disp(ByVal Indice As Integer) As C1DisplayColumn
        Return CType(Griglia.Columns(Indice).Tag, C1DisplayColumn)
    End Function

    Private Function Campo(ByVal Indice As Integer) As String
        Return Disp(Indice).DataColumn.DataField
    End Function

    Default Public ReadOnly Property Item(ByVal Riga As Integer, ByVal Colonna As Integer) As Object
        Get
            Return Vista(Riga)(Columns(Colonna).DataField)
        End Get
    End Property

    Public Property Row As Integer
        Get
            Return Griglia.CurrentCellAddress.Y
        End Get
        Set(ByVal v As Integer)
            Griglia.CurrentCell = Griglia(0, v)
        End Set
    End Property

    ''' <summary>Deletes the current row; the line for a new row stays.</summary>
    Public Sub Delete()
        Dim r = Griglia.CurrentRow
        If r.IsNewRow Then Exit Sub
        Sincro = True
        If r.Index < Vista.Count Then Vista(r.Index).Delete()
        Griglia.Rows.Remove(r)
        Sincro = False
    End Sub

    Private Sub Griglia_UserDeletingRow(ByVal sender As Object, ByVal e As DataGridViewRowCancelEventArgs) Handles Griglia.UserDeletingRow
        If e.Row.Index < Vista.Count Then Sincro = True : Vista(e.Row.Index).Delete() : Sincro = False
    End Sub

    ''' <summary>Commits the cell being edited and writes every row into the table; rows past
    ''' the table's end were typed into the new line (Mono fills their cells late, so they are read here).</summary>
    Public Sub UpdateData()
        ' In this stub the DataView sees nothing typed until UpdateData writes every row back; the
        ' ComponentOne grid writes a row into its source when the user leaves it, and UpdateData
        ' only commits the pending one.
        Griglia.EndEdit()
        Sincro = True
        For Each r As DataGridViewRow In Griglia.Rows
            If r.IsNewRow Then Continue For
            If r.Index >= Vista.Count Then Vista.AddNew().EndEdit()
            For Each c As DataGridViewColumn In Griglia.Columns
                If Vista.Table.Columns.Contains(Campo(c.Index)) Then Vista(r.Index)(Campo(c.Index)) = If(r.Cells(c.Index).Value, DBNull.Value)
            Next
        Next
        Sincro = False
    End Sub

    Private Sub Griglia_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles Griglia.CellFormatting
        Dim d = Disp(e.ColumnIndex)
        If Not d.FetchStyle Then Exit Sub
        Dim st As New Style With {.ForeColor = e.CellStyle.ForeColor, .BackColor = e.CellStyle.BackColor}
        RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs With {.Row = e.RowIndex, .Col = Columns.IndexOf(d.DataColumn), .CellStyle = st})
        ' The colours set stay when the row is highlighted.
        If st.ForeColor <> e.CellStyle.ForeColor Then e.CellStyle.ForeColor = st.ForeColor : e.CellStyle.SelectionForeColor = st.ForeColor
        If st.BackColor <> e.CellStyle.BackColor Then e.CellStyle.BackColor = st.BackColor : e.CellStyle.SelectionBackColor = st.BackColor
    End Sub

    Private Sub Griglia_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles Griglia.CellPainting
        If e.ColumnIndex < 0 Then Exit Sub
        Dim r = e.CellBounds
        If e.RowIndex < 0 Then
            ' The split's caption spans the split's columns, over each column's own caption.
            Dim s = CType(Griglia.Columns(e.ColumnIndex).HeaderCell.Tag, Split)
            If s.Caption = "" Then Exit Sub
            Dim x = r.X, w = 0, Alto = r.Height \ 2, Ultima = True
            For Each c As DataGridViewColumn In Griglia.Columns
                If c.HeaderCell.Tag Is s Then
                    If c.Index < e.ColumnIndex Then x -= c.Width
                    If c.Index > e.ColumnIndex Then Ultima = False
                    w += c.Width
                End If
            Next
            Dim g = e.Graphics, Stato = g.Save()
            g.SetClip(r)
            e.PaintBackground(r, False)
            Dim f = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis
            TextRenderer.DrawText(g, s.Caption, e.CellStyle.Font, New Rectangle(x, r.Y, w, Alto), e.CellStyle.ForeColor, f Or CType(Math.Max(0, s.CaptionStyle.HorizontalAlignment - 1), TextFormatFlags))
            TextRenderer.DrawText(g, Disp(e.ColumnIndex).DataColumn.Caption, e.CellStyle.Font, New Rectangle(r.X, r.Y + Alto, r.Width, Alto), e.CellStyle.ForeColor, f)
            g.DrawLine(SystemPens.ControlDark, r.X, r.Y + Alto, r.Right, r.Y + Alto)
            g.DrawLine(SystemPens.ControlDark, r.Right - 1, If(Ultima, r.Y, r.Y + Alto), r.Right - 1, r.Bottom)
            g.DrawLine(SystemPens.ControlDark, r.X, r.Bottom - 1, r.Right, r.Bottom - 1)
            g.Restore(Stato)
        Else
            Dim i = Disp(e.ColumnIndex).Style.ForegroundImage
            If i Is Nothing Then Exit Sub
            e.Paint(r, DataGridViewPaintParts.All)
            e.Graphics.DrawImage(i, r.X + (r.Width - i.Width) \ 2, r.Y + (r.Height - i.Height) \ 2)
        End If
        e.Handled = True
    End Sub

    Private Sub Griglia_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Griglia.CellClick
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim d = Disp(e.ColumnIndex)
        If d.ButtonAlways Then RaiseEvent ButtonClick(Me, New ColEventArgs With {.Column = d, .ColIndex = Columns.IndexOf(d.DataColumn)})
    End Sub

    Private Sub Griglia_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Griglia.CellDoubleClick
        If e.RowIndex >= 0 Then OnDoubleClick(e)
    End Sub
End Class
