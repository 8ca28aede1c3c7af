''' <summary>
''' File helpers of the suite, reached by the forms through GestioneFiles.File.
''' </summary>
Public Class GestioneFiles
    Public ReadOnly File As New FunzioniFile

    Public Class FunzioniFile
        Public Function TestaEsistenza(ByVal NomeFile As String) As Boolean
            Return IO.File.Exists(NomeFile)
        End Function
        ''' <summary>
        ''' Replaces with "_" every character that a file name may not hold on any system.
        ''' </summary>
        Public Function GetValidName(ByVal Nome As String) As String
            For Each Carattere As Char In "\/:*?""<>|"
                Nome = Nome.Replace(Carattere, "_"c)
            Next
            Return Nome.Trim
        End Function
    End Class
End Class
