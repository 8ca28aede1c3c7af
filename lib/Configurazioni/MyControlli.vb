''' <summary>
''' Row and column that ConfigurazioneStandardOggetti places a control at; 0 keeps the Top or Left
''' that the form gives it.
''' </summary>
Public Interface IMyPosizione
    ''' <summary>
    ''' Rows are stacked in increasing order of this number; gaps between numbers leave no empty
    ''' space, since only the values in use form rows.
    ''' </summary>
    Property PosizioneRiga As Integer
    ''' <summary>
    ''' Orders columns, not pixels: controls sharing a value get the same Left.
    ''' </summary>
    Property PosizioneColonna As Integer
End Interface

''' <summary>
''' The input control that has the focus, with its text as it was when the focus came; the forms
''' compare the two to tell an edit.
''' </summary>
Public Class MyObjDefinition
    ''' <summary>
    ''' A single shared instance, so it holds whichever hooked control, on any form, last raised
    ''' Enter.
    ''' </summary>
    Public Shared objActiveControl As New MyObjDefinition
    Public Oggetto As Control
    Public OldValue As String = ""
End Class

Public Class MyLabel
    Inherits Label
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    ''' <summary>
    ''' Line number in Descrizioni.txt for the text; 0 keeps the text the form set.
    ''' </summary>
    Public Property IndiceDescrizione As Integer
End Class

Public Class MyButton
    Inherits Button
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property IndiceDescrizione As Integer
End Class

Public Class MyRadioButton
    Inherits RadioButton
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property IndiceDescrizione As Integer

    Public Sub New()
        ' Sized to its text, so the PreferredSize that the layout reads for the width follows the
        ' caption.
        AutoSize = True
    End Sub
End Class

Public Class MyTextBox
    Inherits TextBox
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    ''' <summary>
    ''' Column of the bound DataRow; an empty name leaves the control out of filling, saving and
    ''' CreateTable.
    ''' </summary>
    Public Property DataField As String = ""

    Public Sub Definisci_MaxLenght(ByVal Lunghezza As Integer)
        MaxLength = Lunghezza
        ' MaxLength caps the typing, and the width fits that many digit-wide characters, at most
        ' 50.
        Width = LarghezzaTesto(Me, Lunghezza)
    End Sub
End Class

Public Class MyNumericBox
    Inherits TextBox
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property DataField As String = ""
    ''' <summary>
    ''' SalvataggioDati refuses values outside Minimo to Massimo. The defaults set no limit.
    ''' Decimali 0 makes CreateTable type the column Integer, anything else Double.
    ''' </summary>
    Friend Massimo As Double = Double.MaxValue, Minimo As Double = Double.MinValue, Decimali As Integer

    Public Sub New()
        TextAlign = HorizontalAlignment.Right
    End Sub

    Public Sub Definisci_Limiti(ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
        Me.Decimali = Decimali
        ' Sized for the widest formatted maximum plus one character: Massimo 999 with Decimali 2
        ' formats as 999.00, six characters, so seven are measured.
        Width = LarghezzaTesto(Me, Format(Massimo, "0." & New String("0"c, Decimali)).Length + 1)
    End Sub
End Class

Public Class MyDateBox
    Inherits DateTimePicker
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property DataField As String = ""

    Public Sub New()
        Format = DateTimePickerFormat.Short
        Width = LarghezzaTesto(Me, 14)
    End Sub
End Class

Public Class MyComboBox
    Inherits ComboBox
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property DataField As String = ""

    Public Sub Definisci_MaxLenght(ByVal Lunghezza As Integer)
        MaxLength = Lunghezza
        Width = LarghezzaTesto(Me, Lunghezza)
    End Sub
End Class

Public Class MyToolBar
    Inherits ToolBar
End Class

Public Class MyToolBarButton
    Inherits ToolBarButton
    ''' <summary>
    ''' Line number in Descrizioni.txt for the tooltip; 0 leaves it as set.
    ''' </summary>
    Public Property IndiceDescrizione As Integer
End Class

''' <summary>
''' A tree whose nodes are checked by a click: the node's ImageKey switches between "OFF" and "ON".
''' </summary>
Public Class MyTreeViewCheck
    Inherits TreeView
    Implements IMyPosizione
    Public Property PosizioneRiga As Integer Implements IMyPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyPosizione.PosizioneColonna
    Public Property DataField As String = ""
    Private _MaxVisibleNodes As Integer

    Public Property MaxVisibleNodes As Integer
        Get
            Return _MaxVisibleNodes
        End Get
        Set(ByVal Value As Integer)
            _MaxVisibleNodes = Value
            ' Value nodes of ItemHeight plus 4 pixels: ItemHeight 16 and 5 nodes give 84.
            Height = ItemHeight * Value + 4
        End Set
    End Property

    Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
        MyBase.OnNodeMouseClick(e)
        ' Runs after the base call, so NodeMouseClick handlers see the state before the flip. ON
        ' becomes OFF, and OFF or any other key becomes ON.
        Imposta(e.Node, e.Node.ImageKey <> "ON")
    End Sub

    Friend Shared Sub Imposta(ByVal Nodo As TreeNode, ByVal Acceso As Boolean)
        Nodo.ImageKey = If(Acceso, "ON", "OFF")
        ' The selected key follows, so a selected node still shows its state.
        Nodo.SelectedImageKey = Nodo.ImageKey
    End Sub
End Class

Public Class MyTreeViewNodeCheck
    Inherits TreeNode

    Public Sub New()
        ' New nodes start OFF, so every node has a state key for ScriviValore and SalvataggioDati
        ' to read.
        MyTreeViewCheck.Imposta(Me, False)
    End Sub
End Class

Friend Module MisureTesto
    ''' <summary>
    ''' Width of a box holding the given number of characters, at most 50 of them.
    ''' </summary>
    Friend Function LarghezzaTesto(ByVal Controllo As Control, ByVal Caratteri As Integer) As Integer
        ' Zeros stand for a typical digit width, plus 10 pixels. A request for 80 characters
        ' measures only 50 zeros.
        Return TextRenderer.MeasureText(New String("0"c, Math.Min(Caratteri, 50)), Controllo.Font).Width + 10
    End Function
End Module
