' Builds a horizontal readout panel with three areas separated by two fixed vertical lines: a
' title on the left, a value in the middle and a measure unit on the right. PrincipalContainer
' divides the panel at the first line, and SecondaryContainer sits in its right half and divides
' that at the second line. Both line positions are given in pixels from the panel's left edge. The
' requested values are stored and applied again whenever the Size property is set. The title and
' the unit can each show a small raised text, a small lowered text, or both, placed just after the
' main text by the two Reload methods. When the panel gets focus, it passes focus on to a
' neighbouring input control.
Namespace ValsaTra
Public Class TTHorizontalDisplay
    Inherits Panel

#Region " Private variables:"

    ''' <summary>
    ''' Panel1 holds the three title labels, and Panel2 holds SecondaryContainer.
    ''' </summary>
    Private WithEvents PrincipalContainer As SplitContainer
    ''' <summary>
    ''' Panel1 holds ValueLabel, and Panel2 holds the three unit labels.
    ''' </summary>
    Private WithEvents SecondaryContainer As SplitContainer

    Private WithEvents TitleLabel As Label
    ''' <summary>
    ''' These are the small raised and lowered texts drawn right after TitleLabel;
    ''' TitleHasExponentVar decides which of them is visible.
    ''' </summary>
    Private WithEvents ExpTitleLabel As Label
    Private WithEvents FootTitleLabel As Label
    Private WithEvents MeasureUnitLabel As Label
    Private WithEvents ExpMeasureUnitLabel As Label
    Private WithEvents FootMeasureUnitLabel As Label
    Private WithEvents ValueLabel As Label

    ''' <summary>
    ''' Both modes start as NONE, the enum's zero value, so the small labels stay hidden until a
    ''' mode is set.
    ''' </summary>
    Private TitleHasExponentVar As enTypeExpOrFoot
    Private MeasureUnitHasExponentVar As enTypeExpOrFoot
    ''' <summary>
    ''' These hold the last requested line positions, before clamping, measured from the panel's
    ''' left edge; the Size setter applies them again after a resize.
    ''' </summary>
    Private FirstLinePosVar As Integer
    Private SecondLinePosVar As Integer

#End Region

#Region " NonBrowsable properties:"


#End Region

