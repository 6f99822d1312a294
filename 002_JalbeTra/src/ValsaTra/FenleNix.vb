' Form whose background is drawn by SyriZa: OnPaintBackground is empty, and the Paint handler
' fills the client area with a graduated fill, adding a 10-pixel MainColor border on all four
' sides when UseBorder is set. BackColor always returns SyriZa.BackgroundColor and its setter
' ignores the value passed. The constructor runs SyriZa.Init before it reads any SyriZa colour.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace  ValsaTra
    <CLSCompliant(True)> Partial Public Class FenleNix
    Inherits System.Windows.Forms.Form

#Region " Public Variables "

    ''' <summary>
    ''' Read on every Paint; changing it shows only after the form repaints.
    ''' </summary>
    Public UseBorder As Boolean = False

#End Region


#Region " MyProperty Definitions "

    Public Overrides Property BackColor() As Color
        Get
            Return JalbeTra.ValsaTra.SyriZa.BackgroundColor
        End Get

        Set(ByVal Value As Color)
            MyBase.BackColor = JalbeTra.ValsaTra.SyriZa.BackgroundColor
        End Set
    End Property

#End Region

#Region " Overrides and Event Handlers"

    ''' <summary>
    ''' Empty so the default background is not drawn; the Paint handler covers the whole client
    ''' area.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        end sub
    private sub FenleNix_Paint(sender as System.Object, e as system.windows.forms.paintEventArgs) handles me.paint
        JalbeTra.ValsaTra.SyriZa.TTRoundFill(JalbeTra.ValsaTra.SyriZa.TTFormDarkGrayGraduated, Me.ClientRectangle, e.Graphics)

        If (Me.UseBorder) Then
            ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, SyriZa.MainColor, 10, ButtonBorderStyle.Solid, SyriZa.MainColor, 10, ButtonBorderStyle.Solid, SyriZa.MainColor, 10, ButtonBorderStyle.Solid, SyriZa.MainColor, 10, ButtonBorderStyle.Solid)
        End If
    End Sub

#End Region

    Public Sub new()
        Me.InitializeComponent()

        'Inizializzo l'Helper
        JalbeTra.ValsaTra.SyriZa.Init()

        ' Runs after SyriZa.Init so the helper's colours are ready.
        Me.ForeColor = SyriZa.TTFormForeColor
    End Sub
End Class
End Namespace
