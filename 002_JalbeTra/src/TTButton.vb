' Button that hosts a Label (UserLabel) near its top-left corner, showing a function-key caption
' beside the button's own text. The constructor builds the label and applies default fonts,
' colours and sizes to both. On GotFocus both backgrounds switch to their focus colours, and on
' LostFocus they go back to the colours recorded by the BackColor and FunctionalKeyBackColor
' setters. A click on the label is forwarded as a button click. UserLabel is handled with Handles,
' so its declaration with WithEvents sits in the designer part of this partial class.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports Microsoft.VisualBasic


Partial Public Class TTButton
    Inherits System.Windows.Forms.Button


    ''' <summary>
    ''' Stored colours: the back colours are written by their setters so LostFocus can restore them,
    ''' and the focus colours are applied only on GotFocus.
    ''' </summary>
    Private ButtonFocusColor As Color
    Private LabelFocusColor As Color
    Private ButtonBackColor As Color
    Private LabelBackColor As Color

    Private ImagePath As String
    ''' <summary>
    ''' The image this property loaded itself, so that only it, never an image set elsewhere, is
    ''' disposed when replaced.
    ''' </summary>
    Private LoadedImage As Image
    Private ButtonForeColor As Color

    ''' <summary>
    ''' InitializeComponent runs first, and UserLabel must exist before SetDefaultLabelProperty,
    ''' because every FunctionalKey property reads or writes the label.
    ''' </summary>
    Public Sub New()
        'Per queste righe di codice chiamere InitializeComponent() e' necessario
        InitializeComponent()
        'Istanzio l'Elemento Label
        UserLabel = New Label
        'aggiungo la label al Controllo
        Me.Controls.Add(UserLabel)

        'Imposto le Proprietà di Default per il Pulsante
        SetDefaultButtonProperty()

        'Imposto le Proprietà di Default per il Testo
        SetDefaultLabelProperty()
    End Sub

    ''' <summary>
    ''' Adds nothing to painting; the label paints itself as a child control.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        MyBase.OnPaint(pe)

    End Sub

    ''' <summary>
    ''' Setting BackColor through its override also records LightGray as the colour LostFocus
    ''' restores.
    ''' </summary>
    Private Sub SetDefaultButtonProperty()

        'FONT
        Font = New Font("Arial", 15, FontStyle.Bold)

        'Background Color
        BackColor = Color.LightGray

        'Colore funzione Focus
        FocusColor = Color.LightCyan

        ' Text colour, as TTButtonH has it: the key label takes it from the button.
        ForeColor = ValsaTra.SyriZa.TTButtonForeColor
    End Sub

    ''' <summary>
    ''' AutoSize is switched on after Size, so the label's 58x41 size is recalculated from its text
    ''' and font.
    ''' </summary>
    Private Sub SetDefaultLabelProperty()

        'Imposto Il testo standard
        FunctionalKeyText = "F1"

        'FONT

        FunctionalKeyFont = New Font("Arial", 26, FontStyle.Bold)

        'Imposto la posizione della Label
        FunctionKeyLocation = New Point(5, 5)

        'Background Color della Label
        FunctionalKeyBackColor = Color.LightGray

        'Color di Focalizzazione del testo
        FunctionalKeyFocusColor = Color.LightCyan

        'Dimensioni della Label

        FunctionalKeySize = New Size(58, 41)

        'Ridimensione automatico della label contro
        FunctionalKeyAutoSize = True

        'Allineamento
        FunctionalKeyTextAlign = ContentAlignment.MiddleCenter
    End Sub

