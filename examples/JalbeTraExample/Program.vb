Imports System.Collections.Specialized
Imports JalbeTra.ValsaTra

''' <summary>
''' The library's example: a FenleNix form with a TTFormBar, a few displays and a trend recorder
''' fed with values, a function-key button, and a TTMsgWindow on F1. Esc closes it.
''' </summary>
Public Class MainForm
    Inherits FenleNix

    ''' <summary>
    ''' Tick is a Windows Forms timer event, so it is raised on the UI thread and Feed_Tick can set
    ''' the displays directly; it keeps ticking while the modal message window is open.
    ''' </summary>
    Private ReadOnly bar As New TTFormBar With {.Location = New Point(0, 0), .Size = New Size(800, 56), .ProgramName = "Example", .VersionNumber = "v1.0", .Title = "JalbeTra displays"}
    Private ReadOnly pressure As New TTDisplayValue With {.Location = New Point(20, 80), .Title = "Pressure", .MeasureUnit = "bar"}
    Private ReadOnly rpm As New TTRpm With {.Location = New Point(330, 80), .Title = "RPM", .MeasureUnit = "rpm", .HasLimits = True, .LowerLimit = 600, .UpperLimit = 3000, .Maximum = 6000}
    Private ReadOnly level As New TTHistogramDisplay With {.Location = New Point(660, 80), .Title = "Level", .MinimumScale = 0, .MaximumScale = 100, .UseLimit = True, .ValueLimit = 80}
    Private ReadOnly trend As New EvbeTor With {.Location = New Point(20, 300), .MaximumValue = "100", .MinimumValue = "0"}
    Private ReadOnly message As New TTButtonH With {.Location = New Point(330, 230), .Text = "Message", .FunctionalKeyText = "F1"}
    Private ReadOnly feed As New Timer With {.Interval = 200}
    Private tick As Integer

    Public Sub New()
        ClientSize = New Size(940, 560)
        ' With KeyPreview set, the form gets key events before the focused child control, so
        ' OnKeyUp sees F1 and Esc wherever focus is.
        KeyPreview = True
        trend.DirectoryImage = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "img")
        Controls.AddRange(New Control() {bar, pressure, rpm, level, trend, message})
        AddHandler feed.Tick, AddressOf Feed_Tick
        ' Both the button and F1 go through ShowMessage, so they open the same dialog.
        AddHandler message.Click, Sub() ShowMessage()
        feed.Start()
    End Sub

    Private Sub Feed_Tick(sender As Object, e As EventArgs)
        tick += 1
        ' The reading swings between 10 and 90 and repeats about every 50 ticks (2π·8), about 10 s
        ' at 200 ms. At tick 1 it is 54.99, which gives pressure "5.5", rpm 2749 and level 55. RPM
        ' then runs 500 to 4500 and level reaches 90, so both cross their limits.
        Dim reading As Double = 50 + 40 * Math.Sin(tick / 8)
        ' The invariant culture keeps the decimal point a dot whatever the machine's locale.
        pressure.Value = (reading / 10).ToString("0.0", Globalization.CultureInfo.InvariantCulture)
        rpm.Value = CInt(reading * 50).ToString
        level.Value = CInt(reading).ToString
        trend.SetValue(CSng(reading))
    End Sub

    Private Sub ShowMessage()
        Dim window As New TTMsgWindow With {.Height = 260, .Title = "Example", .TypeMsgWindow = TTMsgWindow.enTypeMsgWindow.INFOWINDOW, .NumberButtons = 1, .NumberInfos = 1}
        Dim texts As New StringCollection
        texts.Add("Readings are fed every 200 ms.")
        window.Infos = texts
        ' A fresh collection leaves the one already given to Infos unchanged.
        texts = New StringCollection
        texts.Add("OK")
        window.ButtonsText = texts
        AddHandler window.EscClick, Sub() window.Close()
        window.ShowDialog(Me)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        ' The base call comes first so that KeyUp handlers still run.
        MyBase.OnKeyUp(e)
        If e.KeyCode = Keys.F1 Then ShowMessage()
        If e.KeyCode = Keys.Escape Then Close()
    End Sub
End Class

Public Module Program
    Public Sub Main()
        Application.Run(New MainForm)
    End Sub
End Module
