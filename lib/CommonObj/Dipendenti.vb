''' <summary>
''' Rereads Dipendenti.xml on every Load and returns the employees in the given sort order, each
''' with Codice and a display name of surname, a space, then name.
''' </summary>
Public Class Dipendenti
    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Function Load(ByVal Ordinamento As String) As List(Of DipendenteClass)
        Return Elenco(LeggiTabella(ConfigurazioniSoftware.PercorsoArchivi & "Dipendenti.xml"), Ordinamento, Function(r) New DipendenteClass With {
            .Codice = CInt(r("Codice")), .NomeCompleto = r("Cognome").ToString & " " & r("Nome").ToString})
    End Function
End Class

Public Class DipendenteClass
    Public Codice As Integer
    Public NomeCompleto As String
End Class
