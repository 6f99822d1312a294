Imports System.Drawing
Imports System.Windows.Forms

Namespace ValsaTra
    Public Class SyriZa

        Public Shared YELLOW_TT As Color = Color.FromArgb(255, 255, 209, 121)
        Public Shared BLUE_TT As Color = Color.FromArgb(255, 130, 150, 220)

        ''' <summary>
        ''' Used to control when initialized
        ''' </summary>
        Private Shared inited As Boolean = False

        ''' <summary>
        ''' Initial Gradient.
        ''' </summary>
        Private Shared ColorsGradient() As Color = {Color.FromArgb(255, 163, 186, 243), _
         Color.FromArgb(255, 58, 89, 136), Color.FromArgb(255, 19, 54, 96), Color.FromArgb(255, 19, 54, 96), Color.FromArgb(255, 88, 89, 136), Color.FromArgb(255, 163, 186, 243)}
        Private Shared ColorsGradientBlue() As Color = {Color.FromArgb(255, 90, 121, 168), _
         Color.FromArgb(255, 90, 121, 168), Color.FromArgb(255, 51, 86, 128), Color.FromArgb(255, 51, 86, 128), Color.FromArgb(255, 90, 121, 168), Color.FromArgb(255, 90, 121, 168)}
        Private Shared ColorsGradientDark() As Color = {Color.FromArgb(255, 80, 110, 150), _
         Color.FromArgb(255, 58, 89, 136), Color.FromArgb(255, 19, 54, 96), Color.FromArgb(255, 19, 54, 96), Color.FromArgb(255, 58, 89, 136), Color.FromArgb(255, 80, 110, 150)}
        Private Shared ColorsGradientDarker() As Color = {Color.FromArgb(255, 63, 86, 143), _
         Color.FromArgb(255, 58, 89, 136), Color.FromArgb(255, 0, 0, 48), Color.FromArgb(255, 0, 0, 48), Color.FromArgb(255, 58, 89, 136), Color.FromArgb(255, 63, 86, 143)}
        Private Shared ColorsGradientOrangeText() As Color = {Color.FromArgb(255, 255, 165, 0), _
         Color.FromArgb(255, 255, 255, 255)}
        Private Shared ColorsGradientOrangeButton() As Color = {Color.FromArgb(255, 255, 175, 20), _
         Color.FromArgb(255, 255, 255, 255)}
        Private Shared ColorsGradientOrangeBorder() As Color = {Color.FromArgb(255, 255, 255, 255), _
         Color.FromArgb(255, 255, 165, 0), Color.FromArgb(255, 255, 165, 0), Color.FromArgb(255, 255, 165, 0), Color.FromArgb(255, 255, 165, 0), Color.FromArgb(255, 255, 255, 255)}
        ''' <summary>
        ''' The last colour reads BackgroundColor while the shared fields are still being set up in
        ''' declaration order. BackgroundColor is declared further down, so this slot, like the last
        ''' slot of the Info, Help, Warning and Error arrays below, holds an empty Color until
        ''' init() overwrites index 2.
        ''' </summary>
        Private Shared ColorsGradientTitle() As Color = {Color.FromArgb(255, 90, 110, 170), _
         Color.FromArgb(255, 130, 150, 220), BackgroundColor}
        Private Shared ColorsGradientTitleBorder() As Color = {Color.FromArgb(255, 255, 255, 255), _
         Color.FromArgb(255, 130, 150, 220), Color.FromArgb(255, 130, 150, 220), Color.FromArgb(255, 130, 150, 220), Color.FromArgb(255, 130, 150, 220), Color.FromArgb(255, 255, 255, 255)}
        Private Shared ColorsGradientInfo() As Color = {Color.FromArgb(255, 90, 110, 170), _
         Color.FromArgb(255, 130, 150, 220), BackgroundColor}
        Private Shared ColorsGradientHelp() As Color = {Color.FromArgb(255, 50, 200, 50), _
         Color.FromArgb(255, 100, 200, 150), BackgroundColor}
        Private Shared ColorsGradientWarning() As Color = {Color.FromArgb(255, 255, 255, 0), _
         Color.FromArgb(255, 220, 240, 120), BackgroundColor}
        Private Shared ColorsGradientError() As Color = {Color.FromArgb(255, 255, 50, 50), _
         Color.FromArgb(255, 200, 120, 120), BackgroundColor}

        ''' <summary>
        ''' These stops pair with the six-colour arrays. On a 100-pixel run the colours land at 0,
        ''' 5, 15, 85, 95 and 100. The middle 70 pixels run between two equal colours and stay flat.
        ''' </summary>
        Private Shared ColorPositions1() As Single = {0.0F, 0.05F, 0.15F, 0.85F, 0.95F, 1.0F}
        Private Shared ColorPositions2() As Single = {0.0F, 1.0F}
        Private Shared ColorPositions3() As Single = {0.0F, 0.4F, 0.6F, 1.0F}
        ''' <summary>
        ''' These three-stop sets pair with three-colour arrays: 4 is used by the title, and 5 by
        ''' info, help, warning and error.
        ''' </summary>
        Private Shared ColorPositions4() As Single = {0.0F, 0.4F, 1.0F}
        Private Shared ColorPositions5() As Single = {0.0F, 0.6F, 1.0F}

        ''' <summary>
        ''' Creates an empty color's blend for Blue
        ''' </summary>
        Public Shared GradientBlue As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for Dark
        ''' </summary>
        Public Shared GradientDark As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for Darker
        ''' </summary>
        Public Shared GradientDarker As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for OrangeText
        ''' </summary>
        Public Shared GradientOrangeText As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for OrangeButtonText
        ''' </summary>
        Public Shared GradientOrangeButton As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for OrangeBorder
        ''' </summary>
        Public Shared GradientOrangeBorder As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for TTForms
        ''' </summary>
        Public Shared GradientTitle As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for TTForms Titles Border
        ''' </summary>
        Public Shared GradientTitleBorder As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for plates
        ''' </summary>
        Public Shared GradientPlate As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for plates text
        ''' </summary>
        Public Shared GradientPlateText As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for info
        ''' </summary>
        Public Shared GradientInfo As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for help
        ''' </summary>
        Public Shared GradientHelp As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for warning
        ''' </summary>
        Public Shared GradientWarning As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Creates an empty color's blend for error
        ''' </summary>
        Public Shared GradientError As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Background Color for Gradients and block form
        ''' </summary>
        Public Shared BackgroundColor As Color = Color.Black

        Public Shared MainColor As Color = Color.Black

        ''' <summary>
        ''' For creating Gray colors
        ''' </summary>
        Private Shared grayBase As Integer = 60

