Imports System.Collections.Generic
Imports CommonObj
Imports Configurazioni
Imports FunzioniComuni.FunzioniComuniForm
Imports FunzioniComuni.FunzioniComuniString
Imports Reports
Imports Reports.ReportConfig_New
Imports Reports.clsCampoReport


''' <summary>
''' Form that lets the user print all job orders or a checked subset in a chosen order.
''' ConfigurazioniSoftware and GestioneCommesse must be assigned before the form is shown, because
''' Load builds every control and the job list from them. btnOK_Click turns the selection into a
''' DataTable and hands it to ReportConfig_New.
''' </summary>
Public Class Stampe

    ''' <summary>
    ''' Passed to the report as TipoDiStampa when OK is pressed. The setter assigns only when the
    ''' value changes.
    ''' </summary>
    Public Property OutputStampa() As valTipoDiStampa
        Get
            Return _OutputStampa
        End Get
        Set(ByVal Value As valTipoDiStampa)
            If Value <> _OutputStampa Then
                _OutputStampa = Value
            End If
        End Set
    End Property

    Public ConfigurazioniSoftware As ConfigurazioniSoftware
    Public GestioneCommesse As CommonObj.Commesse

    Private _OutputStampa As valTipoDiStampa
    Private ReadOnly optAll As New MyRadioButton
    Private ReadOnly optSeleziona As New MyRadioButton
    Private ReadOnly tvwCommesse As New MyTreeViewCheck
    Private ReadOnly lblOrdinamento As New MyLabel
    Private ReadOnly cmbOrdinamento As New MyComboBox
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' The form stays hidden while controls are created and placed, and is shown only after
    ''' ConfiguraOggetti has sized and centred it. PosizioneRiga chains each control one row below
    ''' the previous one. The combo shares the label's row.
    ''' </summary>
    Private Sub Stampe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler optAll.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler optSeleziona.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(804) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        With optAll
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 805
            .Checked = True
        End With
        Controls.Add(optAll)

        With optSeleziona
            .PosizioneRiga = optAll.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 806
            .Checked = False
        End With
        Controls.Add(optSeleziona)

        With tvwCommesse
            .PosizioneRiga = optSeleziona.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ImageList = ConfigurazioniSoftware.imlCheck
            .MaxVisibleNodes = 20
            ' The tree starts hidden because optAll is checked by default.
            ' optStampe_CheckedChanged shows it only while optSeleziona is checked.
            .Visible = False
        End With
        Controls.Add(tvwCommesse)

        ' Every job is listed, ordered by description. Each node's Tag keeps the job's Codice,
        ' which btnOK_Click reads back to find the selected jobs.
        For Each O As CommonObj.CommessaClass In GestioneCommesse.Load("Descrizione", False)

            Dim tn As New MyTreeViewNodeCheck
            tn.Tag = O.Codice
            tn.Text = O.Descrizione & " - " & O.Cliente
            tvwCommesse.Nodes.Add(tn)

        Next

        With lblOrdinamento
            .IndiceDescrizione = 807
            .PosizioneRiga = tvwCommesse.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblOrdinamento)

        Dim GL As Generic.List(Of GenericListClass)
        Dim GLC As GenericListClass

        ' Each Key is passed unchanged as the ordering argument to GestioneCommesse.Load in
        ' btnOK_Click. The Descrizione text is only what the user sees.
        GL = New Generic.List(Of GenericListClass)
        GLC = New GenericListClass
        GLC.Key = "Descrizione" : GLC.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(808)
        GL.Add(GLC)

        GLC = New GenericListClass
        GLC.Key = "Cliente, Descrizione" : GLC.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(809)
        GL.Add(GLC)

        GLC = New GenericListClass
        GLC.Key = "Codice" : GLC.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(810)
        GL.Add(GLC)

        With cmbOrdinamento
            .PosizioneRiga = lblOrdinamento.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The combo is sized to its longest localized entry, so every choice fits whatever the
            ' language.
            Dim maxlength As Integer = 0
            For Each TMP As GenericListClass In GL
                If TMP.Descrizione.Length > maxlength Then maxlength = TMP.Descrizione.Length
            Next
            .Definisci_MaxLenght(maxlength)
        End With
        Controls.Add(cmbOrdinamento)

        ' ValueMember is set before DataSource, so SelectedValue returns the Key string. Index 0
        ' makes ordering by description the default.
        With cmbOrdinamento
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"

            .DataSource = GL
            .SelectedIndex = 0
        End With

        With btnOK
            .IndiceDescrizione = 17
        End With
        Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 9
        End With
        Controls.Add(btnAnnulla)

        ConfiguraOggetti()

        Visible = True

    End Sub

    Private Sub Stampe_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter behaves like Tab and moves focus to the next control.
        If e.KeyChar = ControlChars.Cr Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub Stampe_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' The form is disposed as it closes, so an instance cannot be shown again.
        Dispose()

    End Sub

    ''' <summary>
    ''' The standard configuration places controls by row and column first. The combo is then moved
    ''' 10 scaled units right of its label. The right edge is the wider of combo and tree. For
    ''' example, a label ending at 100 with factor 1 puts the combo at 110. Cancel is right-aligned
    ''' to that edge, and OK sits 30 scaled units to its left. The form then gets margins around the
    ''' buttons and is centred.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        Dim LeftMassimo As Integer

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        cmbOrdinamento.Left = lblOrdinamento.Left + lblOrdinamento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        LeftMassimo = cmbOrdinamento.Left + cmbOrdinamento.Width

        If tvwCommesse.Left + tvwCommesse.Width > LeftMassimo Then LeftMassimo = tvwCommesse.Left + tvwCommesse.Width

        btnAnnulla.Top = cmbOrdinamento.Top + cmbOrdinamento.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = LeftMassimo - btnAnnulla.Width

        btnOK.Top = btnAnnulla.Top
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        'altezza e larghezza del form
        Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, and only optSeleziona's state decides the tree's
    ''' visibility.
    ''' </summary>
    Private Sub optStampe_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        tvwCommesse.Visible = optSeleziona.Checked

    End Sub

    ''' <summary>
    ''' Collects the selected codes, defines the report fields and a matching DataTable, then fills
    ''' one row per selected job in the chosen order. Finally it opens the report modally.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)

        Cursor = Cursors.WaitCursor

        Dim GL_IDCommesse As New Generic.List(Of Integer)

        For Each TMP As MyTreeViewNodeCheck In tvwCommesse.Nodes
            ' With optAll every node is taken, whatever its check image. Otherwise only nodes
            ' whose ImageKey is "ON" are taken.
            If optAll.Checked Then GL_IDCommesse.Add(TMP.Tag) : Continue For
            If optSeleziona.Checked AndAlso TMP.ImageKey = "ON" Then GL_IDCommesse.Add(TMP.Tag)
        Next

        Dim CamposToReport As New List(Of clsCampoReport)
        Dim TmpCampo As clsCampoReport

        Dim CampoTmp As clsCampoReport
        Dim CFG As ReportConfig_New

        ' The first field is of table type and carries label 785. The four fixed data fields with
        ' their labels follow it.
        TmpCampo = New clsCampoReport
        TmpCampo.Tipo = TipoCampoReport.Table

        TmpCampo.LabelIndex = 785
        CamposToReport.Add(TmpCampo)

        TmpCampo = New clsCampoReport
        TmpCampo.DataField = "Descrizione" : TmpCampo.LabelIndex = 779 : CamposToReport.Add(TmpCampo)
        TmpCampo = New clsCampoReport
        TmpCampo.DataField = "Cliente" : TmpCampo.LabelIndex = 780 : CamposToReport.Add(TmpCampo)
        TmpCampo = New clsCampoReport
        TmpCampo.DataField = "DataInizio" : TmpCampo.LabelIndex = 782 : CamposToReport.Add(TmpCampo)
        TmpCampo = New clsCampoReport
        TmpCampo.DataField = "DataFine" : TmpCampo.LabelIndex = 783 : CamposToReport.Add(TmpCampo)

        Dim OC As New OrariConfigurazione
        OC.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim dt As New DataTable

        With dt.Columns
            .Add("Codice", GetType(Double))
            .Add("Descrizione", GetType(String))
            .Add("Cliente", GetType(String))
            .Add("DataInizio", GetType(DateTime))
            .Add("DataFine", GetType(DateTime))
            .Add("Note", GetType(String))

            ' Adds one text column and one report field per configured time type, named "O" plus
            ' its code. These fields have no label and are suppressed when empty, so a job without
            ' that time type shows nothing for it.
            For Each TMP As CommonObj.OrarioConfigurazioneClass In OC.Load("", False)
                .Add("O" & TMP.Codice.ToString, GetType(String))

                CampoTmp = New clsCampoReport
                CampoTmp.DataField = "O" & TMP.Codice.ToString
                CampoTmp.SuppressIfNoValue = True
                CamposToReport.Add(CampoTmp)
            Next
        End With

        ' Note is added after the time-type fields, so it comes last in the report's field order.
        CampoTmp = New clsCampoReport
        CampoTmp.DataField = "Note" : CampoTmp.LabelIndex = 784 : CampoTmp.SuppressIfNoValue = True : CamposToReport.Add(CampoTmp)

        Dim O As New Ore
        O.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Jobs are reloaded in the order chosen in the combo, so rows follow that order, not tree
        ' order. Each job is looked up in the selected codes.
        For Each itemCommessa As CommonObj.CommessaClass In GestioneCommesse.Load(cmbOrdinamento.SelectedValue.ToString, False)

            For Each Codice As Integer In GL_IDCommesse
                If Codice = itemCommessa.Codice Then
                    ' The matched code is removed, so later jobs search a shorter list. The Exit
                    ' For right after the removal is required. Without it, the For Each would
                    ' continue over a modified list and throw.
                    GL_IDCommesse.Remove(Codice)

                    Dim MyRowData As DataRow = dt.Rows.Add()
                    MyRowData("Codice") = itemCommessa.Codice
                    MyRowData("Descrizione") = itemCommessa.Descrizione
                    MyRowData("Cliente") = itemCommessa.Cliente
                    MyRowData("DataInizio") = itemCommessa.DataInizio
                    MyRowData("DataFine") = itemCommessa.DataFine
                    MyRowData("Note") = itemCommessa.Note

                    Dim GOC As Generic.List(Of OraClass)
                    ' Hours are loaded for the job's own date range when start and end differ.
                    ' When they are equal, the range runs from the first of January of the current
                    ' year to today. It starts at the job's start date instead if that is earlier.
                    If itemCommessa.DataFine <> itemCommessa.DataInizio Then
                        GOC = O.Load(itemCommessa.DataInizio, itemCommessa.DataFine, True, 0, 0)
                    Else
                        Dim DI As DateTime = New DateTime(Now.Year, 1, 1, New Globalization.GregorianCalendar)
                        If itemCommessa.DataInizio < DI Then DI = itemCommessa.DataInizio
                        GOC = O.Load(DI, Now.Date, True, 0, 0)
                    End If

                    ' Totals for this job's Codice over the loaded hours, with one entry per time
                    ' type in Values.
                    With O.GetTotaliForDipendenteCommessa(GOC, 0, itemCommessa.Codice, New Date, New Date, 0, False)
                        'Giorni
                        For Each TMP As OrariTotaliClass In .Values

                            Dim CurrentOrario As OrarioConfigurazioneClass = OC.GetOrarioConfigura_ByID(TMP.CodiceOrario)
                            ' A time type that defines days shows its day count followed by text
                            ' 318. Otherwise it shows hours and minutes, with whole hours carried
                            ' out of Minuti. For example, Ore 3 and Minuti 135 give 3+2=5, then
                            ' text 317, then 135-120=15. Time types with no days, hours or minutes
                            ' leave the cell empty, and the report suppresses that field.
                            If CurrentOrario.HasGiorniDefinition AndAlso TMP.Giorni > 0 Then
                                MyRowData("O" & TMP.CodiceOrario.ToString) = CurrentOrario.Descrizione & ": " & CStr(TMP.Giorni) & " " & ConfigurazioniSoftware.DescrizioniInLingua(318)
                            ElseIf TMP.Ore > 0 OrElse TMP.Minuti > 0 Then
                                MyRowData("O" & TMP.CodiceOrario.ToString) = CurrentOrario.Descrizione & ": " _
                                        & CStr(CDec(TMP.Ore) + Decimal.Truncate(TMP.Minuti / 60)) & ConfigurazioniSoftware.DescrizioniInLingua(317) _
                                        & CStr(CDec(TMP.Minuti) - (Decimal.Truncate(TMP.Minuti / 60) * 60))
                            End If
                        Next
                    End With

                    Exit For
                End If
            Next
        Next

        dt.TableName = "AnagraficaCommesse"

        ' The report dialog is modal. The table is disposed and the cursor restored only after the
        ' report closes.
        CFG = New ReportConfig_New
        With CFG
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .ReportName = "COMMESSE"
            .CampiReport = CamposToReport
            .PathImages = ConfigurazioniSoftware.PercorsoFilesFoto

            .dtDetails = dt

            .TipoDiStampa = OutputStampa

            .ShowDialog()
            .Dispose()
        End With

        dt.Dispose()

        Cursor = Cursors.Default

    End Sub

End Class
