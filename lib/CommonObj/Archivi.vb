' Reading of the XML archives, shared by the archive classes.
Friend Module Archivi
    ' A missing file reads as empty; through a DataSet a file without schema loads too.
    Friend Function LeggiTabella(ByVal File As String) As DataTable
        Dim ds As New DataSet
        If IO.File.Exists(File) Then ds.ReadXml(File)
        Return If(ds.Tables.Count > 0, ds.Tables(0), New DataTable)
    End Function
    ' Rows in the order of a DataView sort expression ("" = archive order), converted.
    Friend Function Elenco(Of T)(ByVal dt As DataTable, ByVal Ordinamento As String, ByVal Converti As Func(Of DataRowView, T)) As List(Of T)
        Return New DataView(dt, "", Ordinamento, DataViewRowState.CurrentRows).Cast(Of DataRowView).Select(Converti).ToList
    End Function
    Friend Function Righe(ByVal dt As DataTable, ByVal Campo As String, ByVal Codice As Integer) As List(Of DataRow)
        Return dt.Rows.Cast(Of DataRow).Where(Function(r) CInt(r(Campo)) = Codice).ToList
    End Function
End Module

Public Class GenericListClass
    Public Property Key As String
    Public Property Descrizione As String
End Class
