''' <summary>
''' One report line: its column, label, and whether it is the title or dropped when empty.
''' </summary>
Public Class clsCampoReport

    Public Enum TipoCampoReport
        Campo
        Table
    End Enum

    Public Tipo As TipoCampoReport
    Public LabelIndex As Integer
    Public DataField As String
    Public SuppressIfNoValue As Boolean

End Class
