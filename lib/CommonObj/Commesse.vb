''' <summary>
''' Keeps the job archive as a DataTable read once from Commesse.xml under PercorsoArchivi, hands it
''' out as sorted CommessaClass lists, editable rows, client names and the next free code, and
''' writes it back with its schema on SaveTable. Attachments live in CommesseAllegati.xml, which is
''' reread on every call and rewritten whole by SaveAllegati, with each row tied to a job by its
''' Commessa column. ConfigurazioniSoftware must be set before any call, since both paths build on
''' it. GetClienti, GetFreeNumber and GetCommessaRow see only what Load has read.
''' </summary>
Public Class Commesse
    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public dtArchivio As New DataTable
    Public ReadOnly Property FileArchivio As String
        Get
            Return ConfigurazioniSoftware.PercorsoArchivi & "Commesse.xml"
        End Get
    End Property
    Private ReadOnly Property FileAllegati As String
        Get
            Return ConfigurazioniSoftware.PercorsoArchivi & "CommesseAllegati.xml"
        End Get
    End Property
    ' bOpzione: passed by the forms, no described use.
    Public Function Load(ByVal Ordinamento As String, ByVal bOpzione As Boolean) As List(Of CommessaClass)
        ' Read once: the forms keep rows of dtArchivio across calls.
        If dtArchivio.Columns.Count = 0 Then dtArchivio = LeggiTabella(FileArchivio)
        ' Every row needs DataInizio and DataFine: CDate of an empty (DBNull) cell throws
        ' InvalidCastException, and the whole list fails.
        Return Elenco(dtArchivio, Ordinamento, Function(r) New CommessaClass With {
            .Codice = CInt(r("Codice")), .Descrizione = r("Descrizione").ToString, .Cliente = r("Cliente").ToString,
            .Note = r("Note").ToString, .DataInizio = CDate(r("DataInizio")), .DataFine = CDate(r("DataFine"))})
    End Function
    ' bOpzione: passed by the forms, no described use.
    Public Function GetClienti(ByVal bOpzione As Boolean) As List(Of String)
        ' Empty names are dropped and repeats kept once, in table order rather than Load's sort.
        Return dtArchivio.Rows.Cast(Of DataRow).Select(Function(r) r("Cliente").ToString).Where(Function(s) s <> "").Distinct.ToList
    End Function
    Public Function GetFreeNumber() As Integer
        ' Highest code plus one, not the first gap: codes 1, 2 and 5 give 6. An empty or unloaded
        ' table gives 0 + 1 = 1 through DefaultIfEmpty.
        Return dtArchivio.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Codice"))).DefaultIfEmpty.Max + 1
    End Function
    Public Sub SaveTable()
        ' Writing the schema with the data lets the next read rebuild the columns with their
        ' types.
        dtArchivio.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
    End Sub
    Public Function GetCommessaRow(ByVal Codice As Integer) As DataRow
        ' Nothing when no row has the code; the row is dtArchivio's own, so edits to it reach the
        ' file at the next SaveTable.
        Return Righe(dtArchivio, "Codice", Codice).FirstOrDefault
    End Function
    Public Function LoadAllegati(ByVal Codice As Integer) As List(Of AllegatoCommessaClass)
        Return Righe(LeggiTabella(FileAllegati), "Commessa", Codice).Select(Function(r) New AllegatoCommessaClass With {
            .Descrizione = r("Descrizione").ToString, .FileName = r("FileName").ToString}).ToList
    End Function
    ' Replaces the attachments of the job Codice.
    Public Sub SaveAllegati(ByVal Codice As Integer, ByVal Lista As List(Of AllegatoCommessaClass))
        Dim dt = LeggiTabella(FileAllegati)
        ' On a first save there is no file and so no columns. Commessa is typed Integer here so
        ' that Righe's CInt and the written schema agree.
        If dt.Columns.Count = 0 Then
            dt.TableName = "CommesseAllegati"
            dt.Columns.Add("Commessa", GetType(Integer))
            dt.Columns.Add("Descrizione")
            dt.Columns.Add("FileName")
        End If
        ' Righe returns a separate list, so removing rows while looping over it does not disturb
        ' dt.Rows.
        For Each r In Righe(dt, "Commessa", Codice) : dt.Rows.Remove(r) : Next
        For Each a In Lista
            With dt.Rows.Add()
                !Commessa = Codice : !Descrizione = a.Descrizione : !FileName = a.FileName
            End With
        Next
        ' The whole file is rewritten; the other jobs' rows go back as they were read.
        dt.WriteXml(FileAllegati, XmlWriteMode.WriteSchema)
    End Sub
    Public Sub DeleteAllegati(ByVal Codice As Integer)
        ' An empty list removes only this job's rows.
        SaveAllegati(Codice, New List(Of AllegatoCommessaClass))
    End Sub
End Class

Public Class CommessaClass
    Public Property Codice As Integer
    Public Property Descrizione As String
    Public Property Cliente As String
    Public Property Note As String
    Public Property DataInizio As Date
    Public Property DataFine As Date
End Class

Public Class AllegatoCommessaClass
    Public Descrizione As String = ""
    Public FileName As String = ""
End Class