#Region "Graduated colors based on CorporateStyle"


        ''' <summary>
        ''' Gradient of Dark Gray
        ''' </summary>
        ''' <remarks>PALETTE 2 - darkgray</remarks>
        Public Shared TTFormDarkGrayGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Gradient of Light Gray
        ''' </summary>
        ''' <remarks>PALETTE 3 - lightgray</remarks>
        Public Shared TTButtonLightGrayGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Gradient of Medium Gray
        ''' </summary>
        ''' <remarks>PALETTE 4 - mediumgray</remarks>
        Public Shared TTMessageMediumGrayGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Gradiend of Brand Red
        ''' </summary>
        Public Shared TTBrandRedGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Gradiend of Brand Green
        ''' </summary>
        Public Shared TTBrandGreenGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

        ''' <summary>
        ''' Gradiend of Brand Cyan
        ''' </summary>
        Public Shared TTBrandCyanGraduated As Drawing2D.ColorBlend = New Drawing2D.ColorBlend


#End Region

#Region "Common Colores based on CorporateStyle"

        Public Shared TTFormForeColor As Color = Color.White
        Public Shared TTDisplayTitleForeColor As Color = Color.White

        ''' <summary>
        ''' grayBase is read once, when these fields are first set up. Changing it later does not
        ''' recolour them.
        ''' </summary>
        Public Shared TTButtonForeColor As Color = Color.FromArgb(255, grayBase, grayBase, grayBase)
        Public Shared TTDisplayValueForeColor As Color = Color.FromArgb(255, grayBase, grayBase, grayBase)

        Public Shared TTButtonFocusBorderColor As Color = Color.White
        Public Shared TTButtonBorderColor As Color = Color.FromArgb(255, grayBase, grayBase, grayBase)

        ''' <summary>
        ''' Light Gray
        ''' </summary>
        Public Shared TTDisplayLightGray As Color = Color.LightGray

