' Drives the modal dialogs that the register opens from its toolbar: the job search, the
' attachments and, from within them, the scanner. Since each dialog blocks the call that opened
' it, its answer is queued with Banco.Rispondi before the toolbar command runs. The answer fills
' the dialog's controls and closes it through its own buttons, and the test then checks what the
' register shows or saved. Nested dialogs queue their answer inside the outer dialog's answer,
' just before the click that opens them.
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' The dialogs that the register opens: the job search and the attachments, with the scanner.
''' </summary>
Public Class DialoghiTests

    <Fact>
    Public Sub TrovaMostraLaCommessaScelta()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01", "2|Scavo|D'Amico|2026-01-01|2026-01-01", "3|Tetto|Beta|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            Dim Trovate As Integer
            ' Queued before TROVA, which does not return until the search dialog closes.
            Banco.Rispondi("Commesse", Sub(r)
                                           ' A lowercase text with an apostrophe must still match
                                           ' "D'Amico", and only that job.
                                           CType(Banco.Campo(r, "txtTrova"), Control).Text = "d'am"
                                           Trovate = CType(Banco.Campo(r, "dvRicerca"), DataView).Count
                                           CType(Banco.Campo(r, "btnOK"), Button).PerformClick()
                                       End Sub)
            Banco.Esegui(f, "FunzioniToolbar", "TROVA")
            Assert.Equal(1, Trovate)
            Assert.Equal("Scavo", CType(Banco.Campo(f, "txtDescrizione"), Control).Text)
            ' PRECEDENTE from job 2 reaches job 1, so the chosen job has become the register's
            ' current position, not just its displayed fields.
            Banco.Esegui(f, "FunzioniToolbar", "PRECEDENTE")
            Assert.Equal("Impianto", CType(Banco.Campo(f, "txtDescrizione"), Control).Text)
        End Using
    End Sub

    <Fact>
    Public Sub AvvioInRicercaAnnullataChiude()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01")
            ' Cancelling the search that starts the form must close it, so Apri returns an already
            ' disposed form.
            Banco.Rispondi("Commesse", Sub(r) CType(Banco.Campo(r, "btnAnnulla"), Button).PerformClick())
            Assert.True(b.Apri(RicercaDaMenu:=True).IsDisposed)
        End Using
    End Sub

    ''' <summary>
    ''' A row typed into the attachments grid and scanned gets the scanned page as its file; a row
    ''' removed by its delete button is gone; the list is saved with the job and comes back with it.
    ''' </summary>
    <Fact>
    Public Sub AllegatiScansioneEliminaRigaESalva()
        Using b As New Banco
            b.ScriviCommesse("1|Impianto|Acme|2026-01-01|2026-01-01")
            Dim f = b.Apri()
            ' Job 1 is loaded first so the attachments belong to it.
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            Banco.Rispondi("Allegati", Sub(a)
                                           Dim Griglia = CType(Banco.Campo(a, "gridAllegati"), C1TrueDBGrid)
                                           Dim Descrizione = CType(Banco.Campo(a, "gridAllegati_colDescrizione"), C1DataColumn)
                                           ' Calls the grid's button handler directly with the
                                           ' display column of the named column, as a click on
                                           ' that cell's button would.
                                           Dim Premi = Sub(Colonna As String) Banco.Esegui(a, "gridAllegati_ButtonClick", Griglia,
                                               New ColEventArgs With {.Column = Griglia.Splits(0).DisplayColumns(CType(Banco.Campo(a, Colonna), C1DataColumn))})
                                           Griglia.Row = 0
                                           Descrizione.Text = "Preventivo"
                                           ' The scanner opens modally from the grid button below,
                                           ' so its answer is queued here. It puts a page in
                                           ' picPagina before OK.
                                           Banco.Rispondi("Scan", Sub(s)
                                                                      CType(Banco.Campo(s, "picPagina"), PictureBox).Image = New Bitmap(20, 20)
                                                                      Banco.Esegui(s, "btnOK_Click", s, EventArgs.Empty)
                                                                  End Sub)
                                           Premi("gridAllegati_colFileScan")
                                           Griglia.Row = 1
                                           Descrizione.Text = "Da togliere"
                                           ' The delete button on row 1 must remove that row,
                                           ' leaving only the scanned one.
                                           Premi("gridAllegati_colDeleteRow")
                                           CType(Banco.Campo(a, "btnOK"), Button).PerformClick()
                                       End Sub)
            Banco.Esegui(f, "FunzioniToolbar", "ALLEGATI")
            ' Saving, then NUOVO and PRIMO, reloads job 1 from the archive, so AllegatiList shows
            ' what was stored rather than what was typed.
            Banco.Esegui(f, "FunzioniToolbar", "SALVA")
            Banco.Esegui(f, "FunzioniToolbar", "NUOVO")
            Banco.Esegui(f, "FunzioniToolbar", "PRIMO")
            Dim Allegati = CType(Banco.Campo(f, "AllegatiList"), List(Of CommonObj.AllegatoCommessaClass))
            ' The file name joins the job's description and the attachment's description with " -
            ' ", plus ".jpg".
            Assert.Equal({"Preventivo|Impianto - Preventivo.jpg"}, Allegati.Select(Function(x) x.Descrizione & "|" & x.FileName))
            ' Banco points the attachments folder at Cartella, so the scanned file lands there.
            Assert.True(IO.File.Exists(b.Cartella & "Impianto - Preventivo.jpg"))
        End Using
    End Sub
End Class