#Region " Attributi Ereditati MODIFICATI   "

    '****************************************Impostare le Proprietà 

    Protected Shadows Property Size() As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal Value As System.Drawing.Size)
            MyBase.Size = Value
        End Set
    End Property


    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
        End Set
    End Property


    ''' <summary>
    ''' Shadows with Protected hides Size and TextAlign from code that uses a TTButton reference;
    ''' code holding a Button or Control reference still reaches the public base members.
    ''' </summary>
    Protected Shadows Property TextAlign() As ContentAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            MyBase.TextAlign = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored field rather than the inherited colour; the constructor sets it to
    ''' SyriZa.TTButtonForeColor.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return ButtonForeColor
        End Get
        Set(ByVal Value As Color)
            ' Both stores are written so the base draws with the colour and the getter returns the
            ' same value.
            MyBase.ForeColor = Value
            ButtonForeColor = Value
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            ' ButtonBackColor keeps the unfocused colour that LostFocus restores.
            MyBase.BackColor = Value
            ButtonBackColor = Value
        End Set
    End Property

    Public Property FocusColor() As Color
        Get
            Return ButtonFocusColor
        End Get
        Set(ByVal Value As Color)
            ButtonFocusColor = Value
        End Set
    End Property

    Protected Property ButtonImage() As String
        Get
            Return ImagePath
        End Get

        Set(ByVal Value As String)
            ImagePath = Value

            ' The path is stored even when the file is missing or fails to load; the image changes
            ' only after a successful load, and a load error leaves the current image in place.
            If Not ImagePath Is Nothing AndAlso ImagePath.Length <> 0 AndAlso (System.IO.File.Exists(ImagePath)) Then
                Try
                    Dim NewImage As Image = Image.FromFile(ImagePath)
                    Dim OldImage As Image = Image
                    Image = NewImage
                    ' The old image is disposed after the new one is assigned, so the control
                    ' never holds a disposed image.
                    If OldImage IsNot Nothing AndAlso OldImage Is LoadedImage Then OldImage.Dispose()
                    LoadedImage = NewImage
                Catch ex As SystemException

                End Try
            End If
        End Set
    End Property

    Protected Property ButtonImageAlign() As ContentAlignment
        Get
            Return MyBase.ImageAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            MyBase.ImageAlign = Value
        End Set
    End Property
#End Region

#Region " Attributi della Label  Aggiunti   "

    Protected Property FunctionalKeyText() As String
        Get
            Return UserLabel.Text
        End Get
        Set(ByVal Value As String)
            UserLabel.Text = Value
        End Set
    End Property

    Protected Property FunctionalKeyFont() As Font
        Get
            Return UserLabel.Font
        End Get
        Set(ByVal Value As Font)
            UserLabel.Font = Value
        End Set
    End Property

    Protected Property FunctionKeyLocation() As Point
        Get
            Return UserLabel.Location
        End Get
        Set(ByVal Value As Point)
            UserLabel.Location = Value
        End Set
    End Property

    Protected Property FunctionalKeyForeColor() As Color
        Get
            Return UserLabel.ForeColor
        End Get
        Set(ByVal Value As Color)
            UserLabel.ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Also records the colour that LostFocus restores to the label.
    ''' </summary>
    Protected Property FunctionalKeyBackColor() As Color
        Get
            Return UserLabel.BackColor
        End Get
        Set(ByVal Value As Color)
            UserLabel.BackColor = Value
            LabelBackColor = Value
        End Set
    End Property

    Protected Property FunctionalKeyFocusColor() As Color
        Get
            Return LabelFocusColor
        End Get
        Set(ByVal Value As Color)
            LabelFocusColor = Value
        End Set
    End Property

    Protected Property FunctionalKeySize() As Size
        Get
            Return UserLabel.Size
        End Get
        Set(ByVal Value As Size)
            UserLabel.Size = Value
        End Set
    End Property

    Protected Property FunctionalKeyAutoSize() As Boolean
        Get
            Return UserLabel.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            UserLabel.AutoSize = Value
        End Set
    End Property

    Protected Property FunctionalKeyTextAlign() As ContentAlignment
        Get
            Return UserLabel.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            UserLabel.TextAlign = Value
        End Set
    End Property

#End Region

#Region "Gestione degli Eventi"
    ''' <summary>
    ''' Writes MyBase.BackColor directly; going through Me.BackColor would overwrite ButtonBackColor
    ''' with the focus colour, and LostFocus could not restore it.
    ''' </summary>
    Private Sub TTButton_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.GotFocus

        'Imposto il colore del background della Label alla selezione
        UserLabel.BackColor = FunctionalKeyFocusColor

        'Imposto il colore del background del Button alla selezione
        MyBase.BackColor = FocusColor

    End Sub

    Private Sub TTButton_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LostFocus

        'Imposto il colore del background del button alla deselezione
        Me.BackColor = ButtonBackColor

        'Imposto il colore del background della Label alla deselezione
        UserLabel.BackColor = LabelBackColor

    End Sub

    ''' <summary>
    ''' The label covers part of the button and takes the clicks made on it, so this forwards them
    ''' as a button click.
    ''' </summary>
    Private Sub UserLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserLabel.Click
        Me.PerformClick()
    End Sub

#End Region

End Class
