' The layout's grid and its column kinds, on C1TrueDBGrid.
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' A C1TrueDBGrid that the layout places: Configura applies the My* columns' settings and sizes
''' the grid for MaxRow rows. Clicks on its file search and file open columns are handled here.
''' </summary>
Public Class MyDataGrid
    Inherits C1TrueDBGrid
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property MaxRow As Integer

    Friend Sub Configura(ByVal Cfg As ConfigurazioniSoftware)
        For Each c In Columns.OfType(Of MyDataGridColumn)
            If c.IndiceDescrizione > 0 Then c.Caption = Cfg.DescrizioniInLingua(c.IndiceDescrizione)
            For n = 0 To Splits.Count - 1
                With Splits(n).DisplayColumns(c)
                    If TypeOf c Is MyDataGridTextColumn Then
                        Dim t = CType(c, MyDataGridTextColumn)
                        ' valAllineamento runs like AlignHorzEnum from Near on.
                        .Style.HorizontalAlignment = CType(t.Allineamento + 1, AlignHorzEnum)
                        If t.ButtonStyle Then .ButtonAlways = True
                    End If
                    .Width = If(c.Width > 0, c.Width, If(.ButtonAlways, 30, .Width))
                    .Locked = c.Locked
                    .Visible = c.Visibile AndAlso c.Split = n
                End With
            Next
        Next
        Ricostruisci()
        Width = Griglia.RowHeadersWidth + Griglia.Columns.Cast(Of DataGridViewColumn).Sum(Function(x) x.Width) + 2
        Height = Griglia.ColumnHeadersHeight + (MaxRow + If(AllowAddNew, 1, 0)) * Griglia.RowTemplate.Height + 2
    End Sub

    Public Sub DeleteRow(ByVal SenzaConferma As Boolean)
        Delete()
    End Sub

    Private Sub MyDataGrid_ButtonClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles Me.ButtonClick
        If TypeOf e.Column.DataColumn Is MyDataGridFileSearchColumn Then
            With CType(e.Column.DataColumn, MyDataGridFileSearchColumn)
                Using Dialogo As New OpenFileDialog
                    If Dialogo.ShowDialog <> DialogResult.OK Then Exit Sub
                    Dim Nome = IO.Path.GetFileName(Dialogo.FileName)
                    ' A file picked inside FilesPath is not copied onto itself.
                    If IO.Path.GetFullPath(Dialogo.FileName) <> IO.Path.GetFullPath(.FilesPath & Nome) Then IO.File.Copy(Dialogo.FileName, .FilesPath & Nome, True)
                    .MyColFile.Text = Nome
                End Using
            End With
        ElseIf TypeOf e.Column.DataColumn Is MyDataGridFileOpenColumn Then
            With CType(e.Column.DataColumn, MyDataGridFileOpenColumn)
                If .MyColFile.Text <> "" Then ConfigurazioniSoftware.ApriFile(.FilesPath & .MyColFile.Text)
            End With
        End If
    End Sub
End Class

Public MustInherit Class MyDataGridColumn
    Inherits C1DataColumn
    Public Property IndiceDescrizione As Integer
    ''' <summary>0 keeps the grid's default width.</summary>
    Public Property Width As Integer
    ''' <summary>The only split that shows the column.</summary>
    Public Property Split As Integer
    Public Property Locked As Boolean
    Public Property Visibile As Boolean = True
End Class

Public Class MyDataGridTextColumn
    Inherits MyDataGridColumn
    Public Enum valAllineamento
        Allineato_Sinistra
        Allineato_Centro
        Allineato_Destra
    End Enum
    Public Property Allineamento As valAllineamento
    ''' <summary>Drawn as a button, raising ButtonClick.</summary>
    Public Property ButtonStyle As Boolean
End Class

Public Class MyDataGridNumericColumn
    Inherits MyDataGridColumn

    ''' <summary>The totals are read-only: only the decimals shape the display.</summary>
    Public Sub Definisci_Limiti(ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer)
        NumberFormat = If(Decimali > 0, "N" & Decimali, "0")
    End Sub
End Class

''' <summary>A button picking a file, copied into FilesPath, whose name goes into MyColFile.</summary>
Public Class MyDataGridFileSearchColumn
    Inherits MyDataGridColumn
    Public Property MyColFile As MyDataGridTextColumn
    Public Property FilesPath As String
End Class

''' <summary>A button opening FilesPath &amp; MyColFile's name with the system's viewer.</summary>
Public Class MyDataGridFileOpenColumn
    Inherits MyDataGridColumn
    Public Property MyColFile As MyDataGridTextColumn
    Public Property FilesPath As String
End Class

''' <summary>A button column; the form deletes the row on its click.</summary>
Public Class MyDataGridDeleteRowColumn
    Inherits MyDataGridColumn
End Class
