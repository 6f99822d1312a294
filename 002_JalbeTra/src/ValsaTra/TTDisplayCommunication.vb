' Shows communication status as a two-panel indicator on a split container, driven by a timer.
' Setting CommunicationStatus sets the border and starts the timer. Each Tick repaints the panels,
' and only COMMUNICATION_ON re-enables the timer, which makes the left and right colours blink in
' turn. COMMUNICATION_OFF paints both panels in the off colour once, and NONE paints both in the
' default colour once. Size keeps the height at half the width when set through it, and OnResize
' keeps the splitter near the height.
Namespace ValsaTra
Public Class TTDisplayCommunication

    Public Enum enCommunicationStatus
        NONE
        COMMUNICATION_ON
        COMMUNICATION_OFF
    End Enum

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As System.Drawing.Size)
            ' Height always follows width and the requested height is discarded, e.g. a width of
            ' 81 gives a height of 40 by integer division.
            value.Height = value.Width \ 2
            MyBase.Size = value
        End Set
    End Property

    Private BackColor2Var As System.Drawing.Color = Color.Yellow
    Public Property BackColorRightCommunicationOn() As System.Drawing.Color
        Get
            Return BackColor2Var
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColor2Var = value
        End Set
    End Property

    Private BackColor1Var As System.Drawing.Color = Color.Blue
    Public Property BackColorLeftCommunicationOn() As System.Drawing.Color
        Get
            Return BackColor1Var
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColor1Var = value
        End Set
    End Property

    Private BackColor3Var As System.Drawing.Color = Color.Red 'Background single panels
    Public Property BackColorCommunicationOff() As System.Drawing.Color
        Get
            Return BackColor3Var
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColor3Var = value
        End Set
    End Property

    Private DefaultBackColorVar As System.Drawing.Color = Color.LightGray
    Public Property DefaultColor() As System.Drawing.Color
        Get
            Return DefaultBackColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            DefaultBackColorVar = value
        End Set
    End Property

    Private CommunicationStatusVar As enCommunicationStatus
    Public Property CommunicationStatus() As enCommunicationStatus
        Get
            Return CommunicationStatusVar
        End Get
        Set(ByVal value As enCommunicationStatus)
            CommunicationStatusVar = value
            ' COMMUNICATION_OFF removes the border, while ON and NONE share the sunken border.
            Select Case CommunicationStatusVar
                Case enCommunicationStatus.COMMUNICATION_OFF
                    CommunicationContainer.BorderStyle = BorderStyle.None
                Case enCommunicationStatus.COMMUNICATION_ON
                    CommunicationContainer.BorderStyle = BorderStyle.Fixed3D
                Case enCommunicationStatus.NONE
                    CommunicationContainer.BorderStyle = BorderStyle.Fixed3D
            End Select
            ' The panels are recoloured on the next tick, not at once, so a new status shows after
            ' up to one BlinkingInterval.
            TimerBlinking.Enabled = True
        End Set
    End Property

    Public Property BlinkingInterval() As Integer
        Get
            Return TimerBlinking.Interval
        End Get
        Set(ByVal value As Integer)
            TimerBlinking.Interval = value
        End Set
    End Property

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Keeps the left panel about square within the splitter's limits. E.g. width 100,
        ' Panel2MinSize 25 and splitter width 4 give a maximum of 71, so a height of 50 yields a
        ' distance of 50. The distance never drops below Panel1MinSize.
        Dim maxDistance As Integer = Me.CommunicationContainer.Width - Me.CommunicationContainer.Panel2MinSize - Me.CommunicationContainer.SplitterWidth
        Me.CommunicationContainer.SplitterDistance = Math.Max(Me.CommunicationContainer.Panel1MinSize, Math.Min(Me.Height, maxDistance))
    End Sub

    Private Sub TimerBlinking_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerBlinking.Tick
        ' The timer is disabled first so that the OFF and NONE branches, which exit early, stop
        ' blinking; only the ON branch reaches the re-enable at the end.
        TimerBlinking.Enabled = False

        Select Case CommunicationStatusVar
            Case enCommunicationStatus.COMMUNICATION_OFF
                Me.CommunicationContainer.Panel1.BackColor = BackColor3Var
                Me.CommunicationContainer.Panel2.BackColor = BackColor3Var
                Exit Sub
            Case enCommunicationStatus.COMMUNICATION_ON
                ' Toggles on Panel1's current colour. If it is not the left colour, the left
                ' lights and the right clears; otherwise the reverse happens, so consecutive ticks
                ' alternate.
                If Me.CommunicationContainer.Panel1.BackColor <> Me.BackColor1Var Then
                    Me.CommunicationContainer.Panel1.BackColor = Me.BackColor1Var
                    Me.CommunicationContainer.Panel2.BackColor = DefaultColor
                Else
                    Me.CommunicationContainer.Panel2.BackColor = Me.BackColor2Var
                    Me.CommunicationContainer.Panel1.BackColor = Me.DefaultColor
                End If
            Case enCommunicationStatus.NONE
                Me.CommunicationContainer.Panel1.BackColor = Me.DefaultColor
                Me.CommunicationContainer.Panel2.BackColor = Me.DefaultColor
                Exit Sub
        End Select

        TimerBlinking.Enabled = True
    End Sub

End Class
End Namespace
