' A fixed-size 640 by 70 Windows Forms button that paints itself, with a function-key label in a
' small box on the left and description text in a wider box on the right. The constructor calls
' SyriZa.init first, then sets the default size, fonts, colours and texts. The text and font
' setters store the value and invalidate the control so OnPaint redraws it. The Resize handler
' pins the size and sets the two layout rectangles and alignments that OnPaint draws into. OnPaint
' draws over the base Button's output, and the Enabled and Focused states choose which border and
' gradient it uses.
Imports System.Drawing

Imports System.Windows.Forms

Namespace ValsaTra
''' <summary>
''' Bottone Verticale per Desktop
''' </summary>
Public Class TTButtonV
    Inherits Button

#Region "Fields"
    Private _DescriptionText As String
    Private _FunctionalKeyText As String
    Private FunctionalKeyBackColorVar As Color
    Private ButtonFocusColor As Color
    Private LabelFocusColor As Color
    Private ButtonBackColor As Color
    Private ButtonFont As Font
    Private FunctionalKeyFontVar As Font
    Private ImagePath As String
    Private textAlignment As New StringFormat
    Private functionalKeyAlignment As New StringFormat
    ''' <summary>
    ''' Both rectangles start as the client area and get their real layout in the Resize handler,
    ''' which OnPaint depends on.
    ''' </summary>
    Private textRect As Rectangle = Me.ClientRectangle
    Private functionalKeyRect As Rectangle = Me.ClientRectangle
    Private hover As Boolean
#End Region

    Public Sub New()
        SyriZa.init()
        InitializeComponent()
        SetDefaultButton()
        SetDefaultFunctionalKeyLabel()
        SetDefaultDescriptionLabel()
    End Sub
    Private Sub SetDefaultButton()
        ' Changing MyBase.Size raises Resize, so the handler below pins 640 by 70 and lays out the
        ' text and key rectangles.
        MyBase.Size = New Size(640, 70)
        ButtonFont = New Font("Arial", 32, FontStyle.Bold)
        MyBase.BackColor = Color.LightGray
        ImageAlign = ContentAlignment.TopLeft
        FlatAppearance.BorderSize = 5
    End Sub
    Private Sub SetDefaultFunctionalKeyLabel()
        LabelFocusColor = Color.LightCyan
        _FunctionalKeyText = "F1"
        FunctionalKeyFontVar = New Font("Arial", 24, FontStyle.Bold)
    End Sub
    Private Sub SetDefaultDescriptionLabel()
        ButtonFocusColor = Color.LightCyan
        _DescriptionText = "Testo"
    End Sub
#Region "Properties"
    ''' <summary>
    ''' The text is stored in _DescriptionText, and each set invalidates the control so OnPaint
    ''' draws the new string inside textRect.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me._DescriptionText
        End Get
        Set(ByVal Value As String)
            _DescriptionText = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property FunctionalKeyText() As String
        Get
            Return Me._FunctionalKeyText
        End Get
        Set(ByVal Value As String)
            _FunctionalKeyText = Value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Overloads with the same signature hides Control.Font, so code reading Font through a Control
    ''' reference gets the base font, while OnPaint here uses ButtonFont.
    ''' </summary>
    Public Overloads Property Font() As Font
        Get
            Return ButtonFont
        End Get
        Set(ByVal Value As Font)
            ButtonFont = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property FunctionalKeyFont() As Font
        Get
            Return FunctionalKeyFontVar
        End Get
        Set(ByVal Value As Font)
            FunctionalKeyFontVar = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property FunctionalKeyForeColor() As Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal Value As Color)
            ' The setter writes through this class's shadowing ForeColor to MyBase.ForeColor.
            Me.ForeColor = Value
        End Set
    End Property
    Shadows Property ForeColor() As Color
        Get

        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property
    Public Property FunctionalKeyBackColor() As System.Drawing.Color
        Get
            Return FunctionalKeyBackColorVar
        End Get
        Set(ByVal Value As Color)
            FunctionalKeyBackColorVar = Value
        End Set
    End Property
    Public Shadows Property FunctionalKeyFocusColor() As Color
        Get
            Return LabelFocusColor
        End Get
        Set(ByVal Value As Color)
            LabelFocusColor = Value
        End Set
    End Property
    ''' <summary>
    ''' ButtonBackColor is kept in step with the base BackColor on every set, but the painted
    ''' background comes from the fills in OnPaint.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            ButtonBackColor = Value
        End Set
    End Property
    Public Shadows Property FocusColor() As Color
        Get
            Return ButtonFocusColor
        End Get
        Set(ByVal Value As Color)
            ButtonFocusColor = Value
        End Set
    End Property
    Public Overloads Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Size)
            ' Any requested size becomes 640 by 70, so setting 300 by 40 stores 640 by 70. The
            ' Resize handler enforces the same size for Width or Height changes made directly.
            If value.Height <> 70 Then value.Height = 70
            If value.Width <> 640 Then value.Width = 640
            MyBase.Size = value
        End Set
    End Property
    Public Property ButtonImage() As String
        Get
            Return ImagePath
        End Get
        Set(ByVal Value As String)
            ImagePath = Value
            ' ImagePath is stored even when it is empty or missing. The block is entered only for
            ' a non-empty path to a file that exists.
            If ImagePath IsNot Nothing AndAlso ImagePath.Length <> 0 AndAlso IO.File.Exists(ImagePath) Then
                Try
                Catch ex As SystemException

                End Try
            End If
        End Set
    End Property

#End Region

    Private Sub TTButtonV_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' These assignments raise Resize again only if the size actually changes. The nested call
        ' then sees 640 by 70 already, so the recursion stops.
        Me.Width = 640
        Me.Height = 70

        ' Inside 640 by 70, the key box spans x 6 to 106 and the text box spans x 110 to 634, with
        ' a 4-pixel gap between them. Both span y 7 to 63, just inside the default 5-pixel border.
        textRect.Location = New Point(110, 7)
        textRect.Size = New Size(524, 56)

        functionalKeyRect.Location = New Point(6, 7)
        functionalKeyRect.Size = New Size(100, 56)

        ' Near alignment puts each string at the start of its box, and Center alignment centres it
        ' vertically.
        textAlignment.Alignment = StringAlignment.Near
        textAlignment.LineAlignment = StringAlignment.Center

        functionalKeyAlignment.Alignment = StringAlignment.Near
        functionalKeyAlignment.LineAlignment = StringAlignment.Center

    End Sub
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        ' A disabled button draws both strings in LightGray on the grey gradient, whether or not
        ' it has focus.
        If Not Me.Enabled Then
            Using borderBrush As New SolidBrush(SyriZa.TTButtonBorderColor)
                ' Each state first fills the whole client area with a solid colour. It then calls
                ' TTGradientFill with FlatAppearance.BorderSize, 5 by default, and an angle of
                ' -90.
                pe.Graphics.FillRectangle(borderBrush, Me.ClientRectangle)
            End Using
            SyriZa.TTGradientFill(SyriZa.TTButtonLightGrayGraduated, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90)
            pe.Graphics.DrawString(Text, Font, Brushes.LightGray, textRect, textAlignment)
            pe.Graphics.DrawString(FunctionalKeyText, FunctionalKeyFont, Brushes.LightGray, functionalKeyRect, functionalKeyAlignment)
        Else
            ' Keyboard focus, not the hover flag, selects the focus border colour and the
            ' ColorBrand gradient.
            If Me.Focused Then
                Using focusBrush As New SolidBrush(SyriZa.TTButtonFocusBorderColor)
                    pe.Graphics.FillRectangle(focusBrush, Me.ClientRectangle)
                End Using
                SyriZa.TTGradientFill(SyriZa.ColorBrand, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90)
            Else
                Using borderBrush As New SolidBrush(SyriZa.TTButtonBorderColor)
                    pe.Graphics.FillRectangle(borderBrush, Me.ClientRectangle)
                End Using
                SyriZa.TTGradientFill(SyriZa.TTButtonLightGrayGraduated, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90)
            End If
            ' Text colour comes from SyriZa.TTButtonForeColor, not from ForeColor. Font here
            ' is this class's Font, ButtonFont.
            Using foreBrush As New SolidBrush(SyriZa.TTButtonForeColor)
                pe.Graphics.DrawString(Text, Font, foreBrush, textRect, textAlignment)
                pe.Graphics.DrawString(FunctionalKeyText, FunctionalKeyFont, foreBrush, functionalKeyRect, functionalKeyAlignment)
            End Using
        End If
    End Sub
    Private Sub TTButtonH_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' hover is set to True while the pointer is over the button, and MouseLeave sets it back
        ' to False.
        Me.hover = True
    End Sub
    Private Sub TTButtonH_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.hover = False
    End Sub
End Class
End Namespace
