Option Explicit On
Option Strict On

Imports System.Globalization
Imports Configurazioni


''' <summary>
''' Builds a job-order register form entirely in code: the Load handler creates the toolbar, fields,
''' two checkable trees (work schedules and employees) and a totals grid, placing them by row and
''' column positions before ConfiguraOggetti settles the horizontal layout. The shown record lives
''' in RowCommessa, a row of GestioneCommesse.dtArchivio, and moves between that row and the
''' controls through RiempiForm, AzzeraForm and SalvataggioDati. Toolbar clicks and shortcut keys
''' both go through FunzioniToolbar, which handles new, save, abandon, delete, navigation through
''' the hidden cmbCommesseMuovi list, search and attachments. The bModifica flag tracks unsaved
''' edits, and every action that would discard them asks first. After each record change,
''' VisualizzaTotali refills the totals row and the attachment list for the shown job.
''' </summary>
Public Class Anagrafica
    '###### Variabili Structures
#Region "Variabili Structures"
    ''' <summary>
    ''' Must be assigned by the caller before the form loads, because Anagrafica_Load uses it at
    ''' once for labels, image lists, shortcut keys and screen scaling, and passes it on to the
    ''' helper objects.
    ''' </summary>
    Public ConfigurazioniSoftware As ConfigurazioniSoftware
#End Region
    '###### Gestione Files
#Region "Gestione Files"
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
#End Region
    '###### Gestione OBJS
#Region "Variabili private"
    ''' <summary>
    ''' Backing field for RicercaDaMenu; when True and the archive has rows, Load opens the search
    ''' dialog instead of showing an empty form.
    ''' </summary>
    Private _RicercaDaMenu As Boolean = False
#End Region
#Region "Dichiarazione Objs"
    ''' <summary>
    ''' The three helper objects only receive their configuration in Anagrafica_Load, so none of
    ''' them may be used before that handler has run.
    ''' </summary>
    Private ReadOnly GestioneDipendenti As New CommonObj.Dipendenti
    Private ReadOnly GestioneCommesse As New CommonObj.Commesse
    Private ReadOnly GestioneOrariConfigurazione As New CommonObj.OrariConfigurazione
    '######
    Private ReadOnly lblCodice As New MyLabel
    ''' <summary>
    ''' Holds the job number; it is disabled because a new number is only assigned by GetFreeNumber
    ''' during save, and an empty value marks an unsaved record throughout this form.
    ''' </summary>
    Private ReadOnly txtCodice As New MyNumericBox
    Private ReadOnly lblDescrizione As New MyLabel
    Private ReadOnly txtDescrizione As New MyTextBox
    Private ReadOnly lblCliente As New MyLabel
    Private ReadOnly cmbCliente As New MyComboBox
    Private ReadOnly lblDataInizio As New MyLabel
    Private ReadOnly lblDataFine As New MyLabel
    Private ReadOnly txtDataInizio As New MyDateBox
    Private ReadOnly txtDataFine As New MyDateBox
    Private ReadOnly lblOrariValidi As New MyLabel
    Private ReadOnly tvwOrariValidi As New MyTreeViewCheck
    Private ReadOnly lblDipendentiValidi As New MyLabel
    Private ReadOnly tvwDipendentiValidi As New MyTreeViewCheck
    Private WithEvents gridTotali As New MyDataGrid
    ''' <summary>
    ''' One data row with three columns (Giorni_, Ore_, Minuti_) per configured schedule;
    ''' DefinizioneGrid creates the columns and VisualizzaTotali fills the single row.
    ''' </summary>
    Private dtTotali As New DataTable
    '######
    Private ReadOnly lblNote As New MyLabel
    Private ReadOnly txtNote As New MyTextBox
    '######
    Private AllegatiList As New List(Of CommonObj.AllegatoCommessaClass)
    '######
    Private WithEvents tlbStandard As New MyToolBar
    Private ReadOnly tlbSep1 As New MyToolBarButton
    '######
    Private ReadOnly tlbBtnNuovo As New MyToolBarButton
    Private ReadOnly tlbBtnSalva As New MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New MyToolBarButton
    Private ReadOnly tlbBtnElimina As New MyToolBarButton
    Private ReadOnly tlbBtnTrova As New MyToolBarButton
    Private ReadOnly tlbBtnVideo As New MyToolBarButton
    Private ReadOnly tlbBtnStampa As New MyToolBarButton
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnPrimo As New MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As New MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As New MyToolBarButton
    Private ReadOnly tlbBtnUltimo As New MyToolBarButton
    Private ReadOnly tlbBtnAllegati As New MyToolBarButton
    '######
    Private WithEvents btnAnnulla As New MyButton
    ''' <summary>
    ''' Row of GestioneCommesse.dtArchivio for the record on screen; it is filled by navigation or
    ''' search, created in SALVA for a new job, and used by ABBANDONA to restore the saved values.
    ''' </summary>
    Private RowCommessa As DataRow
    ''' <summary>
    ''' Never shown; it is bound to the job list with Codice as both display and value, and its
    ''' SelectedIndex serves as the cursor for first, previous, next and last.
    ''' </summary>
    Private ReadOnly cmbCommesseMuovi As New ComboBox