#End Region


        ''' <summary>
        ''' Generates all the gradients in the application
        ''' </summary>
        Public Shared Sub init()
            ' Checks if the class is already initialized and just returns if it is.
            If inited Then
                ' Later calls do nothing. Call reinit() to push a changed BackgroundColor into the
                ' gradients.
                Exit Sub
            End If

            ' If it isn't initialized, initializes all the variables
            ColorsGradientTitle(2) = BackgroundColor
            ColorsGradientInfo(2) = BackgroundColor
            ColorsGradientHelp(2) = BackgroundColor
            ColorsGradientWarning(2) = BackgroundColor
            ColorsGradientError(2) = BackgroundColor

            ' Each Positions array must have as many entries as its Colors array, starting at 0
            ' and ending at 1. Otherwise a brush throws ArgumentException when the blend is
            ' assigned to it.
            GradientBlue.Positions = ColorPositions1
            GradientBlue.Colors = ColorsGradientBlue

            GradientDark.Positions = ColorPositions1
            GradientDark.Colors = ColorsGradientDark

            GradientDarker.Positions = ColorPositions1
            GradientDarker.Colors = ColorsGradientDarker

            GradientOrangeText.Positions = ColorPositions2
            GradientOrangeText.Colors = ColorsGradientOrangeText

            GradientOrangeButton.Positions = ColorPositions2
            GradientOrangeButton.Colors = ColorsGradientOrangeButton

            GradientOrangeBorder.Positions = ColorPositions1
            GradientOrangeBorder.Colors = ColorsGradientOrangeBorder

            GradientTitle.Positions = ColorPositions4
            GradientTitle.Colors = ColorsGradientTitle

            GradientTitleBorder.Positions = ColorPositions1
            GradientTitleBorder.Colors = ColorsGradientTitleBorder

            GradientPlate.Positions = ColorPositions1
            GradientPlate.Colors = ColorsGradientDarker

            GradientPlateText.Positions = ColorPositions2
            GradientPlateText.Colors = ColorsGradientOrangeText

            GradientInfo.Positions = ColorPositions5
            GradientInfo.Colors = ColorsGradientInfo

            GradientHelp.Positions = ColorPositions5
            GradientHelp.Colors = ColorsGradientHelp

            GradientWarning.Positions = ColorPositions5
            GradientWarning.Colors = ColorsGradientWarning

            GradientError.Positions = ColorPositions5
            GradientError.Colors = ColorsGradientError

            With TTFormDarkGrayGraduated
                .Positions = New Single() {0.0F, 0.8F, 1.0F}
                Dim colorLighter As Color = Color.FromArgb(255, 115, 115, 115)
                Dim colorDarker As Color = Color.FromArgb(255, 76, 76, 76)
                .Colors = New Color() {Color.Black, colorDarker, colorLighter}
            End With

            With TTButtonLightGrayGraduated
                .Positions = New Single() {0.0F, 0.8F, 1.0F}
                .Colors = New Color() {Color.DarkGray, _
                  Color.LightGray, Color.White}
            End With

            With TTMessageMediumGrayGraduated
                .Positions = New Single() {0.0F, 0.8F, 1.0F}
                .Colors = New Color() {Color.DimGray, _
                  Color.DarkGray, Color.LightGray}
            End With

            With TTBrandGreenGraduated
                .Positions = New Single() {0.0F, 0.6F, 1.0F}
                .Colors = New Color() {Color.FromArgb(255, 63, 156, 53), _
                  Color.FromArgb(255, 100, 200, 150), Color.FromArgb(255, 150, 200, 200)}
            End With

            With TTBrandRedGraduated
                .Positions = New Single() {0.0F, 0.6F, 1.0F}
                .Colors = New Color() {Color.FromArgb(255, 255, 80, 80), _
                  Color.FromArgb(255, 255, 130, 130), Color.FromArgb(255, 225, 180, 180)}
            End With

            With TTBrandCyanGraduated
                .Positions = New Single() {0.0F, 0.6F, 1.0F}
                .Colors = New Color() {Color.FromArgb(255, 170, 200, 230), _
                  Color.FromArgb(255, 100, 170, 220), Color.FromArgb(255, 60, 140, 200)}
            End With


            inited = True
        End Sub

        ''' <summary>
        ''' Reinitialize
        ''' </summary>
        Public Shared Sub reinit()
            ' Clearing the flag makes init() rebuild every gradient, including the BackgroundColor
            ' slots. The blend objects stay the same instances, so anything holding them sees the
            ' new values.
            inited = False
            init()
        End Sub


        ''' <summary>
        ''' Generates the gradient brush
        ''' </summary>
        ''' <param name="area">Area of the gradient</param>
        ''' <param name="gradient">Color blend to use for the gradient</param>
        ''' <param name="angle">Angle of the gradient</param>
        ''' <returns>A gradient brush</returns>
        Public Shared Function GetGradient(ByVal area As RectangleF, ByVal gradient As Drawing2D.ColorBlend, ByVal angle As Single) As Drawing2D.LinearGradientBrush
            ' The two black end colours are placeholders that InterpolationColors replaces. The
            ' angle is in degrees, measured clockwise from the x axis. Call init() before passing
            ' one of these blends. The caller owns the returned brush and should dispose it.
            Dim gradientBrush As New Drawing2D.LinearGradientBrush(area, Color.Black, Color.Black, angle)
            gradientBrush.InterpolationColors = gradient
            Return gradientBrush
        End Function


        ''' <summary>
        ''' Fills the region passed as argument with a gradient, leaving a border of the size passed by parameter unfilled
        ''' </summary>
        ''' <param name="b">Gradient to apply</param>
        ''' <param name="area">Rectangle to be gradiented</param>
        ''' <param name="g">Graphics where the rectangle is located</param>
        ''' <param name="border">Size of the border to leave uncolored</param>
        ''' <param name="angle">Angle of the gradient</param>
        Public Shared Sub TTGradientFill(ByVal b As Drawing2D.ColorBlend, ByVal area As RectangleF, ByVal g As Graphics, ByVal border As Single, ByVal angle As Single)
            ' Checks if the figure is too small
            If Not isRegionOK(area) Then
                Exit Sub
            End If

            ' Creates a new rectangle, smaller by the border, for the gradient
            Dim rGradient As RectangleF = area
            ' A negative inflation shrinks each side, so 100 x 40 with a border of 2 becomes 96 x
            ' 36, moved in by 2. A border of 20 or more on that area leaves no height, and nothing
            ' is drawn. A negative border enlarges the fill instead.
            rGradient.Inflate(-border, -border)

            ' Checks again
            If isRegionOK(rGradient) Then
                ' Draws the gradient
                Using gradientBrush As Drawing2D.LinearGradientBrush = GetGradient(rGradient, b, angle)
                    g.FillRectangle(gradientBrush, rGradient)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Checks if the rectangle is on a min size (NOT 0, which makes the program go crazy)
        ''' </summary>
        ''' <param name="r">Rectangle to be checked</param>
        ''' <returns>True if the rectangle is OK, false if it's invalid</returns>
        Public Shared Function isRegionOK(ByVal r As Rectangle) As Boolean
            If r.Width <= 0 OrElse r.Height <= 0 Then Return False Else Return True
        End Function
        Public Shared Function isRegionOK(ByVal r As RectangleF) As Boolean
            ' The check is written as Not (> 0), so NaN sizes are rejected as well as zero and
            ' negative ones.
            If Not (r.Width > 0) OrElse Not (r.Height > 0) Then Return False Else Return True
        End Function

        ''' <summary>
        ''' Converts a contentalignment into a stringalignment for the stringformat
        ''' </summary>
        ''' <param name="alignment">Current alignment</param>
        ''' <returns>String format</returns>
        Public Shared Function ContentToStringAlignment(ByVal alignment As ContentAlignment) As Drawing.StringFormat
            Dim lFormat As New StringFormat
            ' NoWrap and NoClip are added to the default flags. The caller owns the returned
            ' StringFormat and should dispose it.
            lFormat.FormatFlags = lFormat.FormatFlags Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip


            If alignment = ContentAlignment.TopCenter Or alignment = ContentAlignment.TopLeft Or alignment = ContentAlignment.TopRight Then lFormat.LineAlignment = StringAlignment.Near
            If alignment = ContentAlignment.MiddleCenter Or alignment = ContentAlignment.MiddleLeft Or alignment = ContentAlignment.MiddleRight Then lFormat.LineAlignment = StringAlignment.Center
            If alignment = ContentAlignment.BottomCenter Or alignment = ContentAlignment.BottomLeft Or alignment = ContentAlignment.BottomRight Then lFormat.LineAlignment = StringAlignment.Far

            If alignment = ContentAlignment.TopLeft Or alignment = ContentAlignment.MiddleLeft Or alignment = ContentAlignment.BottomLeft Then lFormat.Alignment = StringAlignment.Near
            If alignment = ContentAlignment.TopCenter Or alignment = ContentAlignment.MiddleCenter Or alignment = ContentAlignment.BottomCenter Then lFormat.Alignment = StringAlignment.Center
            If alignment = ContentAlignment.TopRight Or alignment = ContentAlignment.MiddleRight Or alignment = ContentAlignment.BottomRight Then lFormat.Alignment = StringAlignment.Far

            Return lFormat
        End Function

        ''' <summary>
        ''' Converts a stringalignment into a contentalignment
        ''' </summary>
        ''' <param name="format">String alignment</param>
        ''' <returns>Content alignment</returns>
        Public Shared Function StringToContentAlignment(ByVal format As StringFormat) As ContentAlignment
            ' Only Alignment and LineAlignment are read. The nine tests cover every combination of
            ' the three StringAlignment values. format must not be Nothing.
            If format.Alignment = StringAlignment.Near And format.LineAlignment = StringAlignment.Near Then Return ContentAlignment.TopLeft
            If format.Alignment = StringAlignment.Center And format.LineAlignment = StringAlignment.Near Then Return ContentAlignment.TopCenter
            If format.Alignment = StringAlignment.Far And format.LineAlignment = StringAlignment.Near Then Return ContentAlignment.TopRight

            If format.Alignment = StringAlignment.Near And format.LineAlignment = StringAlignment.Center Then Return ContentAlignment.MiddleLeft
            If format.Alignment = StringAlignment.Center And format.LineAlignment = StringAlignment.Center Then Return ContentAlignment.MiddleCenter
            If format.Alignment = StringAlignment.Far And format.LineAlignment = StringAlignment.Center Then Return ContentAlignment.MiddleRight

            If format.Alignment = StringAlignment.Near And format.LineAlignment = StringAlignment.Far Then Return ContentAlignment.BottomLeft
            If format.Alignment = StringAlignment.Center And format.LineAlignment = StringAlignment.Far Then Return ContentAlignment.BottomCenter
            If format.Alignment = StringAlignment.Far And format.LineAlignment = StringAlignment.Far Then Return ContentAlignment.BottomRight

        End Function

        ''' <summary>
        ''' Fills the given, area with gradient, making it round. It disobeys the gradient's angles.
        ''' </summary>
        ''' <param name="gradient">Gradient to fill the space with</param>
        ''' <param name="area">Reactangle to be drawn</param>
        ''' <param name="g">Graphics where the rectangle is located</param>
        Public Shared Sub TTRoundFill(ByRef gradient As Drawing2D.ColorBlend, ByVal area As RectangleF, ByVal g As Graphics)
            ' Checks if the region is OK
            If Not isRegionOK(area) Then
                Exit Sub
            End If

            ' Creates a new path to fill the gradient
            Dim path As New Drawing2D.GraphicsPath
            Dim r As RectangleF = area

            ' Increases the size of the circle and sets it to it's own center
            Dim radius As Integer = CInt(Math.Max(r.Width, r.Height))
            radius *= 2
            ' Inflate adds to every side, so the width becomes 2 * radius - width. Example: a 100
            ' x 40 area gives radius 200 and inflates by 100 and 160, ending at 300 x 360 with the
            ' same centre. The ellipse is then large enough to cover the area's corners.
            r.Inflate(radius - r.Width, radius - r.Height)

            ' Draws the ellipse and sets the gradient
            If isRegionOK(r) Then path.AddEllipse(r)
            Dim pGradient As New Drawing2D.PathGradientBrush(path)
            ' The highlight sits at the horizontal middle, a fifth of the way down. A 100 x 40
            ' area at (0,0) puts it at (50, 8). For a path brush, blend position 0 lies on the
            ' ellipse edge and position 1 at this centre point.
            pGradient.CenterPoint = New Point(CInt((area.Width / 2) + area.Left), CInt((area.Height / 5) + area.Top))

            ' Fills the ramaining region
            pGradient.InterpolationColors = gradient
            g.FillRectangle(pGradient, r)
            pGradient.Dispose()
            path.Dispose()

        End Sub

