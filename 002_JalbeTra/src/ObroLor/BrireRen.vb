' A custom-drawn control that plots a stream of readings as a trace, with a title row, a
' stop/forward button and a slider. Each string assigned to Value is parsed with an en-US number
' format, clamped to MinValue..MaxValue and turned into a pixel point two pixels right of the
' previous one, then a repaint is queued. OnPaint draws the curve, the range labels and the
' current text. The button switches between forward mode, where readings are recorded, and stop
' mode, where readings are not recorded and the slider picks a stored point to highlight. The
' Title, ExpTitle and Unit setters chain label positions left to right.
#Region " Import Namespace "

Imports System.Drawing.Drawing2D
Imports System.Drawing.Graphics
Imports System.Drawing.Text
Imports hasp_net_windows

#End Region

Namespace ObroLor
	Partial Friend Class BrireRen

#Region " Variables "

		''' <summary>
		''' Last parsed reading after clamping to MinVal..MaxVal; it drives the Y position of the
		''' newest point.
		''' </summary>
		Private MyValue As Single
		Private WidthToDraw As Integer
		Private StopMode As Boolean = False
		''' <summary>
		''' Index where the next reading is stored; it is also the slider position in forward mode.
		''' </summary>
		Private MyCnt As Integer = 0
		Private myPoint() As Point
		Private TmpPoint() As Point
		Private myArr() As Integer
		''' <summary>
		''' Readings as parsed, before clamping, kept in step with myPoint so the slider can show
		''' the value at any stored index.
		''' </summary>
		Private GraphValue() As Single
		''' <summary>
		''' Text drawn at the top right: the raw assigned string in forward mode, or the reading
		''' picked with the slider.
		''' </summary>
		Private StrVal As String

		Private MaxVal As Single
		Private MinVal As Single

		Private MyPenCol As System.Drawing.Color

		Private lblTitleText As String
		Private Const PIXEL_TO_SHIFT As Integer = 2
		Private Const LINE_OFFSET_Y As Integer = 6

		Private Const TRKBAR_OFFSET_Y As Integer = 18
		Private nfi As System.Globalization.NumberFormatInfo

#End Region

#Region " General Methods "

		Public Sub New()
			MyBase.New()

			InitializeComponent()

			' Double buffering plus full user painting keeps the redraw on every reading from
			' flickering.
			Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)
			Me.UpdateStyles()

			Me.TrkBar.TickFrequency = 10
			Me.TrkBar.TickStyle = System.Windows.Forms.TickStyle.TopLeft
			Me.TrkBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
			Me.Controls.Add(Me.TrkBar)

			Me.BtnStop.Location = New System.Drawing.Point(4, LINE_OFFSET_Y)
			Me.BtnStop.Width = 30
			Me.BtnStop.Height = 43
			Me.Controls.Add(Me.BtnStop)

			Me.LblTitle.AutoSize = True
			Me.LblTitle.Font = New Font("Arial", 28, FontStyle.Bold)
			Me.LblTitle.BackColor = Color.Black
			Me.LblTitle.ForeColor = Color.White
			Me.Controls.Add(Me.LblTitle)

			Me.LblExpTitle.AutoSize = True
			Me.LblExpTitle.Font = New Font("Arial", 15, FontStyle.Bold)
			Me.LblExpTitle.BackColor = Color.Black
			Me.LblExpTitle.ForeColor = Color.White
			Me.Controls.Add(Me.LblExpTitle)

			Me.LblUnit.AutoSize = True
			Me.LblUnit.Font = New Font("Arial", 15, FontStyle.Bold)
			Me.LblUnit.BackColor = Color.Black
			Me.LblUnit.ForeColor = Color.White
			Me.Controls.Add(Me.LblUnit)

			' Recording starts immediately, so values assigned before any button press are
			' plotted.
			Me.Status = GraphMode.FWD_MODE

			Me.Title = "Text"
			Me.ExpTitle = "Exp"
			Me.Unit = "Unit"

			' A fixed en-US format means Value always expects '.' as the decimal mark, whatever
			' the machine culture.
			Me.nfi = New System.Globalization.CultureInfo("en-US", False).NumberFormat
			nfi.NumberGroupSeparator = ""
		End Sub

#End Region

#Region " General Properties "

		<System.ComponentModel.Description("Valore Massimo per il range dei valori acquisiti")> _
		Public Property MaxValue() As Single
			Get
				Return Me.MaxVal
			End Get
			Set(ByVal Value As Single)
				Me.MaxVal = Value
				' Only later readings use the new range; points already stored keep the Y they
				' were computed with.
				MyBase.Invalidate()
			End Set
		End Property


		<System.ComponentModel.Description("Valore Minimo per il range dei valori acquisiti")> _
		Public Property MinValue() As Single
			Get
				Return Me.MinVal
			End Get
			Set(ByVal Value As Single)
				Me.MinVal = Value
				MyBase.Invalidate()
			End Set
		End Property

		<System.ComponentModel.Description("Colore di Background della Track Bar")> _
		Public Property TrkBarBackColor() As System.Drawing.Color
			Get
				Return TrkBar.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				Me.TrkBar.BackColor = Value
			End Set

		End Property

		<System.ComponentModel.Description("Colore di Background del bottone di Stop/Avanti")> _
		Public Property BtnBackColor() As System.Drawing.Color
			Get
				Return BtnStop.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				Me.BtnStop.BackColor = Value
			End Set
		End Property

		Public Property PenColor() As System.Drawing.Color
			Get
				Return Me.MyPenCol
			End Get
			Set(ByVal Value As System.Drawing.Color)
				' No repaint is requested, so a new color shows on the next paint.
				Me.MyPenCol = Value
			End Set
		End Property

		<System.ComponentModel.Description("Titolo della misura")> _
		Public Property Title() As String
			Get
				Return Me.LblTitle.Text
			End Get
			Set(ByVal Value As String)
				Me.LblTitle.Text = Value
				' Lays out the row: title 20 px right of the button, then ExpTitle and Unit
				' bottom-aligned with the title, Unit 10 px further on.
				Me.LblTitle.Location = New Point(Me.BtnStop.Left + Me.BtnStop.Width + 20, LINE_OFFSET_Y)
				Me.LblExpTitle.Left = Me.LblTitle.Left + Me.LblTitle.Width
				Me.LblExpTitle.Location = New Point(Me.LblTitle.Left + Me.LblTitle.Width, Me.LblTitle.Top + (Me.LblTitle.Height - Me.LblExpTitle.Height))
				Me.LblUnit.Left = Me.LblExpTitle.Left + Me.LblExpTitle.Width
				Me.LblUnit.Location = New Point(Me.LblExpTitle.Left + Me.LblExpTitle.Width + 10, Me.LblTitle.Top + (Me.LblTitle.Height - Me.LblUnit.Height))
			End Set

		End Property

		''' <summary>
		''' Takes the text from the first comma onward, then keeps what lies between its first
		''' character and the first '.'; for example "1,5.3" gives ",5.3" and then "5".
		''' </summary>
		Public Function SetColor(ByVal str As String) As String
			Dim str1 As String
			str1 = str
			If str.IndexOf(",") <> -1 Then
				str1 = str.Substring(str.IndexOf(","))
			End If
			If str1.IndexOf(".") <> -1 Then
				str1 = str1.Substring(1, str1.IndexOf(".") - 1)
			End If
			Return str1
		End Function

		<System.ComponentModel.Description("Titolo minore della misura")> _
		Public Property ExpTitle() As String
			Get
				Return Me.LblExpTitle.Text
			End Get
			Set(ByVal Value As String)
				Me.LblExpTitle.Text = Value
				Me.LblExpTitle.Location = New Point(Me.LblTitle.Left + Me.LblTitle.Width, Me.LblTitle.Top + (Me.LblTitle.Height - Me.LblExpTitle.Height))
				Me.LblUnit.Left = Me.LblExpTitle.Left + Me.LblExpTitle.Width
				Me.LblUnit.Location = New Point(Me.LblExpTitle.Left + Me.LblExpTitle.Width + 10, Me.LblTitle.Top + (Me.LblTitle.Height - Me.LblUnit.Height))
			End Set
		End Property

		<System.ComponentModel.Description("Unità di misura")> _
		Public Property Unit() As String
			Get
				Return Me.LblUnit.Text
			End Get
			Set(ByVal Value As String)
				Me.LblUnit.Text = Value
				Me.LblUnit.Location = New Point(Me.LblExpTitle.Left + Me.LblExpTitle.Width + 10, Me.LblTitle.Top + (Me.LblTitle.Height - Me.LblUnit.Height))
			End Set
		End Property

#Region " Graphic Method "

		Public Property Value() As String
			Get
				Return Me.MyValue.ToString
			End Get
			Set(ByVal Value As String)
				Me.MyValue = Convert.ToSingle(Value, Me.nfi)
				' Clamping keeps the point inside the plot band; MaxValue must differ from
				' MinValue, or the scaling below divides by zero.
				If Me.MyValue <= MinVal Then Me.MyValue = MinVal
				If Me.MyValue >= MaxVal Then Me.MyValue = MaxVal
				Select Case Me.Status
					Case GraphMode.FWD_MODE
						' Each reading takes 2 px, so at width 400 the index wraps to 0 once it
						' reaches 200; the ReDim Preserve below then cuts both arrays to one
						' element, restarting the trace from the left.
						If Me.MyCnt * 2 >= Width Then Me.MyCnt = 0
						ReDim Preserve Me.myPoint(Me.MyCnt)
						ReDim Preserve Me.GraphValue(Me.MyCnt)
						Me.GraphValue(Me.MyCnt) = Convert.ToSingle(Value, Me.nfi)
						Me.StrVal = Value
						Me.myPoint(Me.MyCnt).X = Me.MyCnt * 2
						Dim MarginFromBottom As Integer = (Me.TrkBar.Height + TRKBAR_OFFSET_Y) + 5
						Dim MarginFromBtn As Integer = Me.BtnStop.Top + Me.BtnStop.Height + LINE_OFFSET_Y + 25 + (Me.TrkBar.Height + TRKBAR_OFFSET_Y) + 5
						' Maps MinVal to the bottom margin and MaxVal to just below the title row.
						' With Height 300, slider height 45 and button 6..49: bottom margin 68,
						' band 300 − 148 = 152, so value 50 in 0..100 gives Y = 232 − 76 = 156.
						Me.myPoint(Me.MyCnt).Y = Height - MarginFromBottom - Convert.ToInt32(((Height - MarginFromBtn) * (Me.MyValue - MinVal)) / (Me.MaxVal - MinVal))
						' Slider Maximum is half the width, so this index stays in range until the
						' wrap check above resets it.
						Me.TrkBar.Value = Me.MyCnt
						Me.MyCnt += 1
					' Readings arriving while stopped update MyValue only; nothing is stored or
					' drawn for them.
					Case GraphMode.STOP_MODE
				End Select
				MyBase.Invalidate()
			End Set
		End Property

		Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
			Dim MyPn As New Pen(Me.MyPenCol, PIXEL_TO_SHIFT)
			Dim MyBr As New SolidBrush(Color.Black)
			MyBase.OnPaint(pe)
			pe.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
			pe.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

			' Separator lines framing the title row and the button, in the slider's background
			' color.
			pe.Graphics.DrawLine(New Pen(Me.TrkBar.BackColor, PIXEL_TO_SHIFT), 0, Me.BtnStop.Top + Me.BtnStop.Height + LINE_OFFSET_Y, Me.Width, Me.BtnStop.Top + Me.BtnStop.Height + LINE_OFFSET_Y)
			pe.Graphics.DrawLine(New Pen(Me.TrkBar.BackColor, PIXEL_TO_SHIFT), Me.BtnStop.Left + Me.BtnStop.Width + LINE_OFFSET_Y, 0, Me.BtnStop.Left + Me.BtnStop.Width + LINE_OFFSET_Y, Me.BtnStop.Top + Me.BtnStop.Height + LINE_OFFSET_Y)
			pe.Graphics.DrawString("Max " + Me.MaxVal.ToString(), New Font("Arial", 10, FontStyle.Bold), New SolidBrush(Color.Yellow), New System.Drawing.PointF(0, Me.BtnStop.Top + Me.BtnStop.Height + LINE_OFFSET_Y))
			pe.Graphics.DrawString("Min " + Me.MinVal.ToString(), New Font("Arial", 10, FontStyle.Bold), New SolidBrush(Color.Yellow), New System.Drawing.PointF(0, Me.Height - (Me.TrkBar.Height + TRKBAR_OFFSET_Y)))
			If Not (Me.myPoint Is Nothing) Then
				' At least two points are needed for a curve; the low tension keeps segments close
				' to straight lines.
				If Me.myPoint.Length > 1 Then
					pe.Graphics.DrawCurve(MyPn, myPoint, 0.05F)
					Select Case Status
						Case GraphMode.STOP_MODE
							' The marker index comes from the slider, which the scroll handler
							' keeps below the array length.
							pe.Graphics.DrawPie(New Pen(Color.GreenYellow), Me.myPoint(Me.TrkBar.Value).X - 3, Me.myPoint(Me.TrkBar.Value).Y - 3, 6, 6, 0, 360)
							pe.Graphics.FillPie(New SolidBrush(Color.Yellow), Me.myPoint(Me.TrkBar.Value).X - 3, Me.myPoint(Me.TrkBar.Value).Y - 3, 6, 6, 0, 360)
							pe.Graphics.DrawString(Me.StrVal, New Font("Arial", 40), New SolidBrush(Me.MyPenCol), New PointF(Me.Width - 160, 0))
						Case GraphMode.FWD_MODE
							pe.Graphics.DrawString(Me.StrVal, New Font("Arial", 40), New SolidBrush(Me.MyPenCol), New PointF(Me.Width - 160, 0))
					End Select
				End If
			End If
			MyPn.Dispose()
			MyBr.Dispose()
		End Sub

		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			MyBase.OnResize(e)
			' One slider step per stored point, since points are 2 px apart.
			TrkBar.Maximum = Convert.ToInt32(Width / 2.0F)
			TrkBar.Width = Width
			TrkBar.Location = New Point(0, Height - 42)
			MyBase.Invalidate()
		End Sub

		''' <summary>
		''' Empty so the background is not erased before OnPaint; nothing in this class fills it.
		''' </summary>
		Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
		End Sub

		Private Sub TrkBar_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles TrkBar.Scroll
			' The slider Maximum follows the width, not the number of stored readings, so it is
			' pulled back to the last recorded index. Before the first reading there is nothing to show.
			If GraphValue Is Nothing Then Exit Sub
			If Me.TrkBar.Value >= GraphValue.Length Then
				Me.TrkBar.Value = Me.GraphValue.Length - 1
			End If
			' Formatted with the same en-US format used for parsing.
			Me.StrVal = GraphValue(TrkBar.Value).ToString(Me.nfi)
		End Sub
		Private Enum GraphMode
			STOP_MODE
			FWD_MODE
		End Enum
		Private Status As GraphMode
		Private Sub BtnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStop.Click
			Select Case Me.Status
				Case GraphMode.STOP_MODE
					Me.Status = GraphMode.FWD_MODE
				Case GraphMode.FWD_MODE
					Me.Status = GraphMode.STOP_MODE
					' Resetting the index means the next reading after resuming wraps the arrays
					' back to one point.
					Me.MyCnt = 0
					' Giving the slider focus lets the arrow keys step through the stored points
					' right away.
					Me.TrkBar.Focus()
			End Select
		End Sub

