Imports Reports

Public Class StampeTests
    ''' <summary>
    ''' Stampe's OK hands the report the checked jobs in the chosen order, each with its schedule
    ''' lines; empty fields are left out. The report is read before anything reaches a printer.
    ''' </summary>
    <Fact>
    Public Sub AnteprimaDelleCommesseScelte()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Beta|2026-01-01|2026-12-31", "2|Tetto|Acme|2026-01-01|2026-12-31", "3|Scavo|Acme|2026-01-01|2026-12-31")
            b.ScriviOre("2026-03-10|1|2|1|0|3|135", "2026-03-11|1|3|2|1.5|0|0", "2026-03-11|1|1|1|0|8|0")
            Dim f = b.Apri()
            Dim Righe As List(Of String) = Nothing
            ' Without a printer Mono's preview says so in a message box.
            Banco.RispondiMessaggio(DialogResult.OK)
            Banco.Rispondi("ReportConfig_New", Sub(r)
                                                   Righe = CType(r, ReportConfig_New).RigheReport
                                                   r.Close()
                                               End Sub)
            Dim s As New Stampe With {.ConfigurazioniSoftware = b.Configurazione, .GestioneCommesse = CType(Banco.Campo(f, "GestioneCommesse"), CommonObj.Commesse),
                                      .OutputStampa = ReportConfig_New.valTipoDiStampa.Anteprima}
            s.Show()
            CType(Banco.Campo(s, "optSeleziona"), RadioButton).Checked = True
            For Each Nodo As TreeNode In CType(Banco.Campo(s, "tvwCommesse"), TreeView).Nodes
                If Nodo.Text <> "Impianto - Beta" Then Nodo.ImageKey = "ON"
            Next
            CType(Banco.Campo(s, "cmbOrdinamento"), ComboBox).SelectedIndex = 1
            Banco.Esegui(s, "btnOK_Click", s, EventArgs.Empty)
            Dim Inizio = "Data inizio" & vbTab & New Date(2026, 1, 1).ToShortDateString, Fine = "Data fine" & vbTab & New Date(2026, 12, 31).ToShortDateString
            Assert.Equal({"Elenco commesse",
                          "Descrizione" & vbTab & "Scavo", "Cliente" & vbTab & "Acme", Inizio, Fine, vbTab & "Ferie: 1.5 giorni", "",
                          "Descrizione" & vbTab & "Tetto", "Cliente" & vbTab & "Acme", Inizio, Fine, vbTab & "Ordinario: 5h 15", ""}, Righe)
        End Using
    End Sub
End Class
