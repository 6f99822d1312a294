' A Windows Forms button that draws its whole face itself: a solid border color, a gradient over
' it, the caption in a computed rectangle, a second "function key" caption in its own rectangle,
' and an optional image loaded from a file path. A private Label holds the key caption's text,
' font, colors and size, which the FunctionalKey* properties expose and OnPaint draws as text.
' GotFocus and LostFocus swap between stored normal and focus colors, and OnPaint picks the
' gradient from focus state and UseColorBrand. Setting Text, Font or TextAlign re-measures the
' caption rectangle, while a resize with UseFixDimensions on pins the size to 143x82 and resets
' every layout rectangle to fixed values.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.IO
Namespace ValsaTra
Public Class TTButtonH
    Inherits System.Windows.Forms.Button

#Region "DECLARATIONS"
    ''' <summary>
    ''' Backing store for all FunctionalKey* properties; clicks on it are forwarded to the button.
    ''' </summary>
    Private WithEvents UserLabel As Label

    ''' <summary>
    ''' Applied by GotFocus and kept apart from the normal colors so that LostFocus can restore
    ''' them.
    ''' </summary>
    Private ButtonFocusColor As Color
    Private LabelFocusColor As Color

    ''' <summary>
    ''' The normal colors, recorded by the BackColor and FunctionalKeyBackColor setters, because
    ''' GotFocus overwrites the live back colors.
    ''' </summary>
    Private ButtonBackColor As Color
    Private LabelBackColor As Color

    ''' <summary>
    ''' Returned by the ForeColor getter in place of MyBase.ForeColor and used as the caption brush
    ''' in OnPaint.
    ''' </summary>
    Private ButtonForeColor As Color

    ''' <summary>
    ''' Both formats are configured only in the fixed-dimensions Resize branch; otherwise they keep
    ''' their default near/near alignment.
    ''' </summary>
    Private textAlignment As New StringFormat
    Private functionalKeyAlignment As New StringFormat
    ''' <summary>
    ''' These start as the client rectangle at construction; CreateTextRectangle and the Resize
    ''' handler overwrite textRect, and only the Resize handler sets the other two.
    ''' </summary>
    Private textRect As Rectangle = Me.ClientRectangle
    Private ImageRectangle As Rectangle = Me.ClientRectangle
    Private functionalKeyRect As Rectangle = Me.ClientRectangle

    ''' <summary>
    ''' While focused, OnPaint uses SyriZa.ColorBrand when this is True and BackColorGradient
    ''' otherwise.
    ''' </summary>
    Private UseColorBrandVar As Boolean

    ''' <summary>
    ''' May be Nothing; the BackColorGradient getter substitutes a fallback.
    ''' </summary>
    Private BackColorGradientVar As ColorBlend
    Private UseFixDimensionsVar As Boolean

    ''' <summary>
    ''' The ButtonImage setter keeps the path and the loaded image in step.
    ''' </summary>
    Private ButtonImageVar As String
    Private MyImage As Image
    ''' <summary>
    ''' True between MouseEnter and MouseLeave.
    ''' </summary>
    Private hover As Boolean
#End Region

