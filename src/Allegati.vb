Imports CommonObj
Imports Configurazioni
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports C1.Win.C1TrueDBGrid
Imports FunzioniComuni
Imports System.Collections.Generic

''' <summary>
''' Edits a job order's attachments on a working DataTable copy. The caller sets
''' ConfigurazioniSoftware and AllegatiList, shows the form, then reads bSeleziona and AllegatiList.
''' The list is rewritten only on OK, so closing with Annulla leaves it as it was.
''' </summary>
Public Class Allegati
  ''' <summary>
  ''' This must be assigned before the form loads, because Allegati_Load and every handler use it
  ''' without a check.
  ''' </summary>
  Public ConfigurazioniSoftware As ConfigurazioniSoftware
  Private ReadOnly FunzioniFiles As New GestioneFiles
  ''' <summary>
  ''' The Text of txtCommessa becomes the first part of the file name suggested for a scanned
  ''' document.
  ''' </summary>
  Public ReadOnly lblCommessa As New MyLabel, txtCommessa As New MyLabel
  ''' <summary>
  ''' This is rebuilt by LoadAllegati and read back only by btnOK_Click. Grid edits never touch
  ''' AllegatiList directly.
  ''' </summary>
  Private dtAllegatiGrid As New DataTable
  Private WithEvents gridAllegati As New MyDataGrid
  Private ReadOnly gridAllegati_colDescrizione As New MyDataGridTextColumn
  Private ReadOnly gridAllegati_colFileName As New MyDataGridTextColumn
  Private ReadOnly gridAllegati_colFileSearch As New MyDataGridFileSearchColumn
  ''' <summary>
  ''' A locked text column drawn as a button. Its clicks open the scanner in
  ''' gridAllegati_ButtonClick.
  ''' </summary>
  Private ReadOnly gridAllegati_colFileScan As New MyDataGridTextColumn
  Private ReadOnly gridAllegati_colFileOpen As New MyDataGridFileOpenColumn
  Private ReadOnly gridAllegati_colDeleteRow As New MyDataGridDeleteRowColumn
  Private WithEvents tlbStandard As New MyToolBar
  Private ReadOnly tlbBtnHelp As New MyToolBarButton
  Private WithEvents btnOK As New MyButton, btnAnnulla As New MyButton
  ''' <summary>
  ''' Only btnOK_Click sets this to True, so the caller can tell a confirmed close from a cancelled
  ''' one.
  ''' </summary>
  Public bSeleziona As Boolean = False
  ''' <summary>
  ''' btnOK_Click clears and refills this same instance. A caller that passed in its own list
  ''' through the setter sees the edits in that list.
  ''' </summary>
  Private _AllegatiList As New List(Of AllegatoCommessaClass)

  Public Property AllegatiList() As List(Of AllegatoCommessaClass)
    Get
      Return _AllegatiList
    End Get
    Set(ByVal value As List(Of AllegatoCommessaClass))
      _AllegatiList = value
    End Set
  End Property

  Private Sub Allegati_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' The form stays hidden while its controls are built and bound, and is shown again at the end
    ' of this method.
    Me.Visible = False
    ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

    Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(812) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

    With tlbStandard
      .Buttons.Add(tlbBtnHelp)
      .ImageList = ConfigurazioniSoftware.imlStandard
    End With
    With tlbBtnHelp
      .ImageKey = "HELP"
      .IndiceDescrizione = 146
      .Tag = "HELP"
    End With
    Me.Controls.Add(tlbStandard)

    With lblCommessa
      .IndiceDescrizione = 779
      .PosizioneRiga = 1
      .PosizioneColonna = 1
    End With
    Me.Controls.Add(lblCommessa)
    With txtCommessa
      .PosizioneRiga = lblCommessa.PosizioneRiga
      .PosizioneColonna = lblCommessa.PosizioneColonna + 1
      .BorderStyle = BorderStyle.Fixed3D
    End With
    Me.Controls.Add(txtCommessa)

    With gridAllegati_colDescrizione
      .IndiceDescrizione = 813
      .DataField = "Descrizione"
      ' The column widths are fractions of the screen width. On a 1920-pixel screen, Descrizione
      ' and FileName get 480 each and the scan button column gets about 58.
      .Width = My.Computer.Screen.Bounds.Width * 0.25
    End With
    With gridAllegati_colFileName
      .IndiceDescrizione = 814
      .DataField = "FileName"
      .Allineamento = MyDataGridTextColumn.valAllineamento.Allineato_Sinistra
      .Width = My.Computer.Screen.Bounds.Width * 0.25
      ' The file name cannot be typed. It is filled by the search button or by a successful scan.
      .Locked = True
    End With
    With gridAllegati_colFileSearch
      ' The search and open columns read the file name from the FileName column and resolve it
      ' against the attachments folder.
      .MyColFile = gridAllegati_colFileName
      .FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
    End With
    With gridAllegati_colFileScan
      .Allineamento = MyDataGridTextColumn.valAllineamento.Allineato_Centro
      .ButtonStyle = True
      .Locked = True
      .Width = My.Computer.Screen.Bounds.Width * 0.03
    End With
    With gridAllegati_colFileOpen
      .MyColFile = gridAllegati_colFileName
      .FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
    End With
    With gridAllegati
      .PosizioneRiga = txtCommessa.PosizioneRiga + 1
      .PosizioneColonna = lblCommessa.PosizioneColonna
      ' New rows can be added by typing in the grid. The grid's own delete is off, so rows are
      ' removed only through the delete-row button column.
      .AllowAddNew = True
      .AllowDelete = False
      .MaxRow = 10
      .Columns.Add(gridAllegati_colDescrizione)
      .Columns.Add(gridAllegati_colFileName)
      .Columns.Add(gridAllegati_colFileSearch)
      .Columns.Add(gridAllegati_colFileScan)
      .Columns.Add(gridAllegati_colFileOpen)
      .Columns.Add(gridAllegati_colDeleteRow)
      With .Splits(0)
        .DisplayColumns(gridAllegati_colFileSearch).ButtonAlways = True
        .DisplayColumns(gridAllegati_colFileSearch).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("TROVA")
        .DisplayColumns(gridAllegati_colFileScan).ButtonAlways = True
        .DisplayColumns(gridAllegati_colFileScan).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("SCANNER")
        .DisplayColumns(gridAllegati_colFileOpen).ButtonAlways = True
        .DisplayColumns(gridAllegati_colFileOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
        .DisplayColumns(gridAllegati_colDeleteRow).ButtonAlways = True
        .DisplayColumns(gridAllegati_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
      End With
    End With
    Me.Controls.Add(gridAllegati)

    With btnOK
      .IndiceDescrizione = 17
      .PosizioneRiga = gridAllegati.PosizioneRiga + 1
    End With
    Me.Controls.Add(btnOK)
    With btnAnnulla
      .IndiceDescrizione = 9
      .PosizioneRiga = btnOK.PosizioneRiga
    End With
    Me.Controls.Add(btnAnnulla)
    ' This must run after every control is added, because it positions the buttons and sizes the
    ' form from the grid's final bounds.
    ConfiguraOggetti()

    ' The data is bound after the columns are added, so their DataField names match the table's
    ' columns.
    LoadAllegati()

    Me.Visible = True
  End Sub

  Private Sub Allegati_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
    If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
      If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
        ConfigurazioniSoftware.Help_Avvia("")
      Else
        ConfigurazioniSoftware.Help_Avvia("")
      End If
    End If
  End Sub
  Private Sub Allegati_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
    ' Enter is turned into Tab, so pressing Enter moves focus to the next control.
    If e.KeyChar = Chr(Keys.Return) Then SendKeys.Send(Chr(Keys.Tab))
  End Sub

  Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
    Me.Close()
  End Sub

  Private Sub ConfiguraOggetti()
    ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
    tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

    ' The buttons are right-aligned to the grid's right edge. With grid Left 10, grid Width 800,
    ' button widths 75 and factor 1: Annulla.Left = 735, OK.Left = 735 - 75 - 30 = 630, form Width
    ' = 735 + 75 + 20 = 830.
    btnAnnulla.Left = gridAllegati.Left + gridAllegati.Width - btnAnnulla.Width
    btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
    Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
    Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
    Me.CenterToScreen()
  End Sub

  Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
    Select Case e.Button.Tag.ToString
      Case "HELP"
        If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
          ConfigurazioniSoftware.Help_Avvia("")
        Else
          ConfigurazioniSoftware.Help_Avvia("")
        End If
    End Select
  End Sub

  Private Sub LoadAllegati()
    ' A fresh table is built on every load. Its column names must equal the DataField values set
    ' on the Descrizione and FileName columns.
    dtAllegatiGrid = New DataTable
    With dtAllegatiGrid.Columns
      .Add("Descrizione", GetType(String))
      .Add("FileName", GetType(String))
    End With
    Dim dRow As DataRow
    For Each Allegato As AllegatoCommessaClass In AllegatiList
      dRow = dtAllegatiGrid.Rows.Add()
      dRow("Descrizione") = Allegato.Descrizione
      dRow("FileName") = Allegato.FileName
    Next
    ' The third argument keeps the columns configured in Load instead of generating new ones from
    ' the table.
    gridAllegati.SetDataBinding(dtAllegatiGrid, String.Empty, True)
  End Sub

  Private Sub gridAllegati_ButtonClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles gridAllegati.ButtonClick
    If e.Column.DataColumn Is gridAllegati_colDeleteRow Then
      gridAllegati.DeleteRow(True)
    ElseIf e.Column.DataColumn Is gridAllegati_colFileScan Then
      Dim Scan As New Scanner.Scan
      ' The scanner dialog is modal. This form stays hidden until the dialog returns, whether or
      ' not a scan was kept.
      Me.Visible = False
      With Scan
        .ConfigurazioniSoftware = ConfigurazioniSoftware
        .TextForm = ConfigurazioniSoftware.DescrizioniInLingua(821) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
        .TextSource = ConfigurazioniSoftware.DescrizioniInLingua(819)
        .TextScan = ConfigurazioniSoftware.DescrizioniInLingua(820)
        .FileNameLabel = ConfigurazioniSoftware.DescrizioniInLingua(814)
        .TextOK = ConfigurazioniSoftware.DescrizioniInLingua(17)
        .TextAnnulla = ConfigurazioniSoftware.DescrizioniInLingua(9)
        ' The suggested name combines the job order text with the current row's description, made
        ' valid for a file name.
        .FileName = FunzioniFiles.File.GetValidName(txtCommessa.Text & " - " & gridAllegati_colDescrizione.Text)
        .ShowDialog()
        ' Nothing is written unless the user confirmed in the scanner dialog.
        If .bSeleziona Then
          ' The name is taken back from the dialog, because the user may have changed it, and
          ' ".jpg" is added. The save path is a plain concatenation, so PercorsoFilesAllegati must
          ' end with a directory separator.
          gridAllegati_colFileName.Text = FunzioniFiles.File.GetValidName(.FileName) & ".jpg"
          .ScannedImage.Save(ConfigurazioniSoftware.PercorsoFilesAllegati & gridAllegati_colFileName.Text)
          .ScannedImage.Dispose()
        End If
        .Dispose()
      End With
      Scan = Nothing
      Me.Visible = True
    End If
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
    ' This commits any cell still being edited into the table before it is read.
    gridAllegati.UpdateData()
    ' Accepting changes removes deleted rows from Rows. Without it the loop would meet rows in the
    ' Deleted state, and reading their values throws.
    dtAllegatiGrid.AcceptChanges()
    AllegatiList.Clear()
    Dim Allegato As AllegatoCommessaClass
    For Each dRow As DataRow In dtAllegatiGrid.Rows
      Allegato = New AllegatoCommessaClass
      With Allegato
        ' Cells left empty in new rows are DBNull. For those, the property keeps its default
        ' value.
        If dRow("Descrizione") IsNot DBNull.Value Then .Descrizione = dRow("Descrizione").ToString
        If dRow("FileName") IsNot DBNull.Value Then .FileName = dRow("FileName").ToString
      End With
      ' Every remaining row is added, including rows with no description or file.
      AllegatiList.Add(Allegato)
    Next
    bSeleziona = True
    Me.Close()
  End Sub
End Class
