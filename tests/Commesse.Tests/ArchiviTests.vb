' Checks how jobs, employees and hours load from archive files that Banco writes into a fresh
' temporary folder, which the Using block deletes at the end. Missing files must give empty lists
' and a first free number of 1. A sort string must order the jobs, and the free number must follow
' the highest code. Hour totals must sum only the records of the given job, narrowed further by
' employee and dates.
Imports CommonObj

''' <summary>
''' The archive rules that the register's jobs rest on.
''' </summary>
Public Class ArchiviTests

    <Fact>
    Public Sub ArchiviMancantiSonoVuoti()
        Using b As New Banco
            ' Banco's constructor writes Dipendenti.xml, so it is deleted here to leave every
            ' archive this test reads missing.
            IO.File.Delete(b.Cartella & "Dipendenti.xml")
            Dim Archivio As New CommonObj.Commesse With {.ConfigurazioniSoftware = b.Configurazione}
            Assert.Empty(Archivio.Load("", False))
            Assert.Equal(1, Archivio.GetFreeNumber)
            Assert.Empty(Archivio.LoadAllegati(1))
            Assert.Empty(New Dipendenti With {.ConfigurazioniSoftware = b.Configurazione}.Load(""))
            Assert.Empty(New Ore With {.ConfigurazioniSoftware = b.Configurazione}.Load(#1/1/2026#, #12/31/2026#, True, 0, 0))
        End Using
    End Sub

    <Fact>
    Public Sub NumeroLiberoEOrdinamenti()
        Using b As New Banco
            b.ScriviCommesse("5|Tetto|Beta|2026-01-01|2026-01-01", "2|Scavo|Acme|2026-01-01|2026-01-01", "3|Impianto|Beta|2026-01-01|2026-01-01")
            Dim Archivio As New CommonObj.Commesse With {.ConfigurazioniSoftware = b.Configurazione}
            Dim Codici = Function(Ordinamento As String) String.Join(",", Archivio.Load(Ordinamento, False).Select(Function(c) c.Codice))
            ' An empty ordering keeps the file's order.
            Assert.Equal("5,2,3", Codici(""))
            ' By Descrizione: Impianto (3), Scavo (2), Tetto (5).
            Assert.Equal("3,2,5", Codici("Descrizione"))
            ' Cliente first, then Descrizione: Acme's Scavo (2), then Beta's Impianto (3) and
            ' Tetto (5).
            Assert.Equal("2,3,5", Codici("Cliente, Descrizione"))
            ' One past the highest code (5 + 1), even though 1 and 4 are unused.
            Assert.Equal(6, Archivio.GetFreeNumber)
        End Using
    End Sub

    ''' <summary>
    ''' Totals sum the given records of the job, and of the employee and dates when given.
    ''' </summary>
    <Fact>
    Public Sub TotaliFiltratiPerCommessaDipendenteEDate()
        Using b As New Banco
            b.ScriviOre("2026-03-10|1|1|1|0|3|90", "2026-03-20|2|1|1|0|1|45", "2026-03-20|1|2|1|0|7|0", "2026-04-01|1|1|1|0|9|0")
            Dim Ore As New Ore With {.ConfigurazioniSoftware = b.Configurazione}
            Dim Lista = Ore.Load(#1/1/2026#, #12/31/2026#, True, 0, 0)
            Dim Totale = Function(Dipendente As Integer, Dal As Date, Al As Date)
                             ' Hours and minutes are joined as raw sums, so minutes are not folded
                             ' into hours.
                             With Ore.GetTotaliForDipendenteCommessa(Lista, Dipendente, 1, Dal, Al, 0, False)(1)
                                 Return .Ore & ":" & .Minuti
                             End With
                         End Function
            ' Job 1 with no employee or dates: records 1, 2 and 4 give 3+1+9 = 13 hours and
            ' 90+45+0 = 135 minutes.
            Assert.Equal("13:135", Totale(0, Nothing, Nothing))
            ' Employee 1 only: records 1 and 4, 3+9 = 12 hours and 90 minutes.
            Assert.Equal("12:90", Totale(1, Nothing, Nothing))
            ' March only drops the April record: 3+1 = 4 hours and 90+45 = 135 minutes.
            Assert.Equal("4:135", Totale(0, #3/1/2026#, #3/31/2026#))
            ' Three records fall between 15 March and 30 April, and the last argument narrows them
            ' to two.
            Assert.Equal(2, Ore.Load(#3/15/2026#, #4/30/2026#, True, 0, 1).Count)
        End Using
    End Sub
End Class