#End Region

#End Region

#Region " Main Class "

		Public Class Position
			Protected Const PositionParameter As String = "PRovX0Qq+snAzQQJUtV/LT66snQZixmg6qUuftQlNIJy15bnB/LuKDz0evSlsqzzM" & _
          "/imnjqxldXWqDdQ5vJgM+TpC0gvXDKq3iLuqAIcJPBxhRjpr7SAAwexBlJ2OCrbMvpi" & _
          "kcxPLxR2/2g2PiOzdfR/CR5M0RCqXQoQOQeDmmxAeUFM/rL9il5SlEoqQQrFt0gVeP9" & _
          "CVOrACuMtuyFlncvbfv9Qy6SqAKOgV/9IiuLEI0CB0+yc/ZBU2JnA2QCs0C4Wz0jatEE" & _
          "OtdXndS2+OTYjBm1sMTCzmL+e5thuoh+P3zgF9dvlWCBqUAX2eBHXB5ihLZRNAoj2Tt" & _
          "6RJRhQ//ZwyKum5H2GnAVQ5RSZPvGsY74ZqPd6HA+MIu+DvCnY9S3grq4axrLnydjX/" & _
          "FSUepgxWapgGy3uWdvU8zY/wjKCr+ZbJ9r1CrUWA86s8MkRC3zAyqeYHww8CB6ikk5n" & _
          "QE9qZnGSOwxULtlsyZFN/jw1Y9UoAmSb565ikNAPw9a7fJwjn77mklMP1v7oGU2kwko" & _
          "fhMclKVh/SPHvLjgohh2MEMMUmb9orwcAy6lqyNVD7gdF7o2Pztzt5VUm1wRK+lxPuR" & _
          "AKakdu13YWtS+pjpxl/ZCpI9hSThZ87AGs3bz5XJj1IXdAmFDxXEb4cqCjFRRvMIrfZ" & _
          "oIuw9L3WWUmjcn6BxtPReiHYgPB6aRRuzzRXOXq9Io9bxJcqXfBaNLOTDlj4dF0kg=="

			Public Shared ReadOnly Property Code() As Byte()
				Get
					' Returns the constant's characters as bytes in the system default encoding,
					' without base64-decoding them.
					Dim codeByte() As Byte = System.Text.Encoding.Default.GetBytes(PositionParameter)
					Return codeByte
				End Get
			End Property
		End Class

#End Region

	End Class

End Namespace
