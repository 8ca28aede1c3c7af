' Stand-in for ComponentOne's True DBGrid: its columns, splits, styles, event arguments and enums.
Public Enum AlignHorzEnum
    General
    Near
    Center
    Far
End Enum

Public Enum MarqueeEnum
    DottedCellBorder
    SolidCellBorder
    HighlightCell
    HighlightRow
    HighlightRowRaiseCell
    NoMarquee
    FloatingEditor
End Enum

Public Enum ScrollBarStyleEnum
    None
    Automatic
    Always
End Enum

Public Class Style
    Public ForeColor, BackColor As Color
    Public HorizontalAlignment As AlignHorzEnum
    Public ForegroundImage As Image
End Class

Public Class ColEventArgs
    Inherits EventArgs
    Public Column As C1DisplayColumn, ColIndex As Integer
End Class

Public Class FetchCellStyleEventArgs
    Inherits EventArgs
    Public Row, Col As Integer, CellStyle As Style
End Class

Public Class C1DataColumn
    Public Caption As String, DataField As String = "", NumberFormat As String
    Friend Grid As C1TrueDBGrid

    ''' <summary>The current row's cell, also on a row being added.</summary>
    Public Property Text As String
        Get
            ' Gives the raw cell value as a string, with NumberFormat not applied, whereas Text in
            ' the ComponentOne grid is the formatted display text.
            Return Convert.ToString(Cella.Value)
        End Get
        Set(ByVal v As String)
            ' On the line for a new row, a row is added first.
            With Grid.Griglia
                If .CurrentRow.IsNewRow Then .CurrentCell = .Rows(.Rows.Add()).Cells(.CurrentCell.ColumnIndex)
            End With
            Cella.Value = v
        End Set
    End Property

    Private Function Cella() As DataGridViewCell
        With Grid.Griglia
            Return .CurrentRow.Cells(.Columns.Cast(Of DataGridViewColumn).First(Function(c) CType(c.Tag, C1DisplayColumn).DataColumn Is Me).Index)
        End With
    End Function
End Class

Public Class C1DataColumnCollection
    Inherits List(Of C1DataColumn)
    Private ReadOnly Grid As C1TrueDBGrid

    Friend Sub New(ByVal Grid As C1TrueDBGrid)
        Me.Grid = Grid
    End Sub

    ''' <summary>Also gives the column a display column in every split.</summary>
    Public Shadows Sub Add(ByVal c As C1DataColumn)
        MyBase.Add(c)
        c.Grid = Grid
        For Each s In Grid.Splits : s.DisplayColumns.Add(New C1DisplayColumn(c)) : Next
    End Sub
End Class

Public Class C1DisplayColumn
    Public ReadOnly DataColumn As C1DataColumn
    Public ReadOnly Style As New Style
    Public ButtonAlways, FetchStyle, Locked As Boolean, Visible As Boolean = True, Width As Integer = 80

    Friend Sub New(ByVal c As C1DataColumn)
        DataColumn = c
    End Sub
End Class

Public Class C1DisplayColumnCollection
    Inherits List(Of C1DisplayColumn)

    Default Public Overloads ReadOnly Property Item(ByVal c As C1DataColumn) As C1DisplayColumn
        Get
            Return Find(Function(d) d.DataColumn Is c)
        End Get
    End Property
End Class

Public Class HBar
    Public Style As ScrollBarStyleEnum
End Class

Public Class Split
    Public Caption As String, MarqueeStyle As MarqueeEnum
    Public ReadOnly CaptionStyle As New Style, HScrollBar As New HBar, DisplayColumns As New C1DisplayColumnCollection
End Class

Public Class SplitCollection
    Inherits List(Of Split)
End Class