#Region "CONSTRUCTOR"
    Public Sub New()
        ' Runs before the defaults below, which read SyriZa.ColorBrand and
        ' TTButtonForeColor.
        SyriZa.init()
        Me.InitializeComponent()

        ' Must exist before either default routine runs: the ForeColor setter in
        ' SetDefaultButtonProperty already writes to the label through FunctionalKeyForeColor.
        Me.UserLabel = New System.Windows.Forms.Label()

        SetDefaultButtonProperty()
        SetDefaultLabelProperty()
    End Sub

    ''' <summary>
    ''' Setting Font here triggers CreateTextRectangle while Text still holds its default value.
    ''' </summary>
    Private Sub SetDefaultButtonProperty()
        Me.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)

        ' Goes through the BackColor override, so ButtonBackColor also gets LightGray for
        ' LostFocus to restore.
        Me.BackColor = Color.LightGray
        Me.FocusColor = Color.LightCyan

        ' Set before Size so that the Size setter clamps to the fixed 143x82.
        Me.UseFixDimensionsVar = True
        Me.Size = New System.Drawing.Size(143, 82)

        Me.TextAlign = System.Drawing.ContentAlignment.BottomCenter

        Me.UseColorBrand = True
        Me.BackColorGradientVar = SyriZa.ColorBrand

        Me.FlatAppearance.BorderSize = 5

        ' An empty path leaves MyImage as Nothing, so no image is drawn.
        Me.ButtonImage = String.Empty

        ' Must precede the ForeColor assignment: the ForeColor getter returns ButtonForeColor, and
        ' FunctionalKeyForeColor only accepts a value equal to it.
        Me.ButtonForeColor = SyriZa.TTButtonForeColor
        Me.ForeColor = SyriZa.TTButtonForeColor

    End Sub

    Private Sub SetDefaultLabelProperty()
        Me.FunctionalKeyText = "F1"
        Me.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)

        Me.FunctionalKeyLocation = New System.Drawing.Point(5, 5)

        Me.FunctionalKeyBackColor = Color.LightGray
        Me.FunctionalKeyFocusColor = Color.LightCyan

        Me.FunctionalKeySize = New System.Drawing.Size(58, 41)
        Me.FunctionalKeyAutoSize = True

        Me.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter

        ' Accepted because it equals the ForeColor set above; any other color would be ignored by
        ' that setter.
        Me.FunctionalKeyForeColor = SyriZa.TTButtonForeColor
    End Sub

    ''' <summary>
    ''' Sizes and places textRect for Text in Font. Width is the measured single-line width plus 10,
    ''' and height is line height plus 10, multiplied by a word-wrapped line count when the text
    ''' overflows. Example: a 143x82 button, text 80 wide and 24 high, BottomCenter gives Width 90,
    ''' Height 34, X = (143-90)\2 = 26, Y = 82-5-34 = 43.
    ''' </summary>
    Private Sub CreateTextRectangle()
        ' A throwaway PictureBox supplies a Graphics for MeasureString; both are disposed right
        ' after.
        Dim measureBox As New PictureBox
        Dim actualNumOfLinesInByLabel As Integer

        Dim displayPictureBoxLabel As SizeF
        Using measureGraphics As Graphics = measureBox.CreateGraphics
            displayPictureBoxLabel = measureGraphics.MeasureString(Me.Text, Me.Font)
        End Using
        measureBox.Dispose()
        Dim result, division As Integer
        ' Rough line estimate, used only to decide single versus multiple lines. Example: width
        ' 300 on a 143-wide button: 300 DivRem 133 = 2, remainder 34, so result becomes 3.
        If (displayPictureBoxLabel.Width > (Me.Width - 20)) Then
            result = Math.DivRem(Convert.ToInt32(displayPictureBoxLabel.Width), (Me.Width - 10), division)
            If division > 0 Then
                result = result + 1
            End If
        Else
            result = 1
        End If

        If result > 1 Then
            actualNumOfLinesInByLabel = Convert.ToInt32(Math.Round(ComputeNumOfLinesInLabel(Me.Text, Me.Font) * displayPictureBoxLabel.Height, 0)) + 10
        Else
            actualNumOfLinesInByLabel = Convert.ToInt32(displayPictureBoxLabel.Height) + 10
        End If
        textRect.Height = actualNumOfLinesInByLabel
        textRect.Width = Convert.ToInt32(displayPictureBoxLabel.Width) + 10

        ' Every ContentAlignment value is handled, with a 5-pixel margin from whichever edges the
        ' alignment touches.
        Select Case Me.TextAlign
            Case System.Drawing.ContentAlignment.BottomCenter
                textRect.X = (Me.Width - Convert.ToInt32(textRect.Width)) \ 2
                textRect.Y = Me.Height - 5 - Convert.ToInt32(actualNumOfLinesInByLabel)

            Case System.Drawing.ContentAlignment.BottomLeft
                textRect.X = 5
                textRect.Y = Me.Height - 5 - Convert.ToInt32(actualNumOfLinesInByLabel)

            Case System.Drawing.ContentAlignment.BottomRight
                textRect.X = Me.Width - 5 - Convert.ToInt32(textRect.Width)
                textRect.Y = Me.Height - 5 - Convert.ToInt32(actualNumOfLinesInByLabel)

            Case System.Drawing.ContentAlignment.MiddleCenter
                textRect.X = (Me.Width - Convert.ToInt32(textRect.Width)) \ 2
                textRect.Y = (Me.Height - Convert.ToInt32(actualNumOfLinesInByLabel)) \ 2

            Case System.Drawing.ContentAlignment.MiddleLeft
                textRect.X = 5
                textRect.Y = (Me.Height - Convert.ToInt32(actualNumOfLinesInByLabel)) \ 2

            Case System.Drawing.ContentAlignment.MiddleRight
                textRect.X = (Me.Width) - 5 - Convert.ToInt32(textRect.Width)
                textRect.Y = (Me.Height - Convert.ToInt32(actualNumOfLinesInByLabel)) \ 2

            Case System.Drawing.ContentAlignment.TopCenter
                textRect.X = (Me.Width - Convert.ToInt32(textRect.Width)) \ 2
                textRect.Y = 5

            Case System.Drawing.ContentAlignment.TopLeft
                textRect.X = 5
                textRect.Y = 5

            Case System.Drawing.ContentAlignment.TopRight
                textRect.X = (Me.Width) - 5 - Convert.ToInt32(textRect.Width)
                textRect.Y = 5

        End Select
    End Sub

    ''' <summary>
    ''' Counts wrapped lines by walking the spaces: each segment from indexOffset to the next space
    ''' is measured, and once it exceeds Width - 20 a new line starts at the previous word. The
    ''' count starts at 1 and gains one more when no space is left, so a string with no spaces
    ''' returns 2. Msg must not be Nothing.
    ''' </summary>
    Private Function ComputeNumOfLinesInLabel(ByVal Msg As String, ByVal MsgFont As Font) As Integer
        Dim index As Integer = 0
        Dim oldIndex As Integer
        Dim measureString As String = String.Empty
        Dim measureBox As New PictureBox
        Dim actualNumOfLinesInByLabel As Integer = 1
        Dim g As Graphics = measureBox.CreateGraphics
        Dim indexOffset As Integer = 0

        oldIndex = index
        Do
            oldIndex = index
            ' index has been moved past the previous space, so the search continues after it.
            index = Msg.IndexOf(" "c, index)
            If index <> -1 Then
                measureString = Msg.Substring(indexOffset, index - indexOffset)
                index = index + 1
                If g.MeasureString(measureString, MsgFont).Width > Me.Width - 20 Then
                    ' The new line begins at the word that made the segment too wide.
                    indexOffset = oldIndex
                    actualNumOfLinesInByLabel = actualNumOfLinesInByLabel + 1
                End If
            Else
                'Last line
                actualNumOfLinesInByLabel = actualNumOfLinesInByLabel + 1
            End If
        Loop While index <> -1
        g.Dispose()
        measureBox.Dispose()
        Return actualNumOfLinesInByLabel
    End Function

#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Hidden so the designer does not write the blend into the form code. When no blend is set the
    ''' getter returns SyriZa.GradientWarning.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property BackColorGradient() As ColorBlend
        Get
            ' Lets painting code always receive a blend even when none was assigned.
            If Me.BackColorGradientVar Is Nothing Then
                Return SyriZa.GradientWarning
            End If
            Return Me.BackColorGradientVar
        End Get
        Set(ByVal value As ColorBlend)
            Me.BackColorGradientVar = value
        End Set
    End Property

    Public Property UseColorBrand() As Boolean
        Get
            Return Me.UseColorBrandVar
        End Get
        Set(ByVal Value As Boolean)
            Me.UseColorBrandVar = Value
        End Set
    End Property

    Public Property UseFixDimensions() As Boolean
        Get
            Return Me.UseFixDimensionsVar
        End Get
        Set(ByVal Value As Boolean)
            Me.UseFixDimensionsVar = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows rather than overrides, so only calls made through a TTButtonH reference are clamped;
    ''' the Resize handler enforces the fixed size for all other paths.
    ''' </summary>
    Public Shadows Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal Value As Size)
            If Me.UseFixDimensions Then
                If Value.Height <> 82 Then
                    Value.Height = 82
                End If
                If Value.Width <> 143 Then
                    Value.Width = 143
                End If
            End If
            MyBase.Size = Value
        End Set
    End Property

    ''' <summary>
    ''' Font, Text and TextAlign each rebuild textRect on set, replacing whatever the Resize handler
    ''' or ButtonTextRectangle put there.
    ''' </summary>
    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
            Me.CreateTextRectangle()
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Me.CreateTextRectangle()
        End Set
    End Property

    Public Overrides Property TextAlign() As System.Drawing.ContentAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            MyBase.TextAlign = Value
            Me.CreateTextRectangle()
        End Set
    End Property

    ''' <summary>
    ''' The setter stores ButtonForeColor first, so the FunctionalKeyForeColor equality check passes
    ''' and the key caption gets the same color.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return ButtonForeColor
        End Get
        Set(ByVal Value As Color)
            MyBase.ForeColor = Value
            Me.ButtonForeColor = Value
            Me.FunctionalKeyForeColor = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' ButtonBackColor records the normal color; GotFocus writes MyBase.BackColor directly, so this
    ''' record survives focus changes.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            Me.ButtonBackColor = Value
            Me.Refresh()
        End Set
    End Property

    Public Property FocusColor() As Color
        Get
            Return Me.ButtonFocusColor
        End Get
        Set(ByVal Value As Color)
            Me.ButtonFocusColor = Value
        End Set
    End Property

    Public Overridable Property FunctionalKeyText() As String
        Get
            Return Me.UserLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.UserLabel.Text = Value
        End Set
    End Property

    Public Overridable Property FunctionalKeyFont() As Font
        Get
            Return Me.UserLabel.Font
        End Get
        Set(ByVal Value As Font)
            Me.UserLabel.Font = Value
        End Set
    End Property

    Public Property FunctionalKeyLocation() As Point
        Get
            Return Me.UserLabel.Location
        End Get
        Set(ByVal Value As Point)
            Me.UserLabel.Location = Value
        End Set
    End Property

    Public Property FunctionalKeyForeColor() As Color
        Get
            Return Me.UserLabel.ForeColor
        End Get
        Set(ByVal Value As Color)
            ' Only a value equal to the current ForeColor is applied; any other color is silently
            ' ignored.
            If Value = Me.ForeColor Then Me.UserLabel.ForeColor = Value
        End Set
    End Property

    Public Property FunctionalKeyBackColor() As Color
        Get
            Return Me.UserLabel.BackColor
        End Get
        Set(ByVal Value As Color)
            ' LabelBackColor is recorded for LostFocus, as with ButtonBackColor.
            Me.UserLabel.BackColor = Value
            Me.LabelBackColor = Value
        End Set
    End Property

    Public Property FunctionalKeyFocusColor() As Color
        Get
            Return Me.LabelFocusColor
        End Get
        Set(ByVal Value As Color)
            Me.LabelFocusColor = Value
        End Set
    End Property

    Public Property FunctionalKeySize() As Size
        Get
            Return Me.UserLabel.Size
        End Get
        Set(ByVal Value As Size)
            Me.UserLabel.Size = Value
        End Set
    End Property

    Public Property FunctionalKeyAutoSize() As Boolean
        Get
            Return Me.UserLabel.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            Me.UserLabel.AutoSize = Value
        End Set
    End Property

    Public Property FunctionalKeyTextAlign() As ContentAlignment
        Get
            Return Me.UserLabel.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            Me.UserLabel.TextAlign = Value
        End Set
    End Property

    Public Property ButtonImageRectangle() As Rectangle
        Get
            Return Me.ImageRectangle
        End Get
        Set(ByVal Value As Rectangle)
            Me.ImageRectangle = Value
        End Set
    End Property

    Public Property ButtonTextRectangle() As Rectangle
        Get
            Return Me.textRect
        End Get
        Set(ByVal Value As Rectangle)
            Me.textRect = Value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing path becomes empty; the previous image is disposed before any reload, and a new
    ''' one is loaded only when the file exists, so a missing file leaves no image. Image.FromFile
    ''' keeps the file open until the image is disposed.
    ''' </summary>
    Public Property ButtonImage() As String
        Get
            Return Me.ButtonImageVar
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Value = String.Empty
            End If

            Me.ButtonImageVar = Value

            If Me.MyImage IsNot Nothing Then
                Me.MyImage.Dispose()
                Me.MyImage = Nothing
            End If

            If (Me.ButtonImageVar IsNot Nothing) AndAlso (Me.ButtonImageVar.Length <> 0) AndAlso (File.Exists(Me.ButtonImageVar)) Then
                Me.MyImage = Image.FromFile(Me.ButtonImageVar)
            End If
        End Set
    End Property

    Public Property ButtonImageAlign() As ContentAlignment
        Get
            Return Me.ImageAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            Me.ImageAlign = Value
        End Set
    End Property
#End Region

#Region "METHODS"

    Private Sub TTButton_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Writes the base and label colors directly so the stored normal colors stay intact for
        ' LostFocus.
        Me.UserLabel.BackColor = FunctionalKeyFocusColor
        MyBase.BackColor = FocusColor
    End Sub

    Private Sub TTButton_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        MyBase.BackColor = ButtonBackColor
        Me.UserLabel.BackColor = LabelBackColor
    End Sub

    Private Sub UserLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserLabel.Click
        ' Makes a click on the key label act as a click on the button itself.
        MyBase.PerformClick()
    End Sub

    ''' <summary>
    ''' With UseFixDimensions off nothing is adjusted. With it on, the size is pinned again and all
    ''' three layout rectangles and both string formats are reset; the fixed textRect then remains
    ''' until Text, Font or TextAlign is set again.
    ''' </summary>
    Private Sub TTButtonV_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.UseFixDimensions = False Then
            Exit Sub
        Else
            Width = 143
            Height = 82

            ImageRectangle.Location = New Point(37, 7)
            ImageRectangle.Size = New Size(130, 100)

            textRect.Location = New Point(6, 47)
            textRect.Size = New Size(130, 30)

            functionalKeyRect.Location = New Point(6, 7)
            functionalKeyRect.Size = New Size(100, 41)

            textAlignment.Alignment = StringAlignment.Center
            textAlignment.LineAlignment = StringAlignment.Center

            functionalKeyAlignment.Alignment = StringAlignment.Near
            functionalKeyAlignment.LineAlignment = StringAlignment.Center
        End If
    End Sub

    ''' <summary>
    ''' Base painting runs first, but the fills below cover the whole client area and hide it, back
    ''' color included.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)

        ' Disabled: flat dark gray with gray captions, and no image.
        If Not Me.Enabled Then
            pe.Graphics.FillRectangle(Brushes.DarkGray, Me.ClientRectangle)
            pe.Graphics.DrawString(Me.Text, Me.Font, Brushes.Gray, Me.textRect, Me.textAlignment)
            pe.Graphics.DrawString(Me.FunctionalKeyText, Me.FunctionalKeyFont, Brushes.Gray, Me.functionalKeyRect, Me.functionalKeyAlignment)
        Else

            If Me.Focused Then
                ' Focused: focus border color, then the brand or custom gradient, with
                ' FlatAppearance.BorderSize (5 by default) and -90 passed to TTGradientFill.
                Using borderBrush As New SolidBrush(SyriZa.TTButtonFocusBorderColor)
                    pe.Graphics.FillRectangle(borderBrush, Me.ClientRectangle)
                End Using
                If UseColorBrand = True Then
                    SyriZa.TTGradientFill(SyriZa.ColorBrand, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90.0!)
                Else
                    SyriZa.TTGradientFill(Me.BackColorGradient, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90.0!)
                End If
            Else
                ' Unfocused: the light gray gradient is used whatever UseColorBrand says.
                Using borderBrush As New SolidBrush(SyriZa.TTButtonBorderColor)
                    pe.Graphics.FillRectangle(borderBrush, Me.ClientRectangle)
                End Using
                SyriZa.TTGradientFill(SyriZa.TTButtonLightGrayGraduated, Me.ClientRectangle, pe.Graphics, Me.FlatAppearance.BorderSize, -90.0!)

            End If

            Using textBrush As New SolidBrush(Me.ButtonForeColor)
                pe.Graphics.DrawString(Me.Text, Me.Font, textBrush, Me.textRect, Me.textAlignment)
            End Using
            Using keyBrush As New SolidBrush(Me.FunctionalKeyForeColor)
                pe.Graphics.DrawString(Me.FunctionalKeyText, Me.FunctionalKeyFont, keyBrush, Me.functionalKeyRect, Me.functionalKeyAlignment)
            End Using

            ' The image is drawn after the captions, so it lies over them; any exception from
            ' DrawImage is swallowed so painting continues.
            If Not Me.ButtonImage Is Nothing AndAlso Not Me.ButtonImage.Equals(String.Empty) AndAlso Not MyImage Is Nothing Then
                Try
                    pe.Graphics.DrawImage(Me.MyImage, ButtonImageRectangle)
                Catch
                End Try
            End If
        End If
    End Sub

    Private Sub TTButtonH_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Me.hover = True
    End Sub

    Private Sub TTButtonH_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me.hover = False
    End Sub

#End Region

End Class
End Namespace
