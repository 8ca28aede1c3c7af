' Stand-in for the scanner device and its acquire dialog: "scan" takes the page from an image
' file that the user picks, as the scanner's feeder would hand it over.
Imports Configurazioni

Public Class Scan
    Inherits Form

    Public ConfigurazioniSoftware As ConfigurazioniSoftware
    Public TextForm, TextSource, TextScan, FileNameLabel, TextOK, TextAnnulla, FileName As String
    Public bSeleziona As Boolean = False
    Public ScannedImage As Image
    Private ReadOnly lblSorgente As New MyLabel, txtSorgente As New MyTextBox, lblFileName As New MyLabel, txtFileName As New MyTextBox
    Private ReadOnly picPagina As New Pagina
    Private WithEvents btnScan As New MyButton, btnOK As New MyButton, btnAnnulla As New MyButton

    Private Class Pagina
        Inherits PictureBox
        Implements IMyPosizione
        Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
        Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    End Class

    Private Sub Scan_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = TextForm
        Dim wf As Double = ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Dim hf As Double = ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        With lblSorgente
            .Text = TextSource
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        With txtSorgente
            .PosizioneRiga = 1
            .PosizioneColonna = 2
            .ReadOnly = True
            .Definisci_MaxLenght(50)
        End With
        With btnScan
            .Text = TextScan
            .PosizioneRiga = 2
            .PosizioneColonna = 2
        End With
        With picPagina
            .PosizioneRiga = 3
            .PosizioneColonna = 2
            .Size = New Size(300 * wf, 420 * hf)
            .SizeMode = PictureBoxSizeMode.Zoom
            .BorderStyle = BorderStyle.FixedSingle
        End With
        With lblFileName
            .Text = FileNameLabel
            .PosizioneRiga = 4
            .PosizioneColonna = 1
        End With
        With txtFileName
            .Text = FileName
            .PosizioneRiga = 4
            .PosizioneColonna = 2
            .Definisci_MaxLenght(50)
        End With
        btnOK.Text = TextOK
        btnOK.PosizioneRiga = 5
        ' OK needs a page: the caller saves ScannedImage.
        btnOK.Enabled = False
        btnAnnulla.Text = TextAnnulla
        btnAnnulla.PosizioneRiga = 5
        Controls.AddRange(New Control() {lblSorgente, txtSorgente, btnScan, picPagina, lblFileName, txtFileName, btnOK, btnAnnulla})

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        btnAnnulla.Left = txtFileName.Right - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * wf
        Width = btnAnnulla.Right + 20 * wf
        Height = btnAnnulla.Bottom + 45 * hf
        CenterToScreen()
        Visible = True
    End Sub

    Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
        Dim Tipi As String = "*.jpg;*.jpeg;*.png;*.bmp;*.gif;*.tif;*.tiff"
        Using ofd As New OpenFileDialog With {.Filter = Tipi & "|" & Tipi}
            If ofd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' Re-encoded as JPEG in memory: the file is not kept locked and the page saves as the
            ' .jpg the caller names it.
            Dim ms As New IO.MemoryStream
            Using img As Image = Image.FromFile(ofd.FileName)
                img.Save(ms, Imaging.ImageFormat.Jpeg)
            End Using
            picPagina.Image = Image.FromStream(ms)
            txtSorgente.Text = ofd.FileName
            btnOK.Enabled = True
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ScannedImage = picPagina.Image
        FileName = txtFileName.Text
        bSeleziona = True
        Close()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnulla.Click
        Close()
    End Sub
End Class
