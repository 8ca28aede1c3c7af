Namespace My
    ''' <summary>
    ''' The start: builds the one ConfigurazioniSoftware from My.Settings and opens the register with
    ''' it; the argument /ricerca (the suite menu's search entry) opens it on the search dialog.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Dim Configurazione As New Configurazioni.ConfigurazioniSoftware
            With Configurazione
                .PercorsoArchivi = Cartella(My.Settings.PercorsoArchivi)
                .PercorsoFilesAllegati = Cartella(My.Settings.PercorsoFilesAllegati)
                .PercorsoFilesFoto = Cartella(My.Settings.PercorsoFilesFoto)
                .CurrentOptions.LinguaUtente = My.Settings.LinguaUtente
                .CurrentOptions.FileSfondo = My.Settings.FileSfondo
            End With
            MainForm = New Anagrafica With {.ConfigurazioniSoftware = Configurazione, .RicercaDaMenu = CommandLineArgs.Contains("/ricerca")}
        End Sub

        ''' <summary>
        ''' A folder of the settings, taken from the program's folder when relative, and created
        ''' when missing.
        ''' </summary>
        Private Shared Function Cartella(ByVal Percorso As String) As String
            Cartella = IO.Path.Combine(Windows.Forms.Application.StartupPath, Percorso)
            IO.Directory.CreateDirectory(Cartella)
        End Function
    End Class
End Namespace