#Region " Categorized properties:"
#Region " Title properties:"
    ''' <summary>
    ''' Picks which small labels show beside a text: EXPONENT shows the raised one aligned to the
    ''' text's top, FOOTER shows the lowered one aligned to its bottom, and BOTH shows the two
    ''' stacked at the same left edge.
    ''' </summary>
    Public Enum enTypeExpOrFoot
        NONE = 0
        EXPONENT = 1
        FOOTER = 2
        BOTH = 3
    End Enum
#End Region

#End Region

#Region " Shadowed properties:"

#End Region

#Region " Private methods:"
    ''' <summary>
    ''' This must run before CreateSecondaryContainer, because the second line is computed from the
    ''' first and SecondaryContainer is placed inside this container's Panel2.
    ''' </summary>
    Private Sub CreatePrincipalContainer()
        Me.PrincipalContainer = New Global.System.Windows.Forms.SplitContainer

        Me.Controls.Add(Me.PrincipalContainer)
        Me.PrincipalContainer.TabStop = False
        Me.PrincipalContainer.SplitterWidth = 1
        Me.PrincipalContainer.Dock = Global.System.Windows.Forms.DockStyle.Fill
        ' This puts the first line at half the width, for example 360 \ 2 = 180, and also stores
        ' 180 so a later resize applies it again.
        Me.FirstLinePosition = ((Me.Width \ 2))
        Me.PrincipalContainer.Panel1MinSize = 0
        Me.PrincipalContainer.Panel2MinSize = 0
        ' This 30 pt bold font is set on the panel itself, so TitleLabel, MeasureUnitLabel and
        ' ValueLabel inherit it because they set no font of their own.
        Me.Font = New Global.System.Drawing.Font("Arial", 30.0!, _
                                                System.Drawing.FontStyle.Bold)
        ' The user cannot drag the splitter, so the lines move only through FirstLinePosition,
        ' SecondLinePosition and Size.
        Me.PrincipalContainer.IsSplitterFixed = True
        Me.PrincipalContainer.Panel1.BackColor = System.Drawing.Color.Silver

    End Sub
    Private Sub CreateSecondaryContainer()
        Me.SecondaryContainer = New Global.System.Windows.Forms.SplitContainer
        Me.PrincipalContainer.Panel2.Controls.Add(Me.SecondaryContainer)
        Me.SecondaryContainer.TabStop = False
        Me.SecondaryContainer.Panel1.BackColor = Color.Black
        Me.SecondaryContainer.Panel2.BackColor = Color.Silver
        Me.SecondaryContainer.SplitterWidth = 1
        Me.SecondaryContainer.Dock = DockStyle.Fill
        ' The second line lands halfway across what is left; with the first line at 180 and Panel2
        ' 176 wide, it goes to 180 + 88 = 268.
        Me.SecondLinePosition = (Me.FirstLinePosition + (Me.PrincipalContainer.Panel2.Width \ 2))
        Me.SecondaryContainer.Panel1MinSize = 0
        Me.SecondaryContainer.Panel2MinSize = 0
        Me.SecondaryContainer.IsSplitterFixed = True
    End Sub
    Private Sub CreateTitleLabel()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.PrincipalContainer.Panel1.Controls.Add(Me.TitleLabel)
        Me.TitleLabel.Location = New System.Drawing.Point(3, 12)
        Me.TitleLabel.Text = "Title"
        Me.TitleLabel.Dock = DockStyle.Left
        Me.TitleLabel.AutoSize = True
    End Sub
    ''' <summary>
    ''' The explicit 12 pt font keeps this small label from inheriting the panel's 30 pt font; the
    ''' same holds for the other three small labels.
    ''' </summary>
    Private Sub CreateExpTitleLabel()
        Me.ExpTitleLabel = New System.Windows.Forms.Label()
        Me.PrincipalContainer.Panel1.Controls.Add(Me.ExpTitleLabel)
        Me.ExpTitleLabel.AutoSize = True
        Me.ExpTitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.ExpTitleLabel.Text = "-1"
    End Sub
    Private Sub CreateFootTitleLabel()
        Me.FootTitleLabel = New System.Windows.Forms.Label()
        Me.PrincipalContainer.Panel1.Controls.Add(Me.FootTitleLabel)
        Me.FootTitleLabel.AutoSize = True
        Me.FootTitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.FootTitleLabel.Text = "-1"
    End Sub

    Private Sub CreateMeasureUnitLabel()
        Me.MeasureUnitLabel = New System.Windows.Forms.Label()
        Me.SecondaryContainer.Panel2.Controls.Add(Me.MeasureUnitLabel)
        Me.MeasureUnitLabel.Location = New System.Drawing.Point(3, 12)
        Me.MeasureUnitLabel.Text = "Unit"
        Me.MeasureUnitLabel.Dock = DockStyle.Left
        Me.MeasureUnitLabel.AutoSize = True
    End Sub

    Private Sub CreateExpMeasureUnitLabel()
        Me.ExpMeasureUnitLabel = New System.Windows.Forms.Label()
        Me.SecondaryContainer.Panel2.Controls.Add(Me.ExpMeasureUnitLabel)
        Me.ExpMeasureUnitLabel.AutoSize = True
        Me.ExpMeasureUnitLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.ExpMeasureUnitLabel.Text = "-1"
    End Sub

    Private Sub CreateFootMeasureUnitLabel()
        Me.FootMeasureUnitLabel = New System.Windows.Forms.Label()
        Me.SecondaryContainer.Panel2.Controls.Add(Me.FootMeasureUnitLabel)
        Me.FootMeasureUnitLabel.AutoSize = True
        Me.FootMeasureUnitLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.FootMeasureUnitLabel.Text = "-1"
    End Sub

    ''' <summary>
    ''' Docked to fill SecondaryContainer.Panel1 without AutoSize, so ValueTextAlign centres the
    ''' text in the whole middle area.
    ''' </summary>
    Private Sub CreateValueLabel()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.SecondaryContainer.Panel1.Controls.Add(Me.ValueLabel)
        Me.ValueLabel.AutoSize = False
        Me.ValueLabel.Dock = DockStyle.Fill
        Me.ValueLabel.TextAlign = ContentAlignment.MiddleCenter
        Me.ValueLabel.Text = "---"
        Me.ValueLabel.ForeColor = Color.White
    End Sub

    ''' <summary>
    ''' Places the raised and lowered title labels from the measured size of the title text; it runs
    ''' again whenever the title's text, font or location, the mode, or a small label's font
    ''' changes.
    ''' </summary>
    Private Sub ReloadExpAndFootTitlePosition()
        ' The property setters call this method, so it exits without doing anything if any of the
        ' three labels is missing.
        If Me.ExpTitleLabel Is Nothing Or Me.FootTitleLabel Is Nothing Or Me.TitleLabel Is Nothing Then Exit Sub

        ' The PictureBox exists only to supply a Graphics for MeasureString, and both objects are
        ' disposed at the end of the method.
        Dim PictureBox As New PictureBox
        Dim PanelGraphics As Graphics = PictureBox.CreateGraphics
        Dim StringSize As SizeF = PanelGraphics.MeasureString(Me.TitleLabel.Text, Me.TitleLabel.Font)
        Select Case Me.TitleHasExponentVar

            Case enTypeExpOrFoot.EXPONENT
                Me.ExpTitleLabel.Top = Me.TitleLabel.Top
                ' The raised label starts 2 px to the right of the measured end of the title text.
                Me.ExpTitleLabel.Left = CInt(Me.TitleLabel.Left + StringSize.Width) + 2
                Me.ExpTitleLabel.Visible = True
                Me.FootTitleLabel.Visible = False

            Case enTypeExpOrFoot.FOOTER
                Dim FootHeight As Single = PanelGraphics.MeasureString(Me.FootTitleLabel.Text, Me.FootTitleLabel.Font).Height
                ' This aligns the bottoms: with the title at Top 12, its text 46 px high and the
                ' footer text 19 px high, the footer's Top is 12 + 46 − 19 = 39.
                Me.FootTitleLabel.Top = CInt(Me.TitleLabel.Top + StringSize.Height - FootHeight)
                Me.FootTitleLabel.Left = CInt(Me.TitleLabel.Left + StringSize.Width) + 2
                Me.FootTitleLabel.Visible = True
                Me.ExpTitleLabel.Visible = False

            Case enTypeExpOrFoot.NONE
                Me.ExpTitleLabel.Visible = False
                Me.FootTitleLabel.Visible = False

            ' Both small labels get the same Left, so they sit one above the other just after the
            ' title.
            Case enTypeExpOrFoot.BOTH
                Me.ExpTitleLabel.Top = Me.TitleLabel.Top
                Me.ExpTitleLabel.Left = CInt(Me.TitleLabel.Left + StringSize.Width) + 2
                Me.ExpTitleLabel.Visible = True
                Dim FootHeight As Single = PanelGraphics.MeasureString(Me.FootTitleLabel.Text, Me.FootTitleLabel.Font).Height
                Me.FootTitleLabel.Top = CInt(Me.TitleLabel.Top + StringSize.Height - FootHeight)
                Me.FootTitleLabel.Left = CInt(Me.TitleLabel.Left + StringSize.Width) + 2
                Me.FootTitleLabel.Visible = True

        End Select
        PanelGraphics.Dispose()
        PictureBox.Dispose()
    End Sub

    ''' <summary>
    ''' This mirrors the title method for the unit labels, except that the small labels start 3 px
    ''' to the left of the measured text end instead of 2 px to the right.
    ''' </summary>
    Private Sub ReloadExpAndFootMeasureUnitPosition()
        If Me.ExpMeasureUnitLabel Is Nothing Or Me.FootMeasureUnitLabel Is Nothing Or Me.MeasureUnitLabel Is Nothing Then Exit Sub

        Dim PictureBox As New PictureBox
        Dim PanelGraphics As Graphics = PictureBox.CreateGraphics
        Dim StringSize As SizeF = PanelGraphics.MeasureString(Me.MeasureUnitLabel.Text, Me.MeasureUnitLabel.Font)

        Select Case Me.MeasureUnitHasExponentVar

            Case enTypeExpOrFoot.EXPONENT
                Me.ExpMeasureUnitLabel.Top = Me.MeasureUnitLabel.Top
                Me.ExpMeasureUnitLabel.Left = CInt(Me.MeasureUnitLabel.Left + StringSize.Width) - 3
                Me.ExpMeasureUnitLabel.Visible = True
                Me.FootMeasureUnitLabel.Visible = False

            Case enTypeExpOrFoot.FOOTER
                Dim FootHeight As Single = PanelGraphics.MeasureString(Me.FootMeasureUnitLabel.Text, Me.FootMeasureUnitLabel.Font).Height
                Me.FootMeasureUnitLabel.Top = CInt(Me.MeasureUnitLabel.Top + StringSize.Height - FootHeight)
                Me.FootMeasureUnitLabel.Left = CInt(Me.MeasureUnitLabel.Left + StringSize.Width) - 3
                Me.FootMeasureUnitLabel.Visible = True
                Me.ExpMeasureUnitLabel.Visible = False

            Case enTypeExpOrFoot.NONE
                Me.ExpMeasureUnitLabel.Visible = False
                Me.FootMeasureUnitLabel.Visible = False

            Case enTypeExpOrFoot.BOTH
                Me.ExpMeasureUnitLabel.Top = Me.MeasureUnitLabel.Top
                Me.ExpMeasureUnitLabel.Left = CInt(Me.MeasureUnitLabel.Left + StringSize.Width) - 3
                Me.ExpMeasureUnitLabel.Visible = True
                Dim FootHeight As Single = PanelGraphics.MeasureString(Me.FootMeasureUnitLabel.Text, Me.FootMeasureUnitLabel.Font).Height
                Me.FootMeasureUnitLabel.Top = CInt(Me.MeasureUnitLabel.Top + StringSize.Height - FootHeight)
                Me.FootMeasureUnitLabel.Left = CInt(Me.MeasureUnitLabel.Left + StringSize.Width) - 3
                Me.FootMeasureUnitLabel.Visible = True

        End Select
        PanelGraphics.Dispose()
        PictureBox.Dispose()

    End Sub

    ''' <summary>
    ''' Sends focus from the inner container back to the panel, which then runs the GotFocus handler
    ''' below.
    ''' </summary>
    Private Sub PrincipalContainer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrincipalContainer.GotFocus
        Me.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The panel never keeps focus: this handler moves it to a control that can take focus and has
    ''' TabStop set. It skips controls of type TTDisplayValue, TTHorizontalDisplay and
    ''' TTHistogramDisplay. Siblings are searched first, then a wrap-around or the grandparent's
    ''' controls.
    ''' </summary>
    Private Sub TTHorizontalDisplay_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

        If Not Me.Parent Is Nothing Then

            For Each Control As Control In Me.Parent.Controls
                If Not TypeOf Control Is TTDisplayValue And Not TypeOf Control Is TTHorizontalDisplay And Not TypeOf Control Is TTHistogramDisplay Then
                    If Control.CanFocus = True And Control.TabStop = True Then
                        ' This picks the first match in Controls collection order, not the lowest
                        ' TabIndex. Only controls above this TabIndex qualify.
                        ' For example, TabIndex 3 needs 4 or more.
                        If Control.TabIndex > Me.TabIndex Then
                            Control.Focus()
                            Application.DoEvents()
                            Exit Sub
                        End If
                    End If
                End If
            Next

            ' On a form, focus wraps to the start when no later control is found: TabIndex 0 is
            ' taken at once, otherwise the lowest TabIndex found.
            If TypeOf Me.Parent Is Form Then
                Dim ControlWithMinTabindex As Control = Nothing
                For Each Control As Control In Me.Parent.Controls
                    If Not TypeOf Control Is TTDisplayValue And Not TypeOf Control Is TTHorizontalDisplay And Not TypeOf Control Is TTHistogramDisplay Then
                        If Control.CanFocus = True And Control.TabStop = True Then
                            ' No TabIndex can be below 0, so the search stops at the first control
                            ' that has it.
                            If Control.TabIndex = 0 Then
                                Control.Focus()
                                Application.DoEvents()
                                Exit Sub
                            Else
                                If ControlWithMinTabindex Is Nothing Then
                                    ControlWithMinTabindex = Control
                                Else
                                    If Control.TabIndex < ControlWithMinTabindex.TabIndex Then
                                        ControlWithMinTabindex = Control
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' Example: eligible TabIndexes 2, 5 and 1 with this panel at 6; the first pass
                ' finds none above 6, no control has 0, so TabIndex 1 gets focus.
                If Not ControlWithMinTabindex Is Nothing Then
                    ControlWithMinTabindex.Focus()
                    Application.DoEvents()
                End If
            Else

                ' When the parent is not a form, the grandparent's controls are searched,
                ' comparing their TabIndex with this panel's TabIndex inside its own parent.
                For Each Control As Control In Me.Parent.Parent.Controls
                    If Not TypeOf Control Is TTDisplayValue And Not TypeOf Control Is TTHorizontalDisplay And Not TypeOf Control Is TTHistogramDisplay Then
                        If Control.CanFocus = True And Control.TabStop = True Then
                            If Control.TabIndex > Me.TabIndex Then
                                Control.Focus()
                                Application.DoEvents()
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                ' This fallback takes only a TabIndex 0 control; if none exists, focus is not
                ' moved.
                For Each Control As Control In Me.Parent.Parent.Controls
                    If Not TypeOf Control Is TTDisplayValue And Not TypeOf Control Is TTHorizontalDisplay And Not TypeOf Control Is TTHistogramDisplay Then
                        If Control.CanFocus = True And Control.TabStop = True Then
                            If Control.TabIndex = 0 Then
                                Control.Focus()
                                Application.DoEvents()
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            End If
        End If
    End Sub

