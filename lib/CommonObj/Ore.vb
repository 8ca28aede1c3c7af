''' <summary>
''' Reads the hour records of Ore.xml, filters them by employee, job and date span, and sums them
''' per schedule type. Load rereads the file on every call and filters through Scelta.
''' GetTotaliForDipendenteCommessa works on a list already loaded and applies Scelta again with its
''' own arguments, so it can narrow a wider Load result.
''' </summary>
Public Class Ore
    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ' 0 = all employees / jobs; bOpzione: passed by the forms, no described use.
    Public Function Load(ByVal Dal As Date, ByVal Al As Date, ByVal bOpzione As Boolean, ByVal CodiceDipendente As Integer, ByVal CodiceCommessa As Integer) As List(Of OraClass)
        Dim Lista = Elenco(LeggiTabella(ConfigurazioniSoftware.PercorsoArchivi & "Ore.xml"), "", Function(r) New OraClass With {
            .Data = CDate(r("Data")), .CodiceDipendente = CInt(r("CodiceDipendente")), .CodiceCommessa = CInt(r("CodiceCommessa")),
            .CodiceOrario = CInt(r("CodiceOrario")), .Giorni = CDbl(r("Giorni")), .Ore = CInt(r("Ore")), .Minuti = CInt(r("Minuti"))})
        ' Records keep file order; with both codes 0 and both dates Nothing, every record is
        ' returned.
        Return Lista.Where(Function(o) Scelta(o, CodiceDipendente, CodiceCommessa, Dal, Al)).ToList
    End Function
    ' Plain sums per CodiceOrario (minutes not carried); nOpzione, bOpzione: passed by the forms, no described use.
    Public Function GetTotaliForDipendenteCommessa(ByVal Lista As List(Of OraClass), ByVal CodiceDipendente As Integer, ByVal CodiceCommessa As Integer,
                                                   ByVal Dal As Date, ByVal Al As Date, ByVal nOpzione As Integer, ByVal bOpzione As Boolean) As Dictionary(Of Integer, OrariTotaliClass)
        Dim Totali As New Dictionary(Of Integer, OrariTotaliClass)
        ' Here the job must match exactly, so CodiceCommessa 0 picks only records stored with job
        ' 0, unlike Load.
        For Each o In Lista.Where(Function(x) x.CodiceCommessa = CodiceCommessa AndAlso Scelta(x, CodiceDipendente, 0, Dal, Al))
            If Not Totali.ContainsKey(o.CodiceOrario) Then Totali.Add(o.CodiceOrario, New OrariTotaliClass With {.CodiceOrario = o.CodiceOrario})
            With Totali(o.CodiceOrario)
                ' Minutes are never folded into hours: 40 and 30 minutes give Minuti 70 with Ore
                ' unchanged.
                .Giorni += o.Giorni : .Ore += o.Ore : .Minuti += o.Minuti
            End With
        Next
        Return Totali
    End Function
    ' 0 and an empty date (Nothing) mean "any".
    Private Function Scelta(ByVal o As OraClass, ByVal CodiceDipendente As Integer, ByVal CodiceCommessa As Integer, ByVal Dal As Date, ByVal Al As Date) As Boolean
        ' Dates compare by day only, so a record at 15:00 on the Al day still counts. Nothing for
        ' a Date is 01/01/0001, so that bound also means no limit.
        Return (CodiceDipendente = 0 OrElse o.CodiceDipendente = CodiceDipendente) AndAlso (CodiceCommessa = 0 OrElse o.CodiceCommessa = CodiceCommessa) AndAlso
            (Dal = Nothing OrElse o.Data.Date >= Dal.Date) AndAlso (Al = Nothing OrElse o.Data.Date <= Al.Date)
    End Function
End Class

Public Class OraClass
    Public Data As Date
    Public CodiceDipendente, CodiceCommessa, CodiceOrario As Integer
    Public Giorni As Double
    Public Ore, Minuti As Integer
End Class

Public Class OrariTotaliClass
    Public CodiceOrario As Integer
    Public Giorni As Double
    Public Ore, Minuti As Integer
End Class
