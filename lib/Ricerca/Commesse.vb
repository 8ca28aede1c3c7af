' A search dialog that shows the caller's job table through a DataView in a read-only grid,
' narrows it as the user types and hands back the chosen row. Load builds every control, lays them
' out through ConfigurazioneStandardOggetti and ConfiguraOggetti, and only then binds the view, so
' the grid has its columns first. Typing replaces the view's RowFilter; OK or a double click reads
' the current grid row back through the same view, so grid row numbers must match view positions.
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' The job search dialog. The caller sets ConfigurazioniSoftware and dtRicerca, shows it, then
''' reads bSeleziona and RowCommessa (a row of dtRicerca itself).
''' </summary>
Public Class Commesse
    Inherits Form

    Public ConfigurazioniSoftware As ConfigurazioniSoftware
    Public dtRicerca As DataTable
    Public bSeleziona As Boolean = False
    Public RowCommessa As DataRow
    Private dvRicerca As DataView
    Private ReadOnly lblTrova As New MyLabel
    Private WithEvents txtTrova As New MyTextBox
    Private WithEvents gridCommesse As New MyDataGrid
    Private ReadOnly colCodice As New MyDataGridTextColumn, colDescrizione As New MyDataGridTextColumn,
        colCliente As New MyDataGridTextColumn, colDataInizio As New MyDataGridTextColumn, colDataFine As New MyDataGridTextColumn
    Private WithEvents btnOK As New MyButton, btnAnnulla As New MyButton

    Private Sub Commesse_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Kept hidden while the controls are built and placed; shown again once the data is bound.
        Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = ConfigurazioniSoftware.DescrizioniInLingua(47) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        With lblTrova
            .IndiceDescrizione = 47
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblTrova)
        With txtTrova
            .PosizioneRiga = 1
            .PosizioneColonna = 2
            .Definisci_MaxLenght(30)
        End With
        Controls.Add(txtTrova)

        Dim sw As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim Colonne() As MyDataGridTextColumn = {colCodice, colDescrizione, colCliente, colDataInizio, colDataFine}
        Dim Campi() As String = {"Codice", "Descrizione", "Cliente", "DataInizio", "DataFine"}
        Dim Indici() As Integer = {778, 779, 780, 782, 783}
        ' Widths are fractions of the screen width: on a 1920-pixel screen Descrizione gets 384
        ' pixels and Codice about 77. The arrays pair up by position.
        Dim Larghezze() As Double = {0.04, 0.2, 0.15, 0.06, 0.06}
        With gridCommesse
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .AllowAddNew = False
            .AllowDelete = False
            .MaxRow = 15
            For i As Integer = 0 To 4
                With Colonne(i)
                    .IndiceDescrizione = Indici(i)
                    .DataField = Campi(i)
                    .Width = sw * Larghezze(i)
                    ' The grid shows the archive itself: nothing may be edited here.
                    .Locked = True
                End With
                .Columns.Add(Colonne(i))
            Next
            .Splits(0).MarqueeStyle = MarqueeEnum.HighlightRow
        End With
        Controls.Add(gridCommesse)

        With btnOK
            .IndiceDescrizione = 17
            .PosizioneRiga = 3
        End With
        Controls.Add(btnOK)
        With btnAnnulla
            .IndiceDescrizione = 9
            .PosizioneRiga = 3
        End With
        Controls.Add(btnAnnulla)
        ' Must come after the grid and buttons are added, since it places the buttons from the
        ' grid's final position.
        ConfiguraOggetti()

        dvRicerca = New DataView(dtRicerca)
        ' Bound to the view, not the table, so RowFilter narrows what the grid shows; HoldFields
        ' True keeps the five columns built above.
        gridCommesse.SetDataBinding(dvRicerca, String.Empty, True)
        Visible = True
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        btnAnnulla.Left = gridCommesse.Left + gridCommesse.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The form hugs the Annulla button, with margins scaled by the screen factors, e.g. 20
        ' becomes 30 at a factor of 1.5.
        Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        CenterToScreen()
    End Sub

    Private Sub txtTrova_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTrova.TextChanged
        ' Quotes are doubled and the LIKE wildcards * % [ ] bracketed, so any typed text is literal.
        Dim s As String = System.Text.RegularExpressions.Regex.Replace(txtTrova.Text.Replace("'", "''"), "[*%\[\]]", "[$0]")
        ' E.g. typed O'Brien 50% becomes O''Brien 50[%], giving Descrizione LIKE '*O''Brien
        ' 50[%]*' OR Cliente LIKE '*O''Brien 50[%]*'; an empty box gives '**', which matches any
        ' value.
        dvRicerca.RowFilter = "Descrizione LIKE '*" & s & "*' OR Cliente LIKE '*" & s & "*'"
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, gridCommesse.DoubleClick
        ' gridCommesse.Row indexes the filtered view in its current order. When the filter leaves
        ' no rows, RowCommessa keeps whatever it held and bSeleziona is still set to True.
        If dvRicerca.Count > 0 Then RowCommessa = dvRicerca(gridCommesse.Row).Row
        bSeleziona = True
        Close()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnulla.Click
        ' bSeleziona stays False, which tells the caller nothing was chosen.
        Close()
    End Sub
End Class
