' A pop-up window built on TTMsgWindow that records which key closed it, so the caller can read
' PressedKey once the window is gone. When its handle is created, it sets the background colour,
' comes to the front, resets the recorded key to NONE and configures itself from TypePopUp. A
' TIMED window closes on the first timer tick. A YES_OR_NO window gets two buttons with translated
' labels. The Esc and F1–F5 events from the base class each store their matching enPressedKey and
' then close the window.
Option Explicit On
Option Strict On

Partial Friend Class MsgWindow
    Inherits JalbeTra.ValsaTra.TTMsgWindow

#Region " Enum "

    Public Enum enTypePopUp
        ''' <summary>
        ''' Il sistema viene gestito come se fosse un orologio
        ''' </summary>
        TIMED
        ''' <summary>
        ''' La finestra viene gestita come finestra di scelta vera e pro/falsa
        ''' </summary>
        YES_OR_NO
        ''' <summary>
        ''' Il sistema viene gestito come finestra di visua e di gestione di pulsanti e infos
        ''' </summary>
        BUTTONS
    End Enum

    ''' <summary>
    ''' NONE is set on handle creation and stays when the window closes without a key event, for
    ''' example by the timer.
    ''' </summary>
    Public Enum enPressedKey
        NONE
        ESC
        F1
        F2
        F3
        F4
        F5
    End Enum

#End Region

#Region " Variables "

    Private TypePopUpVar As enTypePopUp
    Private PressedKeyVar As enPressedKey

    Private myTranslatorVar As ObroLor.RenvoNia

#End Region

#Region " Properties "

    Public Property PressedKey() As enPressedKey
        Get
            Return PressedKeyVar
        End Get
        Set(ByVal value As enPressedKey)
            PressedKeyVar = value
        End Set
    End Property

    Public Property TypePopUp() As enTypePopUp
        Get
            Return TypePopUpVar
        End Get
        Set(ByVal value As enTypePopUp)
            TypePopUpVar = value
        End Set
    End Property

    Friend Property myTranslator() As ObroLor.RenvoNia
        Get
            Return myTranslatorVar
        End Get
        Set(ByVal value As ObroLor.RenvoNia)
            myTranslatorVar = value
        End Set
    End Property

#End Region

#Region " Form Events "

    Private Sub TTMsgWindow_EscClick() Handles MyBase.EscClick
        ' The key is stored before Close, so PressedKey still holds it after the window has
        ' closed.
        Me.PressedKeyVar = enPressedKey.ESC
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_F1Click() Handles MyBase.F1Click
        Me.PressedKeyVar = enPressedKey.F1
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_F2Click() Handles MyBase.F2Click
        Me.PressedKeyVar = enPressedKey.F2
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_F3Click() Handles MyBase.F3Click
        Me.PressedKeyVar = enPressedKey.F3
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_F4Click() Handles MyBase.F4Click
        Me.PressedKeyVar = enPressedKey.F4
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_F5Click() Handles MyBase.F5Click
        Me.PressedKeyVar = enPressedKey.F5
        Me.Close()
    End Sub

    Private Sub TTMsgWindow_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated

        Me.BackColor = ValsaTra.SyriZa.BackgroundColor
        Me.BringToFront()
        ' Clearing the key here means any close that is not a key press reports NONE.
        Me.PressedKeyVar = enPressedKey.NONE
        ' SelecFormType reads TypePopUp and myTranslator only at this point, so both must be
        ' assigned before the window is shown.
        Me.SelecFormType()

    End Sub

#End Region

    ''' <summary>
    ''' BUTTONS leaves the base class settings untouched, TIMED only turns the timer on, and
    ''' YES_OR_NO sets two buttons and adjusts their labels, selection and height.
    ''' </summary>
    Private Sub SelecFormType()
        Dim LisText As Specialized.StringCollection

        Select Case Me.TypePopUpVar

            Case enTypePopUp.BUTTONS

            Case enTypePopUp.TIMED
                Me.EnableTimer = True

            Case enTypePopUp.YES_OR_NO
                Me.NumberButtons = 2

                LisText = New Specialized.StringCollection

                ' Without a translator, the two buttons keep whatever labels the base class gives
                ' them.
                If Not Me.myTranslator Is Nothing Then
                    LisText.Add(Me.myTranslator.TranslateMessage("0411"))
                    LisText.Add(Me.myTranslator.TranslateMessage("0410"))
                    Me.ButtonsText = LisText
                End If
                Me.SelectedButton = 1
                ' Adds 100 to whatever height the window already has at handle creation.
                Me.Height = Me.Height + 100

        End Select

    End Sub

    Private Sub TTMsgWindow_TimerTick() Handles Me.TimerTick
        ' The timer is stopped before Close so no later tick acts on the closing window, and
        ' PressedKey stays NONE.
        Me.EnableTimer = False
        Me.Close()
    End Sub

End Class
