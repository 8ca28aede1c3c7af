' Turns dtDetails into text lines as CampiReport describes and prints them through one
' PrintDocument, either straight to the printer while the form loads or into a preview control
' that fills the form. The caller sets the public fields read here before the form loads. Each
' print run calls BeginPrint to rebuild the lines and reset the counters, then PrintPage once per
' page, which consumes lines through RigaCorrente, then EndPrint, which sizes the preview to the
' pages counted.
Imports System.Drawing.Printing

Public Class ReportConfig_New
    Inherits Form

    Public Enum valTipoDiStampa
        Anteprima
        StampaDiretta
    End Enum

    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public ReportName As String
    Public CampiReport As List(Of clsCampoReport)
    Public PathImages As String
    Public dtDetails As DataTable
    Public TipoDiStampa As valTipoDiStampa

    Private WithEvents Documento As New PrintDocument
    Private ReadOnly ppcAnteprima As New PrintPreviewControl
    Private ReadOnly fntTitolo As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
    Private ReadOnly fntEtichetta As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
    Private ReadOnly fntValore As New Font(FontFamily.GenericSansSerif, 10)
    Private Righe As List(Of String)
    Private RigaCorrente, Pagine As Integer

    Private Sub ReportConfig_New_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Documento.DocumentName = ReportName

        If TipoDiStampa = valTipoDiStampa.StampaDiretta Then
            ' Print runs the whole BeginPrint, PrintPage and EndPrint cycle before it returns, so
            ' the preview is never set up in this case.
            Documento.Print()
            DialogResult = DialogResult.OK
            Exit Sub
        End If

        Text = ConfigurazioniSoftware.DescrizioniInLingua(48)
        With ppcAnteprima
            .Dock = DockStyle.Fill
            .AutoZoom = False
            .Zoom = 0.75
            .Document = Documento
        End With
        Controls.Add(ppcAnteprima)

        With Screen.PrimaryScreen.WorkingArea
            ' At most 720 pixels wide and 90% of the working area's height, e.g. 900 for a working
            ' area 1000 high.
            Size = New Size(Math.Min(720, .Width), .Height * 0.9)
        End With
        CenterToScreen()

    End Sub

    ' Line 0 is the title; then per row "label<Tab>value" lines, and "" after each row.
    Public Function RigheReport() As List(Of String)

        Dim L As New List(Of String)
        ' The title is the label of the first Table field, and First throws when CampiReport has
        ' none; Table fields give no data lines below.
        L.Add(ConfigurazioniSoftware.DescrizioniInLingua(CampiReport.First(Function(C) C.Tipo = clsCampoReport.TipoCampoReport.Table).LabelIndex))

        For Each R As DataRow In dtDetails.Rows
            For Each C As clsCampoReport In CampiReport
                If C.Tipo = clsCampoReport.TipoCampoReport.Table Then Continue For
                Dim V As Object = R(C.DataField)
                ' Dates lose their time part, and DBNull gives an empty string, so a null field
                ' with SuppressIfNoValue set adds no line at all.
                Dim S As String = If(TypeOf V Is Date, CDate(V).ToShortDateString, V.ToString)
                If C.SuppressIfNoValue AndAlso S = "" Then Continue For
                ' LabelIndex 0 leaves the label empty but keeps the tab, so the value still lands
                ' in the value column.
                L.Add(If(C.LabelIndex = 0, "", ConfigurazioniSoftware.DescrizioniInLingua(C.LabelIndex)) & vbTab & S)
            Next
            ' Every row ends with an empty line, even a row whose fields were all suppressed;
            ' PrintPage relies on it to find where rows start and end.
            L.Add("")
        Next

        Return L

    End Function

    Private Sub Documento_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Documento.BeginPrint
        Righe = RigheReport()
        RigaCorrente = 1
        Pagine = 0
    End Sub

    Private Sub Documento_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Documento.PrintPage

        Dim M As RectangleF = e.MarginBounds
        Pagine += 1
        With e.Graphics
            ' Mono's printer draws text in points whatever the PageUnit (its preview does not)
            Dim K As Single = 1
            ' MarginBounds is in hundredths of an inch, and 0.72 turns that into points: a margin
            ' of 100 becomes 72.
            If TipoDiStampa = valTipoDiStampa.StampaDiretta Then .PageUnit = GraphicsUnit.Point : K = 0.72
            M = New RectangleF(M.X * K, M.Y * K, M.Width * K, M.Height * K)
            Dim Y As Single = M.Top
            Dim XV As Single = M.Left + 20
            .DrawString(Righe(0), fntTitolo, Brushes.Black, M.Left, Y)
            Y += fntTitolo.GetHeight(e.Graphics) * 1.5
            ' Values start right of the widest label
            For Each Riga As String In Righe
                ' All lines are measured on every page, so the column stays put across pages; a
                ' label 80 wide puts values at Left + 90, never nearer than Left + 20.
                If Riga.Contains(vbTab) Then XV = Math.Max(XV, M.Left + .MeasureString(Riga.Split(vbTab)(0), fntEtichetta).Width + 10)
            Next

            ' The Y > Y0 tests below let at least one line be drawn on each page, so a line taller
            ' than the page cannot leave an endless run of empty pages.
            Dim Y0 As Single = Y
            Do While RigaCorrente < Righe.Count
                ' A data row that does not fit in what is left starts the next page
                If Righe(RigaCorrente - 1) = "" Then
                    Dim HR As Single = 0, I As Integer = RigaCorrente - 1
                    Do : I += 1 : HR += Altezza(e.Graphics, Righe(I), M.Right - XV) : Loop Until Righe(I) = ""
                    If Y + HR > M.Bottom AndAlso Y > Y0 Then e.HasMorePages = True : Exit Sub
                End If
                Dim P() As String = Righe(RigaCorrente).Split(New Char() {vbTab}, 2)
                Dim H As Single = Altezza(e.Graphics, Righe(RigaCorrente), M.Right - XV)
                ' A row too tall even for a fresh page gets here and is split line by line.
                If Y + H > M.Bottom AndAlso Y > Y0 Then e.HasMorePages = True : Exit Sub
                If P.Length = 2 Then
                    .DrawString(P(0), fntEtichetta, Brushes.Black, M.Left, Y)
                    .DrawString(P(1), fntValore, Brushes.Black, New RectangleF(XV, Y, M.Right - XV, H))
                Else
                    .DrawLine(Pens.Gray, M.Left, Y + H / 2, M.Right, Y + H / 2)
                End If
                Y += H
                RigaCorrente += 1
            Loop
        End With

    End Sub

    Private Function Altezza(ByVal G As Graphics, ByVal Riga As String, ByVal Larghezza As Single) As Single
        Dim P() As String = Riga.Split(New Char() {vbTab}, 2)
        Altezza = fntValore.GetHeight(G)
        ' At least one line of the value font; a value wrapping to three lines at this width makes
        ' the line three lines tall. Labels are not measured.
        If P.Length = 2 Then Altezza = Math.Max(Altezza, G.MeasureString(P(1), fntValore, CInt(Larghezza)).Height)
    End Function

    ' The preview shows every page, one under the other
    Private Sub Documento_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Documento.EndPrint
        If ppcAnteprima.Rows <> Pagine Then ppcAnteprima.Rows = Pagine
    End Sub

End Class
