''' <summary>
''' The one configuration that the start builds and hands to every form: folders, options, texts in
''' the user's language, images, and the layout and data binding of the My* controls.
''' </summary>
Public Class ConfigurazioniSoftware
    Public PercorsoArchivi As String = ""
    Public PercorsoFilesAllegati As String = ""
    Public PercorsoFilesFoto As String = ""
    Public ReadOnly CurrentOptions As New Opzioni
    Public ReadOnly Constants As New Costanti
    Public ReadOnly imlStandard As New ImageList
    Public ReadOnly imlCheck As New ImageList
    Private ReadOnly Descrizioni As New Dictionary(Of Integer, String())

    Public Class Opzioni
        Public LinguaUtente As String = "ITALIANO"
        Public FileSfondo As String = ""
    End Class

    Public Class Costanti
        Public ReadOnly Application As New CostantiApplicazione
        Public ReadOnly Key As New CostantiTasti
        Public ReadOnly Screen As New CostantiSchermo
        Public ReadOnly Messages As New CostantiMessaggi
    End Class

    Public Class CostantiApplicazione
        Public ReadOnly Versione As String = Windows.Forms.Application.ProductVersion
    End Class

    Public Class CostantiTasti
        Public ReadOnly Help As Keys = Keys.F1
        Public ReadOnly Ricerca As Keys = Keys.F3
        Public ReadOnly Nuovo As Keys = Keys.F5
        Public ReadOnly Salva As Keys = Keys.F6
        Public ReadOnly Abbandona As Keys = Keys.F7
        Public ReadOnly Elimina As Keys = Keys.F8
    End Class

    ''' <summary>
    ''' Pixel distances written for a 1024 x 768 screen are multiplied by these.
    ''' </summary>
    Public Class CostantiSchermo
        Public ReadOnly Width_FattoreMoltiplicativo As Double = Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 1024
        Public ReadOnly Height_FattoreMoltiplicativo As Double = Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 768
    End Class

    Public Class CostantiMessaggi
        Public ReadOnly Attenzione As Integer = 2
    End Class

    Public Sub New()
        For Each Chiave In {"HELP", "NUOVO", "SALVA", "ABBANDONA", "ELIMINA", "PRIMO", "PRECEDENTE", "SUCCESSIVO",
                            "ULTIMO", "TROVA", "VIDEO", "STAMPA", "ATTACH", "SCANNER", "APRI"}
            imlStandard.Images.Add(Chiave, New Bitmap(16, 16))
        Next
        For Each Chiave In {"ON", "OFF"}
            Dim Casella As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(Casella)
                g.DrawRectangle(Pens.Black, 2, 2, 11, 11)
                If Chiave = "ON" Then g.DrawLines(New Pen(Color.Black, 2), {New Point(4, 8), New Point(7, 11), New Point(12, 4)})
            End Using
            imlCheck.Images.Add(Chiave, Casella)
        Next
    End Sub

    ''' <summary>
    ''' Text number Indice of Descrizioni.txt (lines "index TAB ITALIANO TAB ENGLISH") in the user's
    ''' language.
    ''' </summary>
    Public Function DescrizioniInLingua(ByVal Indice As Integer) As String
        If Descrizioni.Count = 0 Then
            For Each Riga In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Descrizioni.txt"))
                Dim Campi = Riga.Split(ControlChars.Tab)
                If Campi.Length = 3 Then Descrizioni(CInt(Campi(0))) = Campi
            Next
        End If
        Return Descrizioni(Indice)(If(CurrentOptions.LinguaUtente = "ENGLISH", 2, 1))
    End Function

    ''' <summary>
    ''' Opens Help/LINGUA.html with the system's viewer, at the anchor named Argomento when given.
    ''' </summary>
    Public Sub Help_Avvia(ByVal Argomento As String)
        Dim Indirizzo As String = New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", CurrentOptions.LinguaUtente & ".html")).AbsoluteUri
        If Argomento.Length > 0 Then Indirizzo &= "#" & Uri.EscapeDataString(Argomento)
        ApriFile(Indirizzo)
    End Sub

    ''' <summary>
    ''' Opens a file or an address with the system's viewer; on Linux, Mono's shell execute does not
    ''' reach it, so xdg-open is asked directly.
    ''' </summary>
    Friend Shared Sub ApriFile(ByVal Percorso As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", ControlChars.Quote & Percorso & ControlChars.Quote)
        Else
            Process.Start(Percorso)
        End If
    End Sub

    ''' <summary>
    ''' The suite's standard look; KeyPreview lets the forms' key handlers see every key, and each
    ''' control added later reports its focus to MyObjDefinition.objActiveControl.
    ''' </summary>
    Public Sub DefinizioneObjStd(ByVal Form As Form, ByVal FileSfondo As String)
        With Form
            .KeyPreview = True
            .FormBorderStyle = FormBorderStyle.FixedSingle
            .MaximizeBox = False
            .StartPosition = FormStartPosition.CenterScreen
            If FileSfondo.Length > 0 Then .BackgroundImage = Image.FromFile(FileSfondo)
            AddHandler .ControlAdded, Sub(sender, e) AddHandler e.Control.Enter, AddressOf Controllo_Enter
        End With
    End Sub

    Private Shared Sub Controllo_Enter(ByVal sender As Object, ByVal e As EventArgs)
        MyObjDefinition.objActiveControl.Oggetto = sender
        MyObjDefinition.objActiveControl.OldValue = sender.Text
    End Sub

    ''' <summary>
    ''' Gives the controls of Contenitore (the form when Nothing) their texts and sizes, then stacks
    ''' the rows under the toolbar, each as tall as its tallest control, and puts column 1 at the
    ''' left margin and column c to the right of column c-1's widest control (of those with more
    ''' controls on their right in their row).
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(ByVal Form As Form, ByVal Contenitore As Control)
        Dim Padre As Control = If(Contenitore, Form)
        Dim Margine As Integer = CInt(10 * Constants.Screen.Width_FattoreMoltiplicativo)
        Dim Inizio As Integer = Margine
        For Each Ctl As Control In Padre.Controls
            If TypeOf Ctl Is MyToolBar Then
                For Each Btn As MyToolBarButton In CType(Ctl, MyToolBar).Buttons
                    If Btn.IndiceDescrizione > 0 Then Btn.ToolTipText = DescrizioniInLingua(Btn.IndiceDescrizione)
                Next
                Inizio += Ctl.Height
            ElseIf TypeOf Ctl Is MyLabel OrElse TypeOf Ctl Is MyButton OrElse TypeOf Ctl Is MyRadioButton Then
                If CObj(Ctl).IndiceDescrizione > 0 Then Ctl.Text = DescrizioniInLingua(CObj(Ctl).IndiceDescrizione)
                Ctl.Width = Math.Max(Ctl.PreferredSize.Width, If(TypeOf Ctl Is MyButton, CInt(75 * Constants.Screen.Width_FattoreMoltiplicativo), 0))
            ElseIf TypeOf Ctl Is MyTreeViewCheck Then
                For Each Nodo As TreeNode In CType(Ctl, TreeView).Nodes
                    Ctl.Width = Math.Max(Ctl.Width, TextRenderer.MeasureText(Nodo.Text, Ctl.Font).Width + 50)
                Next
            ElseIf TypeOf Ctl Is MyDataGrid Then
                CType(Ctl, MyDataGrid).Configura(Me)
            End If
        Next
        Dim Posti = Padre.Controls.OfType(Of IMyPosizione).ToList
        For Each Riga In Posti.Where(Function(p) p.PosizioneRiga > 0).GroupBy(Function(p) p.PosizioneRiga).OrderBy(Function(g) g.Key)
            For Each p In Riga
                CType(p, Control).Top = Inizio
            Next
            Inizio += Riga.Max(Function(p) CType(p, Control).Height) + Margine
        Next
        Inizio = Margine
        For Each Colonna In Posti.Where(Function(p) p.PosizioneColonna > 0).GroupBy(Function(p) p.PosizioneColonna).OrderBy(Function(g) g.Key)
            For Each p In Colonna
                CType(p, Control).Left = Inizio
            Next
            ' A control widens its column only when its row goes on to the right of it.
            Inizio += Colonna.Where(Function(p) Posti.Any(Function(q) q.PosizioneRiga = p.PosizioneRiga AndAlso q.PosizioneColonna > Colonna.Key)).
                Select(Function(p) CType(p, Control).Width).DefaultIfEmpty.Max + Margine
        Next
    End Sub

    ''' <summary>
    ''' The controls of the form bound to a column by their DataField.
    ''' </summary>
    Private Iterator Function Campi(ByVal Form As Form) As IEnumerable(Of Control)
        For Each Ctl As Control In Form.Controls
            If TypeOf Ctl Is MyTextBox OrElse TypeOf Ctl Is MyNumericBox OrElse TypeOf Ctl Is MyDateBox OrElse
               TypeOf Ctl Is MyComboBox OrElse TypeOf Ctl Is MyTreeViewCheck Then
                If CObj(Ctl).DataField.Length > 0 Then Yield Ctl
            End If
        Next
    End Function

    Public Sub AzzeraForm(ByVal Form As Form)
        For Each Ctl In Campi(Form)
            ScriviValore(Ctl, DBNull.Value)
        Next
    End Sub

    Public Sub RiempiForm(ByVal Form As Form, ByVal Row As DataRow)
        For Each Ctl In Campi(Form)
            ScriviValore(Ctl, Row(CObj(Ctl).DataField))
        Next
    End Sub

    ''' <summary>
    ''' A MyTreeViewCheck's value is the Tags of its "ON" nodes joined with ";".
    ''' </summary>
    Private Sub ScriviValore(ByVal Ctl As Control, ByVal Valore As Object)
        If TypeOf Ctl Is MyDateBox Then
            CType(Ctl, MyDateBox).Value = If(IsDBNull(Valore), Today, CDate(Valore))
        ElseIf TypeOf Ctl Is MyTreeViewCheck Then
            Dim Accesi = Valore.ToString.Split(";"c)
            For Each Nodo As TreeNode In CType(Ctl, TreeView).Nodes
                MyTreeViewCheck.Imposta(Nodo, Accesi.Contains(Nodo.Tag.ToString))
            Next
        Else
            Ctl.Text = Valore.ToString
        End If
    End Sub

    ''' <summary>
    ''' Writes the form into Row; when a value cannot be stored (not a number, out of its limits, or
    ''' refused by the column) the user is told, Row keeps its values and the result is False.
    ''' </summary>
    Public Function SalvataggioDati(ByVal Form As Form, ByVal Row As DataRow) As Boolean
        Row.BeginEdit()
        For Each Ctl In Campi(Form)
            Dim Valore As Object = Ctl.Text
            If TypeOf Ctl Is MyDateBox Then
                Valore = CType(Ctl, MyDateBox).Value.Date
            ElseIf TypeOf Ctl Is MyTreeViewCheck Then
                Valore = String.Join(";", From Nodo As TreeNode In CType(Ctl, TreeView).Nodes Where Nodo.ImageKey = "ON" Select Nodo.Tag)
            ElseIf TypeOf Ctl Is MyNumericBox AndAlso Ctl.Text.Length = 0 Then
                Valore = DBNull.Value
            End If
            Try
                If TypeOf Ctl Is MyNumericBox AndAlso Not IsDBNull(Valore) Then
                    With CType(Ctl, MyNumericBox)
                        If CDbl(Valore) > .Massimo OrElse CDbl(Valore) < .Minimo Then Throw New ArgumentOutOfRangeException(.DataField)
                    End With
                End If
                Row(CObj(Ctl).DataField) = Valore
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidCastException
                Row.CancelEdit()
                MessageBox.Show(CObj(Ctl).DataField & ": " & Ctl.Text, DescrizioniInLingua(Constants.Messages.Attenzione),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        Next
        Row.EndEdit()
        Return True
    End Function

    ''' <summary>
    ''' A table with one column for each bound control of the form, typed by the control.
    ''' </summary>
    Public Function CreateTable(ByVal Form As Form) As DataTable
        Dim Tabella As New DataTable(Form.GetType.Name)
        For Each Ctl In Campi(Form)
            Dim Tipo As Type = GetType(String)
            If TypeOf Ctl Is MyDateBox Then
                Tipo = GetType(Date)
            ElseIf TypeOf Ctl Is MyNumericBox Then
                Tipo = If(CType(Ctl, MyNumericBox).Decimali = 0, GetType(Integer), GetType(Double))
            End If
            Tabella.Columns.Add(CObj(Ctl).DataField, Tipo)
        Next
        Return Tabella
    End Function
End Class