#End Region

#Region " Public override settings:"
#End Region

#Region " Public constructors:"
    ''' <summary>
    ''' Me.Size here is the shadowed Size property below, which applies the stored line positions
    ''' again; those setters change nothing while their container is Nothing.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        Me.Size = New Size(360, 70)
        Me.BorderStyle = BorderStyle.FixedSingle

        Me.PrincipalContainer = New SplitContainer
        Me.SecondaryContainer = New SplitContainer

        Me.TitleLabel = New Label
        Me.ExpTitleLabel = New Label
        Me.FootTitleLabel = New Label
        Me.MeasureUnitLabel = New Label
        Me.ExpMeasureUnitLabel = New Label
        Me.FootMeasureUnitLabel = New Label
        Me.ValueLabel = New Label

        ' The containers must exist before the labels, because each Create method adds its label
        ' to a panel inside them.
        Me.CreatePrincipalContainer()
        Me.CreateSecondaryContainer()

        Me.CreateTitleLabel()
        Me.CreateExpTitleLabel()
        Me.CreateFootTitleLabel()
        ' This runs once all three title labels exist; with the default NONE mode it hides the two
        ' small labels.
        Me.ReloadExpAndFootTitlePosition()

        Me.CreateMeasureUnitLabel()
        Me.CreateExpMeasureUnitLabel()
        Me.CreateFootMeasureUnitLabel()
        Me.ReloadExpAndFootMeasureUnitPosition()

        Me.CreateValueLabel()

    End Sub
#End Region

#Region " Public properties:"
    ''' <summary>
    ''' The setter colours the title labels, the unit labels and the title panel; the getter reads
    ''' only the title panel.
    ''' </summary>
    Public Property TitleForeColor() As System.Drawing.Color
        Get
            Return Me.PrincipalContainer.Panel1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Once each label has its own colour set here, it no longer takes its colour from its
            ' panel, so MeasureUnitForeColor, which only sets a panel, stops reaching the unit
            ' labels.
            Me.TitleLabel.ForeColor = value
            Me.ExpTitleLabel.ForeColor = value
            Me.FootTitleLabel.ForeColor = value
            Me.MeasureUnitLabel.ForeColor = value
            Me.ExpMeasureUnitLabel.ForeColor = value
            Me.FootMeasureUnitLabel.ForeColor = value
            Me.PrincipalContainer.Panel1.ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' Works like TitleForeColor but for the background, including the unit labels; the getter
    ''' reads the title panel.
    ''' </summary>
    Public Property TitleBackColor() As System.Drawing.Color
        Get
            Return Me.PrincipalContainer.Panel1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.TitleLabel.BackColor = value
            Me.ExpTitleLabel.BackColor = value
            Me.FootTitleLabel.BackColor = value
            Me.MeasureUnitLabel.BackColor = value
            Me.ExpMeasureUnitLabel.BackColor = value
            Me.FootMeasureUnitLabel.BackColor = value
            Me.PrincipalContainer.Panel1.BackColor = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return Me.TitleLabel.Text
        End Get
        Set(ByVal value As String)
            Me.TitleLabel.Text = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property
    Public Property TitleFont() As System.Drawing.Font
        Get
            Return Me.TitleLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.TitleLabel.Font = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property
    ''' <summary>
    ''' No coordinate conversion is needed, because the title panel starts at the panel's left edge;
    ''' MeasureUnitLocation differs on this point.
    ''' </summary>
    Public Property TitleLocation() As System.Drawing.Point
        Get
            Return Me.TitleLabel.Location
        End Get
        Set(ByVal value As System.Drawing.Point)
            Me.TitleLabel.Location = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the splitter's actual position, which can differ from the stored request
    ''' after clamping.
    ''' </summary>
    Public Property FirstLinePosition() As Integer
        Get
            Return Me.PrincipalContainer.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            ' The raw value is stored before clamping, so a too-large request applies again once
            ' the panel is wide enough.
            Me.FirstLinePosVar = value
            If Not Me.PrincipalContainer Is Nothing Then
                Me.PrincipalContainer.Panel1Collapsed = False
                Me.PrincipalContainer.Panel2Collapsed = False
                ' With Width 360 and SplitterWidth 1, a value of 359 or more hides the middle and
                ' unit areas, and a negative value hides the title area.
                If value >= Me.Width - Me.PrincipalContainer.SplitterWidth Then
                    value = Me.Width
                    Me.PrincipalContainer.Panel2Collapsed = True
                ElseIf value < 0 Then
                    value = 0
                    Me.PrincipalContainer.Panel1Collapsed = True
                End If
                Me.PrincipalContainer.SplitterDistance = value
            End If
        End Set
    End Property
    Public Property TitleHasExponent() As enTypeExpOrFoot
        Get
            Return Me.TitleHasExponentVar
        End Get
        Set(ByVal value As enTypeExpOrFoot)
            Me.TitleHasExponentVar = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property ExpTitleFont() As System.Drawing.Font
        Get
            Return Me.ExpTitleLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.ExpTitleLabel.Font = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property
    ''' <summary>
    ''' Setting the text does not reposition anything, because the position depends only on the
    ''' title's measured size and the small label's font.
    ''' </summary>
    Public Property ExpTitle() As String
        Get
            Return Me.ExpTitleLabel.Text
        End Get
        Set(ByVal value As String)
            Me.ExpTitleLabel.Text = value
        End Set
    End Property

    Public Property FootTitleFont() As System.Drawing.Font
        Get
            Return Me.FootTitleLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.FootTitleLabel.Font = value
            Me.ReloadExpAndFootTitlePosition()
        End Set
    End Property
    ''' <summary>
    ''' Like ExpTitle, this only changes the text and leaves the position alone.
    ''' </summary>
    Public Property FootTitle() As String
        Get
            Return Me.FootTitleLabel.Text

        End Get
        Set(ByVal value As String)
            Me.FootTitleLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only the unit panel's colour is set; the unit labels follow it only while they have no
    ''' colour of their own.
    ''' </summary>
    Public Property MeasureUnitForeColor() As System.Drawing.Color
        Get
            Return Me.SecondaryContainer.Panel2.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.SecondaryContainer.Panel2.ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' Only the unit panel's background is set; a unit label that has its own BackColor, for
    ''' example from TitleBackColor, keeps covering it.
    ''' </summary>
    Public Property MeasureUnitBackColor() As System.Drawing.Color
        Get
            Return Me.SecondaryContainer.Panel2.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.SecondaryContainer.Panel2.BackColor = value
        End Set
    End Property
    Public Property MeasureUnit() As String
        Get
            Return Me.MeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            Me.MeasureUnitLabel.Text = value
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property
    Public Property MeasureUnitFont() As System.Drawing.Font
        Get
            Return Me.MeasureUnitLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.MeasureUnitLabel.Font = value
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property
    ''' <summary>
    ''' Outside code sees coordinates from the panel's left edge, while the label is stored relative
    ''' to the unit panel; the getter adds SecondLinePosition and the setter subtracts it.
    ''' </summary>
    Public Property MeasureUnitLocation() As Point
        Get
            Return New Point(Me.SecondLinePosition + Me.MeasureUnitLabel.Left, Me.MeasureUnitLabel.Top)
        End Get
        Set(ByVal value As Point)
            ' Example: with the second line at 268, a request of (280, 12) gives the label Left =
            ' 12 inside the unit panel.
            Me.MeasureUnitLabel.Location = value
            Me.MeasureUnitLabel.Left = Me.MeasureUnitLabel.Left - Me.SecondLinePosition
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property MeasureUnitHasExponent() As enTypeExpOrFoot
        Get
            Return Me.MeasureUnitHasExponentVar
        End Get
        Set(ByVal value As enTypeExpOrFoot)
            Me.MeasureUnitHasExponentVar = value
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property
    Public Property ExpMeasureUnitFont() As System.Drawing.Font
        Get
            Return Me.ExpMeasureUnitLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.ExpMeasureUnitLabel.Font = value
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property
    Public Property ExpMeasureUnit() As String
        Get
            Return Me.ExpMeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            Me.ExpMeasureUnitLabel.Text = value
        End Set
    End Property

    Public Property FootMeasureUnitFont() As System.Drawing.Font
        Get
            Return Me.FootMeasureUnitLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.FootMeasureUnitLabel.Font = value
            Me.ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property
    Public Property FootMeasureUnit() As String
        Get
            Return Me.FootMeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            Me.FootMeasureUnitLabel.Text = value
        End Set
    End Property
    ''' <summary>
    ''' The label and its panel get the same colour, so the whole middle area matches.
    ''' </summary>
    Public Property ValueBackColor() As System.Drawing.Color
        Get
            Return Me.SecondaryContainer.Panel1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ValueLabel.BackColor = value
            Me.SecondaryContainer.Panel1.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' The colour is set on both ValueLabel and its panel, and the getter reads it back from the
    ''' panel.
    ''' </summary>
    Public Property ValueForeColor() As System.Drawing.Color
        Get
            Return Me.SecondaryContainer.Panel1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ValueLabel.ForeColor = value
            Me.SecondaryContainer.Panel1.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The position counts from the panel's left edge, but SecondaryContainer measures from its own
    ''' left, so the getter adds FirstLinePosition.
    ''' </summary>
    Public Property SecondLinePosition() As Integer
        Get
            Return Me.FirstLinePosition + Me.SecondaryContainer.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            ' As with FirstLinePosVar, the raw request is stored so that a later Size change
            ' applies it again.
            Me.SecondLinePosVar = value
            If Not Me.SecondaryContainer Is Nothing Then
                Me.SecondaryContainer.Panel1Collapsed = False
                Me.SecondaryContainer.Panel2Collapsed = False
                ' A value at or before the first line hides the value area; a value within both
                ' splitter widths of the right edge hides the unit area.
                If value <= Me.FirstLinePosition Then
                    value = Me.FirstLinePosition
                    Me.SecondaryContainer.Panel1Collapsed = True
                ElseIf value >= Me.Width - Me.SecondaryContainer.SplitterWidth - Me.PrincipalContainer.SplitterWidth Then
                    value = Me.Width
                    Me.SecondaryContainer.Panel2Collapsed = True
                End If
                ' This converts to the container's own coordinates, for example 268 − 180 = 88.
                Me.SecondaryContainer.SplitterDistance = value - Me.FirstLinePosition
            End If
        End Set
    End Property
    Public Property ValueFont() As System.Drawing.Font
        Get
            Return Me.ValueLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.ValueLabel.Font = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return Me.ValueLabel.Text
        End Get
        Set(ByVal value As String)
            Me.ValueLabel.Text = value
        End Set
    End Property
    Public Property ValueTextAlign() As System.Drawing.ContentAlignment
        Get
            Return Me.ValueLabel.TextAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
            Me.ValueLabel.TextAlign = value
        End Set
    End Property

    ''' <summary>
    ''' Because this shadows instead of overriding, a resize made through a Control or Panel
    ''' reference, or by docking or anchoring, skips this setter and leaves the lines where they
    ''' were.
    ''' </summary>
    Public Shadows Property Size() As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As System.Drawing.Size)
            MyBase.Size = value
            ' The first line must be applied first, because the second line's clamping and
            ' conversion read FirstLinePosition.
            Me.FirstLinePosition = Me.FirstLinePosVar
            Me.SecondLinePosition = Me.SecondLinePosVar
        End Set
    End Property

#End Region

#Region " Public methods:"


#End Region

#Region " Public events:"


#End Region


End Class
End Namespace
