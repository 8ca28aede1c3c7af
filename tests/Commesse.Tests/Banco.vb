Imports System.Reflection
Imports Configurazioni

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A bench for one test: archives in a folder of its own, the configuration on it, the register
''' shown as the start shows it, and the means to reach the forms' members and answer their dialogs.
''' </summary>
Friend Class Banco
    Implements IDisposable
    Public ReadOnly Cartella As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName) & "/"
    Public ReadOnly Configurazione As New ConfigurazioniSoftware

    Public Sub New()
        IO.Directory.CreateDirectory(Cartella)
        With Configurazione
            .PercorsoArchivi = Cartella
            .PercorsoFilesAllegati = Cartella
            .PercorsoFilesFoto = Cartella
        End With
        Scrivi("OrariConfigurazione.xml", "<OrariConfigurazione>" &
               "<Orario><Codice>1</Codice><Descrizione>Ordinario</Descrizione><Giorni>false</Giorni><ColoreTesto>-16777216</ColoreTesto><ColoreSfondo>-256</ColoreSfondo></Orario>" &
               "<Orario><Codice>2</Codice><Descrizione>Ferie</Descrizione><Giorni>true</Giorni><ColoreTesto>-1</ColoreTesto><ColoreSfondo>-16744448</ColoreSfondo></Orario>" &
               "</OrariConfigurazione>")
        Scrivi("Dipendenti.xml", "<Dipendenti><Dipendente><Codice>1</Codice><Cognome>Rossi</Cognome><Nome>Mario</Nome></Dipendente>" &
               "<Dipendente><Codice>2</Codice><Cognome>Bianchi</Cognome><Nome>Anna</Nome></Dipendente></Dipendenti>")
    End Sub

    Public Sub Scrivi(ByVal NomeFile As String, ByVal Xml As String)
        IO.File.WriteAllText(Cartella & NomeFile, Xml)
    End Sub

    ''' <summary>
    ''' Jobs written by hand, as "Codice|Descrizione|Cliente|DataInizio|DataFine" lines.
    ''' </summary>
    Public Sub ScriviCommesse(ParamArray Commesse() As String)
        Scrivi("Commesse.xml", "<Archivio>" & String.Concat(From c In Commesse Let v = c.Split("|"c) Select
               $"<Commessa><Codice>{v(0)}</Codice><Descrizione>{v(1)}</Descrizione><Cliente>{v(2)}</Cliente><OrariValidi /><DipendentiValidi />" &
               $"<DataInizio>{v(3)}</DataInizio><DataFine>{v(4)}</DataFine><Note /></Commessa>") & "</Archivio>")
    End Sub

    ''' <summary>
    ''' Hours written by hand, as "Data|CodiceDipendente|CodiceCommessa|CodiceOrario|Giorni|Ore|Minuti" lines.
    ''' </summary>
    Public Sub ScriviOre(ParamArray Ore() As String)
        Scrivi("Ore.xml", "<Archivio>" & String.Concat(From o In Ore Let v = o.Split("|"c) Select
               $"<Ora><Data>{v(0)}</Data><CodiceDipendente>{v(1)}</CodiceDipendente><CodiceCommessa>{v(2)}</CodiceCommessa><CodiceOrario>{v(3)}</CodiceOrario>" &
               $"<Giorni>{v(4)}</Giorni><Ore>{v(5)}</Ore><Minuti>{v(6)}</Minuti></Ora>") & "</Archivio>")
    End Sub

    Public Function Apri(Optional ByVal RicercaDaMenu As Boolean = False) As Anagrafica
        Dim Form As New Anagrafica With {.ConfigurazioniSoftware = Configurazione, .RicercaDaMenu = RicercaDaMenu}
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' A member of a form, WithEvents ones (properties) included.
    ''' </summary>
    Public Shared Function Campo(ByVal Oggetto As Object, ByVal Nome As String) As Object
        Const Tutti = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim Membro = Oggetto.GetType.GetField(Nome, Tutti)
        Return If(Membro IsNot Nothing, Membro.GetValue(Oggetto), Oggetto.GetType.GetProperty(Nome, Tutti).GetValue(Oggetto))
    End Function

    Public Shared Function Esegui(ByVal Oggetto As Object, ByVal Metodo As String, ParamArray Argomenti() As Object) As Object
        Try
            Return Oggetto.GetType.GetMethod(Metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Oggetto, Argomenti)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Answers the next dialog of the named class (a MessageBox is a "MessageBoxForm") once it is
    ''' shown, by running Azione on it.
    ''' </summary>
    Public Shared Sub Rispondi(ByVal Classe As String, ByVal Azione As Action(Of Form))
        Dim Orologio As New Timer With {.Interval = 50}
        AddHandler Orologio.Tick, Sub()
                                      Dim Dialogo = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = Classe AndAlso f.Visible)
                                      If Dialogo Is Nothing Then Exit Sub
                                      Orologio.Dispose()
                                      Azione(Dialogo)
                                  End Sub
        Orologi.Add(Orologio)
        Orologio.Start()
    End Sub

    ' A dialog that may not come (Mono's preview without a printer) leaves its timer: it must not
    ' answer the next test's dialogs.
    Private Shared ReadOnly Orologi As New List(Of Timer)

    Public Shared Sub RispondiMessaggio(ByVal Risposta As DialogResult)
        Rispondi("MessageBoxForm", Sub(f) f.DialogResult = Risposta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Orologi.ForEach(Sub(o) o.Dispose())
        Orologi.Clear()
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
        IO.Directory.Delete(Cartella, True)
    End Sub
End Class