#Region "RENTADEX Versions for gradient background"
        ''' <summary>
        ''' This holds the same ColorBlend object as TTBrandRedGraduated, which is declared above
        ''' and so already created. It has no gradient until init() fills it, and red stays the
        ''' brand until SetBrandingColor picks another.
        ''' </summary>
        Private Shared _colorBrand As Drawing2D.ColorBlend = TTBrandRedGraduated
        Public Shared Property ColorBrand() As Drawing2D.ColorBlend
            Get
                Return _colorBrand
            End Get
            Set(ByVal value As Drawing2D.ColorBlend)
                _colorBrand = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Converts plain text into displayable cool text using the given font and creates a superscript
        ''' </summary>
        ''' <param name="text">Text to be converted</param>
        ''' <param name="textFont">Font of the string</param>
        ''' <param name="superscript">Superscript</param>
        ''' <param name="subscript">subscript</param>
        ''' <param name="sFont">Font of the superscript/subscript</param>
        ''' <param name="place">Place rectangle where the string needs to be adjusted to, a margin of 10 pixels on each side won't be used</param> 
        ''' <param name="ca">content aligment property</param>
        ''' <returns>A graphicspath ready to be drawn in a graphics</returns>
        Public Shared Function DrawString(ByVal text As String, ByVal textFont As Font, ByVal superscript As String, ByVal subscript As String, ByVal sFont As Font, ByVal place As Rectangle, ByVal ca As ContentAlignment) As Drawing2D.GraphicsPath

            Dim path As New Drawing2D.GraphicsPath

            Dim stringFormat As New Drawing.StringFormat
            stringFormat.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            stringFormat.Alignment = StringAlignment.Center
            stringFormat.LineAlignment = StringAlignment.Center

            Dim measureBox As New PictureBox()
            Dim measureGraphics As Graphics = measureBox.CreateGraphics()
            ' AddString takes the em size in world units, not points, so the point size is
            ' converted with the vertical DPI. 12 pt at 96 DPI gives 12 * 96 / 72 = 16.
            Dim fontSize As Single = measureGraphics.DpiY * textFont.Size / 72
            path.AddString(text, textFont.FontFamily, textFont.Style, fontSize, place, stringFormat)

            ' These bounds are taken before the superscript and subscript are added, so both are
            ' placed relative to the main text only.
            Dim r As RectangleF = path.GetBounds

            ' superscript must not be Nothing, because Equals is called on it. Pass "" to omit it;
            ' the same applies to subscript.
            If Not superscript.Equals("") Then
                Dim sPath As New Drawing2D.GraphicsPath
                ' This temporary path is measured at sFont.Size in points. The text itself is
                ' added below at the converted pixel size, and sr only supplies the offsets.
                sPath.AddString(superscript, sFont.FontFamily, sFont.Style, sFont.Size, New Point, stringFormat)
                Dim sr As RectangleF = sPath.GetBounds
                sPath.Dispose()
                ' The centred format puts the string's middle on the origin point. Half the
                ' measured width is therefore added so the text starts just right of the main
                ' text.
                sr.X = r.Right + ((sr.Width / 2) + 1)
                ' The superscript rises a quarter of its measured height above the top of the main
                ' text. The subscript below mirrors this under the bottom.
                sr.Y = r.Top - (sr.Height / 4) + 1
                Dim sFontSize As Single = measureGraphics.DpiY * sFont.Size / 72
                path.AddString(superscript, sFont.FontFamily, sFont.Style, sFontSize, sr.Location, stringFormat)
            End If


            If Not subscript.Equals("") Then
                Dim sPath As New Drawing2D.GraphicsPath
                sPath.AddString(subscript, sFont.FontFamily, sFont.Style, sFont.Size, New Point, stringFormat)
                Dim sr As RectangleF = sPath.GetBounds
                sPath.Dispose()
                sr.X = r.Right + ((sr.Width / 2) + 1)
                sr.Y = r.Bottom + ((sr.Height / 4) - 1)
                Dim sFontSize As Single = measureGraphics.DpiY * sFont.Size / 72
                path.AddString(subscript, sFont.FontFamily, sFont.Style, sFontSize, sr.Location, stringFormat)
            End If
            measureGraphics.Dispose()
            measureBox.Dispose()
            stringFormat.Dispose()



            Dim mtx As New Drawing2D.Matrix
            Dim w As Integer
            Dim h As Integer
            Dim x As Integer = 0
            Dim y As Integer = 0
            ' w and h come from the finished path, so the main text, superscript and subscript are
            ' aligned as one block.
            w = Convert.ToInt32(Math.Ceiling(path.GetBounds.Width))
            h = Convert.ToInt32(Math.Ceiling(path.GetBounds.Height))

            ' The usable box loses 10 pixels on each side. (0,0,200,60) becomes (10,10,180,40).
            place = New Rectangle(place.X + 10, place.Y + 10, place.Width - 20, place.Height - 20)
            'Alineación del Label
            Select Case ca
                ' Example: a 120 x 20 path in that 180 x 40 box with MiddleCenter gets x = 30 and
                ' y = 10. A path larger than the box gets negative offsets and overhangs it.
                Case ContentAlignment.TopLeft : x = 0 : y = 0
                Case ContentAlignment.MiddleLeft : x = 0 : y = (place.Height - h) \ 2
                Case ContentAlignment.BottomLeft : x = 0 : y = (place.Height - h)

                Case ContentAlignment.TopRight : x = place.Width - w : y = 0
                Case ContentAlignment.MiddleRight : x = place.Width - w : y = (place.Height - h) \ 2
                Case ContentAlignment.BottomRight : x = place.Width - w : y = place.Height - h

                Case ContentAlignment.TopCenter : x = (place.Width - w) \ 2 : y = 0
                Case ContentAlignment.MiddleCenter : x = (place.Width - w) \ 2 : y = (place.Height - h) \ 2
                Case ContentAlignment.BottomCenter : x = (place.Width - w) \ 2 : y = place.Height - h
            End Select

            ' This moves the path's bounding-box corner onto the box's corner, and the second
            ' translation then adds the alignment offset.
            mtx.Translate(path.GetBounds.X * -1 + place.X, path.GetBounds.Y * -1 + place.Y)
            mtx.Translate(x, y)
            path.Transform(mtx)

            Return path
        End Function

        ''' <summary>
        ''' Given the area of the original Avail'.Size and the source.Size, Returns a rectangle that will enable the image to best fit in the available space.
        ''' </summary>
        ''' <param name="destination">Area in which the image needs to fit</param>
        ''' <param name="source">Size of the image</param>
        ''' <param name="sizeFactor">Multiply factor for the image size</param>
        ''' <returns>A rectangle that makes the image best fit in the box</returns>
        Public Shared Function BestFit(ByVal destination As Size, ByVal source As SizeF, ByVal sizeFactor As Single) As Rectangle
            ' A negative factor becomes 0.001. Zero is kept and gives an empty rectangle.
            If sizeFactor < 0 Then sizeFactor = 0.001F

            Dim x As Integer, y As Integer
            Dim size As New Size

            ' Example: destination 200 x 100, source 400 x 400. The scaled width is 400 * (100 /
            ' 400) = 100, which is under 200, so the size is 100 x 100 and x = 50, y = 0. The
            ' source needs a positive width and height, since both are used as divisors.
            If destination.Width > destination.Height Then
                If (source.Width * (destination.Height / source.Height)) < destination.Width Then
                    size.Height = destination.Height
                    size.Width = CInt((source.Width * (destination.Height / source.Height)))
                Else
                    size.Width = destination.Width
                    size.Height = CInt((source.Height * (destination.Width / source.Width)))
                End If
            Else
                If (source.Height * (destination.Width / source.Width)) > destination.Height Then
                    size.Height = destination.Height
                    size.Width = CInt((source.Width * (destination.Height / source.Height)))
                Else
                    size.Width = destination.Width
                    size.Height = CInt((source.Height * (destination.Width / source.Width)))
                End If
            End If
            size.Width = CInt(size.Width * sizeFactor)
            size.Height = CInt(size.Height * sizeFactor)

            'Alineación del Label
            If destination.Width = size.Width Then x = 0 Else x = CInt((destination.Width - size.Width) / 2)
            If destination.Height = size.Height Then y = 0 Else y = CInt((destination.Height - size.Height) / 2)

            ' The rectangle is relative to destination's origin. CInt rounds halves to even, so a
            ' 101-pixel gap gives x = CInt(50.5) = 50. A factor above 1 can make the size exceed
            ' destination and the offsets negative.
            Dim place As New Rectangle(x, y, size.Width, size.Height)

            Return place
        End Function

        ''' <summary>
        ''' Matching ignores case through ToUpper, and the first name found wins. A name containing
        ''' none of them leaves ColorBrand unchanged. LogoName must not be Nothing. The shared blend
        ''' objects are assigned, so a later reinit() shows through ColorBrand.
        ''' </summary>
        Public Shared Sub SetBrandingColor(ByVal LogoName As String)

            If LogoName.ToUpper.Contains("RENTADEX") Then
                ColorBrand = SyriZa.TTBrandGreenGraduated
            ElseIf LogoName.ToUpper.Contains("QUATENOR") Then
                ColorBrand = SyriZa.TTBrandRedGraduated
            ElseIf LogoName.ToUpper.Contains("SELLATIX") Then
                ColorBrand = SyriZa.TTBrandCyanGraduated
            End If


        End Sub

    End Class
End Namespace
