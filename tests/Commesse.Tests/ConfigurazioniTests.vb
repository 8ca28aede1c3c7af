' Opens the register form through Banco in three tests. The first checks its layout in English.
' The second carries every field from the controls into a DataRow and back, through CreateTable,
' SalvataggioDati, AzzeraForm and RiempiForm. The third checks that a code that cannot be stored
' is refused with a message. Controls are private members, so they are reached by name through
' Banco.Campo.
Imports Configurazioni

''' <summary>
''' Layout and data binding of the register's own controls.
''' </summary>
Public Class ConfigurazioniTests

    <Fact>
    Public Sub LayoutSenzaSovrapposizioniNellaLinguaScelta()
        Using b As New Banco
            ' Set before Apri so the form is built with English captions.
            b.Configurazione.CurrentOptions.LinguaUtente = "ENGLISH"
            Dim f = b.Apri()
            Dim Ctl = Function(Nome As String) CType(Banco.Campo(f, Nome), Control)
            Assert.Equal("Code", Ctl("lblCodice").Text)
            ' The toolbar is left out because it is the line every other visible control must sit
            ' below without overlapping another.
            Dim Visibili = f.Controls.Cast(Of Control).Where(Function(c) c.Visible AndAlso TypeOf c IsNot ToolBar).ToList
            For Each c In Visibili
                Assert.True(c.Top >= Ctl("tlbStandard").Bottom, c.Name)
                Assert.DoesNotContain(Visibili, Function(d) d IsNot c AndAlso d.Bounds.IntersectsWith(c.Bounds))
            Next
            Dim Etichette = {"lblCodice", "lblDescrizione", "lblCliente", "lblOrariValidi", "lblDataInizio", "lblNote"}
            ' A single distinct Left means every label shares one left edge.
            Assert.Single(Etichette.Select(Function(n) Ctl(n).Left).Distinct)
            ' The fields start right of the widest label, so longer captions cannot run into them.
            Assert.True(Ctl("txtCodice").Left > Etichette.Max(Function(n) Ctl(n).Right))
            Assert.Equal(Ctl("txtCodice").Left, Ctl("txtNote").Left)
            Assert.Equal(Ctl("txtDescrizione").Height * 5, Ctl("txtNote").Height)
            Assert.True(Ctl("btnAnnulla").Top > Ctl("txtNote").Bottom)
        End Using
    End Sub

    <Fact>
    Public Sub RiempiSalvaAzzeraTuttiICampi()
        Using b As New Banco
            Dim f = b.Apri()
            Dim Ctl = Function(Nome As String) Banco.Campo(f, Nome)
            CType(Ctl("txtCodice"), Control).Text = "7"
            CType(Ctl("txtDescrizione"), Control).Text = "Impianto"
            CType(Ctl("cmbCliente"), Control).Text = "Acme"
            CType(Ctl("txtNote"), Control).Text = "Nota"
            CType(Ctl("txtDataInizio"), MyDateBox).Value = #3/1/2026#
            CType(Ctl("txtDataFine"), MyDateBox).Value = #3/31/2026#
            ' An ImageKey of "ON" marks a node as checked: every schedule here, and only the
            ' second employee.
            For Each Nodo As TreeNode In CType(Ctl("tvwOrariValidi"), TreeView).Nodes
                Nodo.ImageKey = "ON"
            Next
            CType(Ctl("tvwDipendentiValidi"), TreeView).Nodes(1).ImageKey = "ON"
            ' CreateTable builds a table shaped on the form, and the added row starts with every
            ' field empty.
            Dim Tabella = b.Configurazione.CreateTable(f)
            Dim Riga = Tabella.Rows.Add()
            Assert.True(b.Configurazione.SalvataggioDati(f, Riga))
            ' Checked schedules are saved as codes joined by ";" ("1;2"), and the single employee
            ' as "2". Dates are formatted with the invariant culture, so the expected text does
            ' not depend on the machine.
            Assert.Equal({"7", "Impianto", "Acme", "1;2", "2", "03/01/2026", "03/31/2026", "Nota"},
                         Riga.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), v.ToString)))
            ' Clearing must empty the texts and turn every tree node back to "OFF".
            b.Configurazione.AzzeraForm(f)
            Assert.Equal("", CType(Ctl("txtDescrizione"), Control).Text)
            Assert.All(CType(Ctl("tvwOrariValidi"), TreeView).Nodes.Cast(Of TreeNode), Sub(n) Assert.Equal("OFF", n.ImageKey))
            ' Filling from the saved row and saving into a second row must give identical values,
            ' so saving and filling undo each other.
            b.Configurazione.RiempiForm(f, Riga)
            Dim Copia = Tabella.Rows.Add()
            b.Configurazione.SalvataggioDati(f, Copia)
            Assert.Equal(Riga.ItemArray, Copia.ItemArray)
        End Using
    End Sub

    ''' <summary>
    ''' A number outside its limits, or no number at all, is not stored: the user is told and the
    ''' row keeps its value.
    ''' </summary>
    <Fact>
    Public Sub ValoreNonMemorizzabile()
        Using b As New Banco
            Dim f = b.Apri()
            Dim Riga = b.Configurazione.CreateTable(f).Rows.Add()
            ' One value is above the field's limit and the other is not a number at all.
            For Each Valore In {"10000000", "abc"}
                CType(Banco.Campo(f, "txtCodice"), Control).Text = Valore
                Dim Detto As Boolean
                ' Saving shows a modal message that would block this thread, so the answer is
                ' queued first and given by Banco's timer.
                Banco.Rispondi("MessageBoxForm", Sub(m)
                                                     Detto = True
                                                     m.DialogResult = DialogResult.OK
                                                 End Sub)
                Assert.False(b.Configurazione.SalvataggioDati(f, Riga))
                Assert.True(Detto)
                ' The rejected value leaves the row's Codice as DBNull.
                Assert.True(IsDBNull(Riga!Codice))
            Next
        End Using
    End Sub
End Class