#End Region
    ''' <summary>
    ''' Unsaved-changes flag, set by the key handler and by an accepted attachments dialog, cleared
    ''' after save, abandon, delete and navigation; it is checked before any step that would discard
    ''' edits.
    ''' </summary>
    Private bModifica As Boolean

    Private Sub Anagrafica_Load(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form stays hidden while its controls are built; at the end it is shown either
        ' directly or by RicercaCommessa.
        Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' The title joins two language texts and the application version into the form "text777
        ' (text1 version)".
        Text = String.Concat(ConfigurazioniSoftware.DescrizioniInLingua(777), " (", ConfigurazioniSoftware.DescrizioniInLingua(1), " ",
                             ConfigurazioniSoftware.Constants.Application.Versione, ")")
        '####
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneOrariConfigurazione.ConfigurazioniSoftware = ConfigurazioniSoftware
        '####
        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnNuovo)
                .Add(tlbBtnSalva)
                .Add(tlbBtnAbbandona)
                .Add(tlbBtnElimina)
                .Add(tlbSep1)
                .Add(tlbBtnPrimo)
                .Add(tlbBtnPrecedente)
                .Add(tlbBtnSuccessivo)
                .Add(tlbBtnUltimo)
                .Add(tlbBtnTrova)
                .Add(tlbBtnVideo)
                .Add(tlbBtnStampa)
                .Add(tlbBtnAllegati)
            End With
            ' The image list must be set so the ImageKey values given to each button below can
            ' resolve.
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With
        '####
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 3
            .Tag = "HELP"
        End With
        '####
        With tlbBtnNuovo
            .ImageKey = "NUOVO"
            .IndiceDescrizione = 39
            .Tag = "NUOVO"
        End With
        '####
        With tlbBtnSalva
            .ImageKey = "SALVA"
            .IndiceDescrizione = 40
            .Tag = "SALVA"
        End With
        '####
        With tlbBtnAbbandona
            .ImageKey = "ABBANDONA"
            .IndiceDescrizione = 41
            .Tag = "ABBANDONA"
        End With
        '####
        With tlbBtnElimina
            .ImageKey = "ELIMINA"
            .IndiceDescrizione = 42
            .Tag = "ELIMINA"
        End With
        '###
        With tlbSep1
            .Style = ToolBarButtonStyle.Separator
        End With
        '####
        With tlbBtnPrimo
            .ImageKey = "PRIMO"
            .IndiceDescrizione = 43
            .Tag = "PRIMO"
        End With
        '####
        With tlbBtnPrecedente
            .ImageKey = "PRECEDENTE"
            .IndiceDescrizione = 44
            .Tag = "PRECEDENTE"
        End With
        '####
        With tlbBtnSuccessivo
            .ImageKey = "SUCCESSIVO"
            .IndiceDescrizione = 45
            .Tag = "SUCCESSIVO"
        End With
        '####
        With tlbBtnUltimo
            .ImageKey = "ULTIMO"
            .IndiceDescrizione = 46
            .Tag = "ULTIMO"
        End With
        '####
        With tlbBtnTrova
            .ImageKey = "TROVA"
            .IndiceDescrizione = 47
            .Tag = "TROVA"
        End With
        '#####
        With tlbBtnVideo
            .ImageKey = "VIDEO"
            .IndiceDescrizione = 48
            .Tag = "VIDEO"
        End With
        '####
        With tlbBtnStampa
            .ImageKey = "STAMPA"
            .IndiceDescrizione = 49
            .Tag = "STAMPA"
        End With
        '####
        With tlbBtnAllegati
            .ImageKey = "ATTACH"
            .IndiceDescrizione = 811
            .Tag = "ALLEGATI"
        End With
        '####
        Controls.Add(tlbStandard)
        '#####
        With lblCodice
            .IndiceDescrizione = 778
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblCodice)
        '####
        With txtCodice
            ' Every control takes its row from the control above and its column from lblCodice or
            ' txtCodice, so inserting a control means re-linking the PosizioneRiga chain of the
            ' ones that follow.
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = 2
            .DataField = "Codice"
            .Definisci_Limiti(9999999, 0, 0)
            .Enabled = False
        End With
        Controls.Add(txtCodice)
        '#####
        With lblDescrizione
            .IndiceDescrizione = 779
            .PosizioneRiga = lblCodice.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Controls.Add(lblDescrizione)
        '#####
        With txtDescrizione
            .PosizioneRiga = lblDescrizione.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Descrizione"
            .Definisci_MaxLenght(200)
        End With
        Controls.Add(txtDescrizione)
        '#####
        With lblCliente
            .IndiceDescrizione = 780
            .PosizioneRiga = lblDescrizione.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Controls.Add(lblCliente)
        '#####
        With cmbCliente
            .PosizioneRiga = lblCliente.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Cliente"
            .Definisci_MaxLenght(200)
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Sorted = True
        End With
        Controls.Add(cmbCliente)
        '#####
        With lblOrariValidi
            .IndiceDescrizione = 781
            .PosizioneRiga = lblCliente.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Controls.Add(lblOrariValidi)
        '#####
        With tvwOrariValidi
            .PosizioneRiga = lblOrariValidi.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .ImageList = ConfigurazioniSoftware.imlCheck
            .DataField = "OrariValidi"
            .MaxVisibleNodes = 10
        End With
        Controls.Add(tvwOrariValidi)
        Dim oNodo As MyTreeViewNodeCheck
        ' Each node keeps the schedule code in Tag and shows its description; the same schedule
        ' list drives the totals grid columns in DefinizioneGrid.
        For Each CurOrario In GestioneOrariConfigurazione.Load("", False)
            oNodo = New MyTreeViewNodeCheck With {
                .Tag = CurOrario.Codice,
                .Text = CurOrario.Descrizione
            }
            tvwOrariValidi.Nodes.Add(oNodo)
        Next
        '#####
        With lblDipendentiValidi
            ' No column is set here; ConfiguraOggetti later places this label and its tree to the
            ' right of the schedule tree.
            .IndiceDescrizione = 859
            .PosizioneRiga = lblOrariValidi.PosizioneRiga
        End With
        Controls.Add(lblDipendentiValidi)
        '#####
        With tvwDipendentiValidi
            .PosizioneRiga = lblDipendentiValidi.PosizioneRiga
            .ImageList = ConfigurazioniSoftware.imlCheck
            .DataField = "DipendentiValidi"
            .MaxVisibleNodes = tvwOrariValidi.MaxVisibleNodes
        End With
        Controls.Add(tvwDipendentiValidi)
        Dim oNodoDip As MyTreeViewNodeCheck
        ' Employee nodes follow the same pattern, with the employee code in Tag and the full name
        ' as text.
        For Each CurDip In GestioneDipendenti.Load("")
            oNodoDip = New MyTreeViewNodeCheck With {
                .Tag = CurDip.Codice,
                .Text = CurDip.NomeCompleto
            }
            tvwDipendentiValidi.Nodes.Add(oNodoDip)
        Next
        '#####
        With lblDataInizio
            .IndiceDescrizione = 782
            .PosizioneRiga = lblDipendentiValidi.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Controls.Add(lblDataInizio)
        '#####
        With txtDataInizio
            .PosizioneRiga = lblDataInizio.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "DataInizio"
        End With
        Controls.Add(txtDataInizio)
        '#####
        With lblDataFine
            ' Placed on the same row as the start date; its Left is computed in ConfiguraOggetti.
            .IndiceDescrizione = 783
            .PosizioneRiga = lblDataInizio.PosizioneRiga
        End With
        Controls.Add(lblDataFine)
        '#####
        With txtDataFine
            .PosizioneRiga = lblDataFine.PosizioneRiga
            .DataField = "DataFine"
        End With
        Controls.Add(txtDataFine)
        '#####
        DefinizioneGrid()
        '######
        With lblNote
            .IndiceDescrizione = 784
            .PosizioneRiga = gridTotali.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Controls.Add(lblNote)
        '######
        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Note"
            .Multiline = True
            .Definisci_MaxLenght(250)
            ' The notes box is five standard heights tall; Enter inside it is left alone by the
            ' key handler so it can start new lines.
            .Height *= 5
        End With
        Controls.Add(txtNote)
        '######
        With cmbCommesseMuovi
            .Visible = False
        End With
        Controls.Add(cmbCommesseMuovi)
        '######
        With btnAnnulla
            .IndiceDescrizione = 9
            .PosizioneRiga = txtNote.PosizioneRiga + 1
        End With
        Controls.Add(btnAnnulla)
        '######
        ConfiguraOggetti()
        '######
        If FunzioniFiles.File.TestaEsistenza(GestioneCommesse.FileArchivio) Then
            cmbCommesseMuovi.DisplayMember = "Codice"
            cmbCommesseMuovi.ValueMember = "Codice"
            cmbCommesseMuovi.DataSource = GestioneCommesse.Load("", False)
            ' Each client name is added so the combo can auto-complete from earlier jobs; Sorted
            ' keeps them alphabetical.
            For Each StrCli In GestioneCommesse.GetClienti(False)
                cmbCliente.Items.Add(StrCli)
            Next
        End If
        ' RicercaCommessa sets Visible itself on a selection and closes the form on cancel, so
        ' Visible is only set here on the other path.
        If RicercaDaMenu AndAlso GestioneCommesse.dtArchivio.Rows.Count > 0 Then
            Call RicercaCommessa()
        Else
            Visible = True
        End If
    End Sub
    Private Sub Anagrafica_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter acts as Tab in every field except the multiline notes, and returns before the edit
        ' check so that pressing Enter alone never marks the record as changed.
        If ActiveControl IsNot txtNote Then
            If e.KeyChar = ChrW(Keys.Enter) Then
                SendKeys.Send(vbTab)
                Exit Sub
            End If
        End If
        ' Once the record is already dirty no further comparison is needed; grid keystrokes are
        ' ignored because the totals are read-only.
        If bModifica Then Exit Sub
        If TypeOf ActiveControl Is MyDataGrid Then Exit Sub
        ' The active control's text is compared with its stored old value, trimmed and
        ' case-insensitive, so "abc " against "ABC" does not count as a change.
        If MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then bModifica = True
    End Sub
    Private Sub Anagrafica_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcut keys map onto the same FunzioniToolbar codes as the buttons; navigation, print
        ' and attachments have no key here.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Commesse")
            Else
                ConfigurazioniSoftware.Help_Avvia("Jobs File")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")
        End If
    End Sub
    '##############################################################################################
    Private Sub Anagrafica_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' With unsaved edits the user is asked; No cancels the close, and any other path disposes
        ' the form, which also fires the Disposed handler.
        If bModifica AndAlso
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                                  ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                  MessageBoxDefaultButton.Button2) = DialogResult.No Then
            e.Cancel = True
        Else
            Me.Dispose()
        End If
    End Sub
    Private Sub Anagrafica_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Releases the archive table held by GestioneCommesse once the form goes away.
        GestioneCommesse.dtArchivio.Dispose()
    End Sub
    '###############################################################################################
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Close()
    End Sub
    '################################################################################################
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        ' Each tooltip gets the configured shortcut key name appended, for example " (F5)" when
        ' Nuovo is bound to F5.
        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnNuovo.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnSalva.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnAbbandona.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnElimina.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnTrova.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"
        '#######
        lblDipendentiValidi.Left = CInt(tvwOrariValidi.Left + tvwOrariValidi.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        tvwDipendentiValidi.Left = CInt(lblDipendentiValidi.Left + lblDipendentiValidi.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        lblDataFine.Left = CInt(txtDataInizio.Left + txtDataInizio.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        txtDataFine.Left = CInt(lblDataFine.Left + lblDataFine.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        gridTotali.Left = txtCodice.Left
        ' LeftMassimo is the rightmost edge among description, end date and grid; the close
        ' button's right edge is aligned to it and the form width adds a scaled 20-pixel margin.
        Dim LeftMassimo As Integer = txtDescrizione.Left + txtDescrizione.Width
        If txtDataFine.Left + txtDataFine.Width > LeftMassimo Then LeftMassimo = txtDataFine.Left + txtDataFine.Width
        If gridTotali.Left + gridTotali.Width > LeftMassimo Then LeftMassimo = gridTotali.Left + gridTotali.Width
        btnAnnulla.Left = LeftMassimo - btnAnnulla.Width
        '#####
        Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))
        '#####
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then BackgroundImage = Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If
        CenterToScreen()
    End Sub
    Private Sub DefinizioneGrid()
        ' Column width shrinks as schedules grow: more than 10 gives 20, 9 or 10 gives 35, 6 to 8
        ' gives 40, and up to 5 keeps 60, all before screen scaling.
        Dim ListOrari = GestioneOrariConfigurazione.Load("", False)
        Dim LarghezzaColonna As Integer = 60
        If ListOrari.Count > 10 Then
            LarghezzaColonna = 20
        ElseIf ListOrari.Count > 8 Then
            LarghezzaColonna = 35
        ElseIf ListOrari.Count > 5 Then
            LarghezzaColonna = 40
        End If
        '#####
        Dim iSplitCounter As Integer = 0
        ' Split 0 is the leading split; its caption stays a single space when no schedule exists
        ' and otherwise gets language text 98.
        gridTotali.Splits(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        gridTotali.Splits(0).Caption = " "
        Dim NewColGiorno As MyDataGridNumericColumn
        Dim NewColOre As MyDataGridNumericColumn
        Dim NewColMinuti As MyDataGridNumericColumn
        Dim ArrayColGiorno As New List(Of MyDataGridNumericColumn)
        Dim ArrayColOre As New List(Of MyDataGridNumericColumn)
        Dim ArrayColMin As New List(Of MyDataGridNumericColumn)
        ' For every schedule three table columns are always created, but only days (when the
        ' schedule is defined in days) or hours plus minutes (otherwise) are visible, so each
        ' split shows one or two columns.
        For Each CurrentOrario In ListOrari
            Dim CodiceColonna As String = CurrentOrario.Codice.ToString.TrimEnd
            With dtTotali.Columns
                .Add("Giorni_" & CodiceColonna, GetType(Double))
                .Add("Ore_" & CodiceColonna, GetType(Integer))
                .Add("Minuti_" & CodiceColonna, GetType(Integer))
            End With
            '####
            NewColGiorno = New MyDataGridNumericColumn
            With NewColGiorno
                If CurrentOrario.HasGiorniDefinition Then
                    .IndiceDescrizione = 724
                    .DataField = "Giorni_" & CodiceColonna
                    .Definisci_Limiti(1, 0, 2)
                    ' The days column is twice the width of an hours or minutes column.
                    .Width = CInt(LarghezzaColonna * 2 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                    ' Schedule N in list order goes to split N, created at the end of this loop
                    ' pass by InsertHorizontalSplit, and every column is Locked so the totals
                    ' cannot be edited.
                    .Split = iSplitCounter + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            ArrayColGiorno.Add(NewColGiorno)
            '####
            NewColOre = New MyDataGridNumericColumn
            With NewColOre
                If Not CurrentOrario.HasGiorniDefinition Then
                    .IndiceDescrizione = 701
                    .DataField = "Ore_" & CodiceColonna
                    .Definisci_Limiti(24, 0, 0)
                    .Width = CInt(LarghezzaColonna * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                    .Split = iSplitCounter + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            ArrayColOre.Add(NewColOre)
            '#####
            NewColMinuti = New MyDataGridNumericColumn
            With NewColMinuti
                If Not CurrentOrario.HasGiorniDefinition Then
                    .IndiceDescrizione = 702
                    .DataField = "Minuti_" & CodiceColonna
                    .Definisci_Limiti(59, 0, 0)
                    .Width = CInt(LarghezzaColonna * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                    .Split = iSplitCounter + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            ArrayColMin.Add(NewColMinuti)
            '#######
            iSplitCounter += 1
            ' The new split is captioned with the schedule description, so each schedule gets a
            ' titled block of its own.
            gridTotali.InsertHorizontalSplit(iSplitCounter)
            gridTotali.Splits(iSplitCounter).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            gridTotali.Splits(iSplitCounter).Caption = CurrentOrario.Descrizione
            gridTotali.Splits(0).Caption = ConfigurazioniSoftware.DescrizioniInLingua(98)
        Next
        '######
        With gridTotali
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 2
            .Splits.Item(0).MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .PosizioneRiga = txtDataFine.PosizioneRiga + 1
            ' Columns are added only after all splits exist, because each column's Split index
            ' must already refer to a split; FetchStyle makes the grid raise FetchCellStyle for
            ' these cells.
            For IndexCounter = 0 To ArrayColGiorno.Count - 1
                NewColGiorno = ArrayColGiorno(IndexCounter)
                .Columns.Add(NewColGiorno)
                .Splits.Item(NewColGiorno.Split).DisplayColumns(NewColGiorno).FetchStyle = True
                .Splits(NewColGiorno.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
                NewColOre = ArrayColOre(IndexCounter)
                .Columns.Add(NewColOre)
                .Splits.Item(NewColOre.Split).DisplayColumns(NewColOre).FetchStyle = True
                .Splits(NewColOre.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
                NewColMinuti = ArrayColMin(IndexCounter)
                .Columns.Add(NewColMinuti)
                .Splits.Item(NewColMinuti.Split).DisplayColumns(NewColMinuti).FetchStyle = True
                .Splits(NewColMinuti.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
        End With
        Controls.Add(gridTotali)
    End Sub
    Private Sub VisualizzaTotali()
        ' Clearing both the totals row and the attachment list first means a record without a code
        ' shows an empty grid and starts with no attachments.
        dtTotali.Rows.Clear()
        AllegatiList.Clear()
        If txtCodice.Text.Length = 0 Then Exit Sub
        '#####
        Dim GestioneOre As New CommonObj.Ore
        GestioneOre.ConfigurazioniSoftware = ConfigurazioniSoftware
        '####
        Dim NewRowTotali As DataRow
        Dim ListOreTotali As List(Of CommonObj.OraClass)
        ' With distinct dates the hours between them are loaded; with equal dates the range runs
        ' from 1 January of the current year, or the start date if earlier, to today, e.g. start
        ' 10 March last year gives 10 March last year to today.
        If txtDataFine.Value <> txtDataInizio.Value Then
            ListOreTotali = GestioneOre.Load(txtDataInizio.Value, txtDataFine.Value, True, 0, 0)
        Else
            Dim DataInizioRicerca As Date = New Date(Now.Year, 1, 1, New GregorianCalendar)
            If txtDataInizio.Value < DataInizioRicerca Then DataInizioRicerca = txtDataInizio.Value
            ListOreTotali = GestioneOre.Load(DataInizioRicerca, Now.Date, True, 0, 0)
        End If
        ' Totals are grouped per schedule for this job's code; the result's values are read below
        ' by schedule code.
        Dim ArrayCodiciOrari = GestioneOre.GetTotaliForDipendenteCommessa(ListOreTotali, 0, CInt(txtCodice.Text), Nothing, Nothing, 0, False)
        '####
        NewRowTotali = dtTotali.Rows.Add()
        For Each oTot As CommonObj.OrariTotaliClass In ArrayCodiciOrari.Values
            Dim CodiceColonna As String = oTot.CodiceOrario.ToString.TrimEnd
            ' Totals for a schedule code with no matching column (not in the current
            ' configuration) are skipped.
            If dtTotali.Columns.Contains("Giorni_" & CodiceColonna) Then
                NewRowTotali("Giorni_" & CodiceColonna) = oTot.Giorni
                ' Whole hours inside the minutes carry into hours: 3 h and 135 min become 3 + 2 =
                ' 5 h and 135 - 120 = 15 min.
                NewRowTotali("Ore_" & CodiceColonna) = CDec(oTot.Ore) + Fix(CDec(oTot.Minuti / 60))
                NewRowTotali("Minuti_" & CodiceColonna) = CDec(oTot.Minuti) - Fix(CDec(oTot.Minuti / 60)) * 60
            End If
        Next
        gridTotali.SetDataBinding(dtTotali, String.Empty, True)
        '#####
        AllegatiList = GestioneCommesse.LoadAllegati(CInt(txtCodice.Text))
    End Sub
    Private Sub gridTotali_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles gridTotali.FetchCellStyle
        ' Only the days, hours and minutes columns are styled; the schedule code is the text after
        ' the last underscore.
        Dim NomeColonna As String = gridTotali.Columns(e.Col).DataField
        If Not (NomeColonna.ToUpper.StartsWith("ORE") OrElse
            NomeColonna.ToUpper.StartsWith("GIORNI") OrElse
            NomeColonna.ToUpper.StartsWith("MINUTI")) Then Exit Sub
        '####
        Dim PosUnderline As Integer = InStrRev(NomeColonna, "_")
        ' InStrRev gives the 1-based position of the underscore, which as a 0-based Substring
        ' index starts just after it: "Ore_12" gives 4 and then "12".
        Dim CodiceColonna As Double = Double.Parse(NomeColonna.Substring(PosUnderline))
        Dim CurrentOrario = GestioneOrariConfigurazione.OrariConfigura_List(CodiceColonna)
        '#####
        With e.CellStyle
            ' A cell is coloured only when it holds a value above zero, using the schedule's text
            ' and back colours stored as integer ARGB strings.
            If gridTotali(e.Row, e.Col) IsNot DBNull.Value AndAlso
                gridTotali(e.Row, e.Col).ToString.Length > 0 AndAlso CDbl(gridTotali(e.Row, e.Col)) > 0 Then
                .ForeColor = Color.FromArgb(Integer.Parse(CurrentOrario.ColoreTesto))
                .BackColor = Color.FromArgb(Integer.Parse(CurrentOrario.ColoreSfondo))
            End If
        End With
    End Sub
    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object,
                                        ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        ' Button Tag strings match the codes FunzioniToolbar expects; print, preview and help are
        ' handled here instead.
        Select Case e.Button.Tag.ToString
            Case "NUOVO" : Call FunzioniToolbar("NUOVO")
            Case "SALVA" : Call FunzioniToolbar("SALVA")
            Case "ABBANDONA" : Call FunzioniToolbar("ABBANDONA")
            Case "ELIMINA" : Call FunzioniToolbar("ELIMINA")
            Case "PRIMO" : Call FunzioniToolbar("PRIMO")
            Case "PRECEDENTE" : Call FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO" : Call FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO" : Call FunzioniToolbar("ULTIMO")
            Case "TROVA" : Call FunzioniToolbar("TROVA")
            Case "ALLEGATI" : Call FunzioniToolbar("ALLEGATI")
            Case "VIDEO", "STAMPA"
                ' Printing needs an existing archive file; with unsaved edits a Yes answer
                ' discards them exactly as ABBANDONA does before the report dialog opens.
                If Not FunzioniFiles.File.TestaEsistenza(GestioneCommesse.FileArchivio) Then Exit Sub
                Cursor = Cursors.WaitCursor
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                                  ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                  MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Cursor = Cursors.Default
                        Exit Sub
                    Else
                        If txtCodice.Text.Length > 0 Then
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                        Else
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            txtCodice.Text = String.Empty
                        End If
                        Call VisualizzaTotali()
                        bModifica = False
                    End If
                End If
                '#####
                Dim oStampa As New Stampe
                With oStampa
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GestioneCommesse = GestioneCommesse
                    ' The same Stampe dialog serves both buttons, VIDEO choosing preview and
                    ' STAMPA direct printing.
                    If e.Button.Tag.ToString = "VIDEO" Then
                        .OutputStampa = Reports.ReportConfig_New.valTipoDiStampa.Anteprima
                    Else
                        .OutputStampa = Reports.ReportConfig_New.valTipoDiStampa.StampaDiretta
                    End If
                    .ShowDialog()
                    .Dispose()
                End With
                '#####
                Cursor = Cursors.Default
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Commesse")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Jobs File")
                End If
        End Select
    End Sub
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "NUOVO"
                ' Clears the form and totals for a new job; the empty code is what tells SALVA to
                ' create a new row.
                If bModifica AndAlso
                                   (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                Call VisualizzaTotali()
                txtCodice.Text = String.Empty
                txtDescrizione.Focus()
                bModifica = False
                Cursor = Cursors.Default
            Case "SALVA"
                Cursor = Cursors.WaitCursor
                ' An empty code means a new job: the archive table is built from the form when it
                ' has no rows, a free number is assigned and a new row is added before the form is
                ' written into it.
                If txtCodice.Text.Trim.Length = 0 Then
                    If GestioneCommesse.dtArchivio.Rows.Count = 0 Then
                        GestioneCommesse.dtArchivio = ConfigurazioniSoftware.CreateTable(Me)
                    End If
                    txtCodice.Text = GestioneCommesse.GetFreeNumber.ToString
                    RowCommessa = GestioneCommesse.dtArchivio.Rows.Add()
                End If
                If ConfigurazioniSoftware.SalvataggioDati(Me, RowCommessa) Then
                    ' Attachments are saved under the job code only when the form data was
                    ' accepted; a new client name is then added to the suggestions.
                    GestioneCommesse.SaveAllegati(Integer.Parse(txtCodice.Text), AllegatiList)
                    bModifica = False
                    With cmbCliente
                        Dim Indice = .FindStringExact(.Text.Trim)
                        If Indice = -1 Then
                            .Items.Add(.Text.Trim)
                            .AutoCompleteSource = AutoCompleteSource.ListItems
                        End If
                    End With
                    If cmbCommesseMuovi.DataSource Is Nothing Then
                        cmbCommesseMuovi.DisplayMember = "Codice"
                        cmbCommesseMuovi.ValueMember = "Codice"
                    End If
                    ' The navigation list is rebound after every save so a new job joins it, and
                    ' its Text is set to the current code so navigation continues from this
                    ' record.
                    cmbCommesseMuovi.DataSource = GestioneCommesse.Load("", False)
                    cmbCommesseMuovi.Text = txtCodice.Text
                ElseIf IsDBNull(RowCommessa("Codice")) Then
                    ' A new job that was not accepted gives back its row and number.
                    GestioneCommesse.dtArchivio.Rows.Remove(RowCommessa)
                    txtCodice.Text = String.Empty
                End If
                ' The archive table is written on every save attempt, whether or not
                ' SalvataggioDati succeeded.
                GestioneCommesse.SaveTable()
                Cursor = Cursors.Default
            Case "ABBANDONA"
                Cursor = Cursors.WaitCursor
                ' With a code the form is refilled from RowCommessa, undoing edits; without one it
                ' is just cleared.
                If txtCodice.Text.Length > 0 Then
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                Else
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtCodice.Text = String.Empty
                End If
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "ELIMINA"
                If txtCodice.Text.Trim.Length = 0 Then Exit Sub
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(174) & Environment.NewLine & txtDescrizione.Text.Trim & " ?",
                                    ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Cursor = Cursors.WaitCursor
                ' The row is removed and the table saved before the attachments are deleted by
                ' code, which is still read from txtCodice before the form is cleared.
                GestioneCommesse.dtArchivio.Rows.Remove(RowCommessa)
                GestioneCommesse.SaveTable()
                GestioneCommesse.DeleteAllegati(Integer.Parse(txtCodice.Text))
                cmbCommesseMuovi.DataSource = GestioneCommesse.Load("", False)
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "PRIMO"
                If GestioneCommesse.dtArchivio.Rows.Count = 0 Then Exit Sub
                If bModifica AndAlso
                    (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' First and last select the end indexes of the navigation list directly and load
                ' that row by its Codice value.
                cmbCommesseMuovi.SelectedIndex = 0
                RowCommessa = GestioneCommesse.GetCommessaRow(DirectCast(cmbCommesseMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "PRECEDENTE"
                If GestioneCommesse.dtArchivio.Rows.Count = 0 Then Exit Sub
                ' Previous stops at index 0 and next at the last index; an empty list text means
                ' no record position is known, so nothing moves.
                If cmbCommesseMuovi.SelectedIndex = 0 Then Exit Sub
                If cmbCommesseMuovi.Text.Trim.Length = 0 Then Exit Sub
                If bModifica AndAlso
                    (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Cursor = Cursors.WaitCursor
                ' The current index is captured before the form is cleared; the new index is one
                ' less, e.g. 3 becomes 2.
                Dim CurIndex As Integer = cmbCommesseMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbCommesseMuovi.SelectedIndex = 0
                cmbCommesseMuovi.SelectedIndex = CurIndex - 1
                RowCommessa = GestioneCommesse.GetCommessaRow(DirectCast(cmbCommesseMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "SUCCESSIVO"
                If GestioneCommesse.dtArchivio.Rows.Count = 0 Then Exit Sub
                If cmbCommesseMuovi.SelectedIndex = cmbCommesseMuovi.Items.Count - 1 Then Exit Sub
                If cmbCommesseMuovi.Text.Trim.Length = 0 Then Exit Sub
                If bModifica AndAlso
                    (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Cursor = Cursors.WaitCursor
                ' Same as previous but one step forward, e.g. index 3 becomes 4.
                Dim CurIndex As Integer = cmbCommesseMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbCommesseMuovi.SelectedIndex = 0
                cmbCommesseMuovi.SelectedIndex = CurIndex + 1
                RowCommessa = GestioneCommesse.GetCommessaRow(DirectCast(cmbCommesseMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "ULTIMO"
                If GestioneCommesse.dtArchivio.Rows.Count = 0 Then Exit Sub
                If bModifica AndAlso
                    (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbCommesseMuovi.SelectedIndex = cmbCommesseMuovi.Items.Count - 1
                RowCommessa = GestioneCommesse.GetCommessaRow(DirectCast(cmbCommesseMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                VisualizzaTotali()
                bModifica = False
                Cursor = Cursors.Default
            Case "TROVA"
                If bModifica AndAlso
                    (MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108),
                                    ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                    MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                ' RicercaCommessa handles both selection and cancel; the dirty flag is cleared
                ' afterwards in either case.
                Call RicercaCommessa()
                bModifica = False
            Case "ALLEGATI"
                Dim oFrm As New Allegati
                With oFrm
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .txtCommessa.Text = txtDescrizione.Text
                    ' The dialog receives the current list; its result replaces the list and marks
                    ' the record dirty only when the user confirms, so a cancel leaves attachments
                    ' unchanged.
                    .AllegatiList = AllegatiList
                    .ShowDialog()
                    If .bSeleziona Then
                        AllegatiList = .AllegatiList
                        bModifica = True
                    End If
                    .Dispose()
                End With
        End Select
    End Sub
    Private Sub RicercaCommessa()
        ' With an empty archive nothing happens, so a caller that hid the form must show it
        ' itself.
        If GestioneCommesse.dtArchivio.Rows.Count = 0 Then Exit Sub
        Dim oFrmRic As New Ricerca.Commesse
        '#####
        Visible = False
        With oFrmRic
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .dtRicerca = GestioneCommesse.dtArchivio
            .ShowDialog()
            If .bSeleziona Then
                ' On a selection the form is cleared and refilled from the chosen row, and the
                ' navigation list is synced to its code; cancelling closes this form.
                RowCommessa = .RowCommessa
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                If RowCommessa IsNot Nothing Then
                    ConfigurazioniSoftware.RiempiForm(Me, RowCommessa)
                    cmbCommesseMuovi.Text = txtCodice.Text
                End If
                VisualizzaTotali()
                Visible = True
            Else
                Close()
            End If
            .Dispose()
        End With
    End Sub
    Public Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal Value As Boolean)
            ' The field is only written when the value differs.
            If Value <> _RicercaDaMenu Then _RicercaDaMenu = Value
        End Set
    End Property
End Class
