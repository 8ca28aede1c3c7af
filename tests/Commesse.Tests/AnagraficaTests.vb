' Facts on the job register, each run in its own Banco: archive files are written first, the form
' is opened with Apri, its private controls and fields are reached by name through Campo, and
' toolbar commands and handlers are called by name through Esegui. The saved XML is then read back
' through Archivio and compared. Answers to message boxes are registered before the command that
' would show them.
Imports Configurazioni

''' <summary>
''' The register's jobs, driven through its own toolbar code as the program joins it.
''' </summary>
Public Class AnagraficaTests

    Private Shared Function Testo(ByVal Form As Object, ByVal Nome As String) As String
        Return CType(Banco.Campo(Form, Nome), Control).Text
    End Function

    Private Shared Function Archivio(ByVal b As Banco, ByVal NomeFile As String) As DataTable
        Dim ds As New DataSet
        ' Cartella is joined by plain concatenation, so it has to end with a path separator.
        ds.ReadXml(b.Cartella & NomeFile)
        Return ds.Tables(0)
    End Function

    <Fact>
    Public Sub SalvaNuovaCommessa()
        Using b As New Banco
            Dim f = b.Apri()
            CType(Banco.Campo(f, "txtDescrizione"), Control).Text = "Impianto"
            CType(Banco.Campo(f, "cmbCliente"), Control).Text = "Acme"
            ' Turning on the node at index 1 must be saved as OrariValidi "2".
            CType(Banco.Campo(f, "tvwOrariValidi"), TreeView).Nodes(1).ImageKey = "ON"
            Banco.Esegui(f, "FunzioniToolbar", "SALVA")
            With Archivio(b, "Commesse.xml").Rows(0)
                ' In an empty archive the first job gets code 1, the form shows that code, and the
                ' new client joins the combo's list.
                Assert.Equal(1, CInt(!Codice))
                Assert.Equal("Impianto", !Descrizione)
                Assert.Equal("Acme", !Cliente)
                Assert.Equal("2", !OrariValidi)
            End With
            Assert.Equal("1", Testo(f, "txtCodice"))
            Assert.Contains("Acme", CType(Banco.Campo(f, "cmbCliente"), ComboBox).Items.Cast(Of String))
        End Using
    End Sub

    ''' <summary>
    ''' A new job that is not accepted (here its number would pass the limit) leaves the archive as
    ''' it was, and the next save tries a new job again.
    ''' </summary>
    <Fact>
    Public Sub SalvaNuovaCommessaNonAccettata()
        Using b As New Banco
            b.ScriviCommesse("9999999|Impianto|Acme|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            CType(Banco.Campo(f, "txtDescrizione"), Control).Text = "Scavo"
            ' The answer is queued before SALVA, which shows the message; afterwards the archive
            ' holds only the existing 9999999 and the code box is blank.
            Banco.RispondiMessaggio(DialogResult.OK)
            Banco.Esegui(f, "FunzioniToolbar", "SALVA")
            Assert.Equal({"9999999"}, Archivio(b, "Commesse.xml").Rows.Cast(Of DataRow).Select(Function(r) r!Codice.ToString))
            Assert.Equal("", Testo(f, "txtCodice"))
        End Using
    End Sub

    <Fact>
    Public Sub SalvaModifica()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01", "2|Scavo|Beta|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            ' PRIMO loads job 1 so that SALVA rewrites it; the row count of 2 shows that no job
            ' was added.
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            CType(Banco.Campo(f, "txtDescrizione"), Control).Text = "Impianto elettrico"
            Banco.Esegui(f, "FunzioniToolbar", "SALVA")
            Dim dt = Archivio(b, "Commesse.xml")
            Assert.Equal(2, dt.Rows.Count)
            Assert.Equal("Impianto elettrico", dt.Select("Codice = 1")(0)!Descrizione)
        End Using
    End Sub

    <Fact>
    Public Sub AbbandonaRipristinaIValoriSalvati()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            CType(Banco.Campo(f, "txtDescrizione"), Control).Text = "Altro"
            Banco.Esegui(f, "FunzioniToolbar", "ABBANDONA")
            ' The unsaved text is replaced by the saved Impianto.
            Assert.Equal("Impianto", Testo(f, "txtDescrizione"))
        End Using
    End Sub

    <Fact>
    Public Sub NuovoConModificheChiedeConferma()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            Dim Descrizione = CType(Banco.Campo(f, "txtDescrizione"), Control)
            f.ActiveControl = Descrizione
            Descrizione.Text = "Impianto nuovo"
            ' The edit also goes through the form's KeyPress handler with the description focused,
            ' as typing would; answering No to the question NUOVO asks keeps job 1 and the edited
            ' text.
            Banco.Esegui(f, "Anagrafica_KeyPress", f, New KeyPressEventArgs("o"c))
            Dim Chiesto As Boolean
            Banco.Rispondi("MessageBoxForm", Sub(m)
                                                 Chiesto = True
                                                 m.DialogResult = DialogResult.No
                                             End Sub)
            Banco.Esegui(f, "FunzioniToolbar", "NUOVO")
            Assert.True(Chiesto)
            Assert.Equal("1", Testo(f, "txtCodice"))
            Assert.Equal("Impianto nuovo", Descrizione.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EliminaCommessaEAllegati()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01", "2|Scavo|Beta|2026-01-01|2026-01-01")
            b.Scrivi("CommesseAllegati.xml", "<Allegati><Allegato><Commessa>1</Commessa><Descrizione>a</Descrizione><FileName>a.jpg</FileName></Allegato>" &
                     "<Allegato><Commessa>2</Commessa><Descrizione>b</Descrizione><FileName>b.jpg</FileName></Allegato></Allegati>")
            Dim f = b.Apri()
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            Banco.RispondiMessaggio(DialogResult.Yes)
            Banco.Esegui(f, "FunzioniToolbar", "ELIMINA")
            ' One attachment per job: deleting job 1 must drop its attachment and keep job 2's.
            ' The form is then emptied, and PRIMO finds job 2 as the first.
            Assert.Equal({"2"}, Archivio(b, "Commesse.xml").Rows.Cast(Of DataRow).Select(Function(r) r!Codice.ToString))
            Assert.Equal({"2"}, Archivio(b, "CommesseAllegati.xml").Rows.Cast(Of DataRow).Select(Function(r) r!Commessa.ToString))
            Assert.Equal("", Testo(f, "txtCodice"))
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            Assert.Equal("2", Testo(f, "txtCodice"))
        End Using
    End Sub

    <Fact>
    Public Sub NavigaTraLeCommesse()
        Using b As New Banco
            b.ScriviCommesse("1|A|X|2026-01-01|2026-01-01", "2|B|X|2026-01-01|2026-01-01", "3|C|X|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            Dim Visti As New List(Of String)
            For Each Comando In {"PRIMO", "SUCCESSIVO", "ULTIMO", "PRECEDENTE", "PRECEDENTE", "PRECEDENTE"}
                Banco.Esegui(f, "FunzioniToolbar", Comando)
                Visti.Add(Testo(f, "txtDescrizione"))
            Next
            ' ULTIMO jumps from B to C, and PRECEDENTE on the first job stays there, so A shows
            ' twice at the end.
            Assert.Equal({"A", "B", "C", "B", "A", "A"}, Visti)
        End Using
    End Sub

    ''' <summary>
    ''' The shown job's hours per schedule, minutes carried into hours, between its dates; with
    ''' equal dates from 1 January of this year to today.
    ''' </summary>
    <Fact>
    Public Sub TotaliDellaCommessaMostrata()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-03-01|2026-03-31", $"2|Scavo|Beta|{Now.Year}-01-01|{Now.Year}-01-01")
            b.ScriviOre("2026-03-10|1|1|1|0|3|90", "2026-03-11|2|1|1|0|1|45", "2026-03-12|2|1|2|1.5|0|0", "2026-04-01|1|1|1|0|9|0",
                        "2026-03-10|1|3|1|0|7|0", $"{Now.Year}-01-01|1|2|1|0|2|0", $"{Now.Year - 1}-12-31|1|2|1|0|4|0")
            Dim f = b.Apri()
            Dim Totali = Function() CType(Banco.Campo(f, "dtTotali"), DataTable).Rows(0)
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            ' For job 1 (1 to 31 March), the rows whose third field is 1 give 3 h 90 min and 1 h
            ' 45 min, i.e. 4 h 135 min, carried to 6 h 15 min. The April row falls after its end,
            ' the row with third field 3 belongs to another job, and the 1.5 of the schedule-2 row
            ' lands in Giorni_2. Job 2, with equal dates, counts the 2 h on 1 January of this year
            ' but not the 4 h of the 31 December before.
            Assert.Equal({"6", "15", "1.5"}, {Totali()!Ore_1.ToString, Totali()!Minuti_1.ToString, Totali()!Giorni_2.ToString})
            Banco.Esegui(f, "FunzioniToolbar", "SUCCESSIVO")
            Assert.Equal({"2", "0"}, {Totali()!Ore_1.ToString, Totali()!Minuti_1.ToString})
        End Using
    End Sub
End Class
