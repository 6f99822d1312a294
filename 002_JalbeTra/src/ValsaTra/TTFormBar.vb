Namespace ValsaTra
Partial Public Class TTFormBar


#Region " Variables "

	''' <summary>
	''' Looked up inside DirectoryImageVar. A relative directory such as the default Img is resolved
	''' against the process's current directory by File.Exists and Image.FromFile.
	''' </summary>
	Private Const DEMOIMAGENAME As String = "Demo.gif"
	Private UseDemoImageVar As Boolean
	''' <summary>Directory immagine. Se impostato solo sul nome, si considera sotto Bin</summary>
	Private DirectoryImageVar As String

	Private titleAlignment As New StringFormat
	Private plateAlignment As New StringFormat
	Private programAlignment As New StringFormat
	Private versionAlignment As New StringFormat

	''' <summary>
	''' Placeholder values only: the constructor overwrites the location and size of all four
	''' rectangles.
	''' </summary>
	Private titleRect As Rectangle = Me.ClientRectangle
	Private plateRect As Rectangle = Me.ClientRectangle
	Private programRect As Rectangle = Me.ClientRectangle
	Private versionRect As Rectangle = Me.ClientRectangle

	Private _plateFont As New Font("Arial", 18.0!, FontStyle.Bold)
	Private _titleFont As New Font("Arial", 27.7!, FontStyle.Bold)
	Private _title As String = "Title"
	Private _plate As String = ""
	Private _program As String = ""
	Private _version As String = ""
	Private _plate_color As New Pen(Color.Black)
	Private _plate_fore_color As Color = Color.Black


#End Region

	''' <summary>
	''' Costruttore di default. Nasconde l'immagine demo
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		SyriZa.init()

		' Chiamata richiesta da Progettazione.
		InitializeComponent()

		' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
		DemoPicture.Visible = False
		' Set on the field, so no image is loaded here. Only the DirectoryImage and UseDemoImage
		' setters load Demo.gif.
		DirectoryImageVar = "Img"

		'set rectangle to draw the text for program, version & title
		titleRect.Location = New Point(1 + 200, 1)
		' Fixed layout for the 1024x56 designer size: program and version span x 1-201, title
		' 201-821, plate 824-1024. The rectangles are not recomputed when the control is resized.
		titleRect.Size = New Size(620, 56)
		plateRect.Location = New Point(1 + 823, 1)
		plateRect.Size = New Size(200, 56)
		programRect.Location = New Point(1, 1)
		programRect.Size = New Size(200, 18)
		versionRect.Location = New Point(1, 18)
		versionRect.Size = New Size(200, 18)

		'Set string format to align text
		titleAlignment.Alignment = StringAlignment.Center
		titleAlignment.LineAlignment = StringAlignment.Center
		plateAlignment.Alignment = StringAlignment.Center
		plateAlignment.LineAlignment = StringAlignment.Center
		programAlignment.Alignment = StringAlignment.Near
		programAlignment.LineAlignment = StringAlignment.Center
		versionAlignment.Alignment = StringAlignment.Near
		versionAlignment.LineAlignment = StringAlignment.Center

		DemoPicture.BackColor = Color.Transparent
	End Sub

	Public Shadows Property BackColor() As Color
		Get
			Return MyBase.BackColor
		End Get
		Set(ByVal value As Color)
			MyBase.BackColor = value
		End Set
	End Property
	''' <summary>
	''' Forwards to the base property. Paint draws program, version and title with
	''' SyriZa.TTButtonForeColor, so this value does not colour that text.
	''' </summary>
	Public Shadows Property ForeColor() As Color
		Get
			Return MyBase.ForeColor
		End Get
		Set(ByVal value As Color)
			MyBase.ForeColor = value
		End Set
	End Property

	''' <summary>Indica se utilizzare l'immagine demo</summary>
	Public Property UseDemoImage() As Boolean
		Get
			Return UseDemoImageVar
		End Get
		Set(ByVal value As Boolean)
			UseDemoImageVar = value
			If UseDemoImageVar Then
				'Se si utilizza immagine demo, all'aggiornamento della proprietà carico l'immagine
				Dim doc As String = System.IO.Path.Combine(DirectoryImageVar, DEMOIMAGENAME)
				' If the file is missing or cannot be read, the image already in DemoPicture
				' stays. Loading does not make it visible; DemoVisible controls that. Set
				' DirectoryImage first, or the image is looked up under the old directory.
				If System.IO.File.Exists(doc) Then
					' Image.FromFile throws OutOfMemoryException for an unreadable image format
					' and FileNotFoundException if the file vanishes after the check. Both derive
					' from SystemException.
					Try
						'Carico l'immagine dal disco
						ReplaceDemoImage(Image.FromFile(doc))
					Catch ex As SystemException
						'In caso di errore, non visualizzo immagine
					End Try
				End If
			Else
				'Se non utilizzo immagine demo rimuovo quella magari già caricata
				ReplaceDemoImage(Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Nome del programma mostrato nella barra in alto, a sinistra
	''' </summary>
	Public Property ProgramName() As String
		Get
			Return _program
		End Get
		Set(ByVal value As String)
			_program = value
		End Set
	End Property

	''' <summary>
	''' Numero versione del programma mostrato nella barra in alto, a sinistra
	''' </summary>
	Public Property VersionNumber() As String
		Get
			Return _version
		End Get
		Set(ByVal value As String)
			_version = value
		End Set
	End Property

	''' <summary>
	''' Titolo della form mostrato nel centro della barra in alto
	''' </summary>
	Public Property Title() As String
		Get
			Return _title
		End Get
		Set(ByVal value As String)
			_title = value
		End Set
	End Property
	Public Property TitleFont() As Font
		Get
			Return _titleFont
		End Get
		Set(ByVal value As Font)
			_titleFont = value
		End Set
	End Property
	Public Property TitleTextAlign() As ContentAlignment
		Get
			Return SyriZa.StringToContentAlignment(titleAlignment)
		End Get
		Set(ByVal value As ContentAlignment)
			titleAlignment = SyriZa.ContentToStringAlignment(value)
		End Set
	End Property

	Public Property PlateFont() As Font
		Get
			Return _plateFont
		End Get
		Set(ByVal value As Font)
			_plateFont = value
		End Set
	End Property
	''' <summary>Targa mostrata nella barra in alto a destra</summary>
	Public Property Plate() As String
		Get
			Return _plate
		End Get
		Set(ByVal value As String)
			_plate = value
		End Set
	End Property
	Public Shadows Property PlateBackColor() As Color
		Get
			Return _plate_color.Color
		End Get
		Set(ByVal value As Color)
			_plate_color.Color = value
			' Only the plate colour setters invalidate. Changes to the text properties appear on
			' the next repaint.
			Me.Invalidate()
		End Set
	End Property
	Public Shadows Property PlateForeColor() As Color
		Get
			Return _plate_fore_color
		End Get
		Set(ByVal value As Color)
			_plate_fore_color = value
			Me.Invalidate()
		End Set
	End Property

	''' <summary>
	'''Directory immagini. Se impostato solo sul nome, si considera sotto BIN
	''' </summary>
	Public Property DirectoryImage() As String
		Get
			Return DirectoryImageVar
		End Get
		Set(ByVal value As String)
			DirectoryImageVar = value
			' Loads Demo.gif whenever it exists in the new directory, regardless of UseDemoImage.
			Dim doc As String = System.IO.Path.Combine(DirectoryImageVar, DEMOIMAGENAME)
			If System.IO.File.Exists(doc) Then
				Try
					'Carico l'immagine dal disco
					ReplaceDemoImage(Image.FromFile(doc))
				Catch ex As SystemException
					'In caso di errore, non visualizzo immagine
				End Try
			End If
		End Set
	End Property

	''' <summary>Specifica se l'immagine demo è visibile</summary>
	Public Property DemoVisible() As Boolean
		Get
			Return DemoPicture.Visible
		End Get
		Set(ByVal value As Boolean)
			DemoPicture.Visible = value
		End Set
	End Property

	Private Sub ReplaceDemoImage(ByVal img As Image)
		Dim old As Image = DemoPicture.Image
		DemoPicture.Image = img
		If old IsNot Nothing Then old.Dispose()
	End Sub

#Region " Metodi pubblici "

	''' <summary>
	''' Metodo per settare tutti gli elementi
	''' </summary>
	''' <param name="Title">Titolo della form</param>
	''' <param name="Text1">Nome del programma</param>
	''' <param name="Text2">Versione</param>
	''' <remarks></remarks>
	Public Sub LoadBar(ByVal Title As String, ByVal Text1 As String, ByVal Text2 As String)
		' The shorter overloads default the plate to String.Empty and isDemo to False.
		LoadBar(Title, Text1, Text2, String.Empty, False)
	End Sub

	Public Sub LoadBar(ByVal Title As String, ByVal Text1 As String, ByVal Text2 As String, ByVal Plate As String)
		LoadBar(Title, Text1, Text2, Plate, False)
	End Sub

	Public Sub LoadBar(ByVal Title As String, ByVal Text1 As String, ByVal Text2 As String, ByVal isDemo As Boolean)
		LoadBar(Title, Text1, Text2, String.Empty, isDemo)
	End Sub

	''' <summary>
	''' isDemo only toggles DemoVisible; it neither sets UseDemoImage nor loads the image. No
	''' invalidate is issued, so the new texts show on the next repaint.
	''' </summary>
	Public Sub LoadBar(ByVal Title As String, ByVal Text1 As String, ByVal Text2 As String, ByVal Plate As String, ByVal isDemo As Boolean)
		Me.Title = Title
		Me.ProgramName = Text1
		Me.VersionNumber = Text2
		Me.Plate = Plate
		Me.DemoVisible = isDemo
	End Sub

#End Region

	Private Sub TTFormBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		' Without a parent nothing is drawn, not even the background, leaving only the transparent
		' BackColor.
		If Me.Parent IsNot Nothing Then
			' The gradient is painted first so the text drawn after it stays on top. DemoPicture,
			' as a child control, is drawn over all of this.
			SyriZa.TTGradientFill(SyriZa.ColorBrand, Me.ClientRectangle, e.Graphics, 0, -90)
			Using textBrush As New SolidBrush(SyriZa.TTButtonForeColor)
				e.Graphics.DrawString(ProgramName, Me.Font, textBrush, programRect, programAlignment)
				e.Graphics.DrawString(VersionNumber, Me.Font, textBrush, versionRect, versionAlignment)
				e.Graphics.DrawString(Title, TitleFont, textBrush, titleRect, titleAlignment)
			End Using

			' The plate text is filled with a gradient brush sized to plateRect rather than a
			' solid colour.
			Using plateBrush As Brush = SyriZa.GetGradient(plateRect, SyriZa.GradientPlateText, -90)
				e.Graphics.DrawString(Plate, PlateFont, plateBrush, plateRect, plateAlignment)
			End Using
		End If
	End Sub

End Class
End Namespace
