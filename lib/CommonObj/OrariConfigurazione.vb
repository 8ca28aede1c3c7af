''' <summary>
''' Reads OrariConfigurazione.xml on each Load into a sorted list and refills OrariConfigura_List
''' with the same objects, so GetOrarioConfigura_ByID answers only after a Load. The dictionary is
''' keyed by Double while Codice is Integer, and an integer code widens to the same key.
''' </summary>
Public Class OrariConfigurazione
    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ' Filled by Load, keyed by Codice.
    Public ReadOnly OrariConfigura_List As New Dictionary(Of Double, OrarioConfigurazioneClass)
    ' bOpzione: passed by the forms, no described use.
    Public Function Load(ByVal Ordinamento As String, ByVal bOpzione As Boolean) As List(Of OrarioConfigurazioneClass)
        Dim Lista = Elenco(LeggiTabella(ConfigurazioniSoftware.PercorsoArchivi & "OrariConfigurazione.xml"), Ordinamento, Function(r) New OrarioConfigurazioneClass With {
            .Codice = CInt(r("Codice")), .Descrizione = r("Descrizione").ToString, .HasGiorniDefinition = CBool(r("Giorni")),
            .ColoreTesto = r("ColoreTesto").ToString, .ColoreSfondo = r("ColoreSfondo").ToString})
        OrariConfigura_List.Clear()
        ' Assigning through the indexer lets a repeated Codice overwrite the earlier entry instead
        ' of throwing.
        For Each o In Lista : OrariConfigura_List(o.Codice) = o : Next
        Return Lista
    End Function
    Public Function GetOrarioConfigura_ByID(ByVal Codice As Double) As OrarioConfigurazioneClass
        ' A code absent from the last Load throws KeyNotFoundException.
        Return OrariConfigura_List(Codice)
    End Function
End Class

Public Class OrarioConfigurazioneClass
    Public Codice As Integer
    Public Descrizione As String
    Public HasGiorniDefinition As Boolean
    Public ColoreTesto As String   ' ARGB integer as text
    Public ColoreSfondo As String
End Class
