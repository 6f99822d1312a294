' Shows a list of file entries with their manual values in a pop-up or full-screen dialog, lets
' the user type a note for each, and on F1 groups the notes by file type into ListOfNotes.
' MyTranslator must be set first, because it fills the predefined notes and the title, and it is
' read by the handle-creation handler, by SetValuesToShows and by the default-note rules.
' SetValuesToShows can be called more than once, and it adds rows to the list control. Each row
' added also adds its file type to ListOfTypeFile, so the two stay index-aligned, which the F1
' handler relies on.
Namespace ValsaTra

  Friend Class TTNote

#Region "Variabili "
    ''' <summary>
    ''' Both sizes are taken in the constructor, before any TypeForm is chosen, and SetPage switches
    ''' between them.
    ''' </summary>
    Private SIZE_FULL_SCREEN As System.Drawing.Size
    Private SIZE_POP_UP As System.Drawing.Size
    Private TypeFormVar As Note.enTypeForm
    Private TitleVar As String
    Private TitleFontVar As System.Drawing.Font
    Private TitleAlignetVar As System.Drawing.StringFormat
    Private myTranslatorVar As JalbeTra.ObroLor.RenvoNia
    Private ambNote As String
    Private rpmNote As String
    Private esitoNote As String
    Private autoElettr As String
    Private ResultVar As Note.enResult
    ''' <summary>
    ''' Created again each time the window handle is created, so notes from a previous showing are
    ''' not kept there.
    ''' </summary>
    Private ListOfNotesVar As JalbeTra.ValsaTra.ListNotes
    ''' <summary>
    ''' One file type per row of the list control, in row order, so index k here describes row k.
    ''' </summary>
    Private ListOfTypeFile As List(Of Note.enFileType)
#End Region

    ''' <summary>
    ''' Sets what the page reads before it is shown: the pop-up size (the designer's) and the full
    ''' screen size, the title's font and top-centre alignment, and the handlers of the page.
    ''' </summary>
    Friend Sub New()
      InitializeComponent()
      SIZE_POP_UP = Me.Size
      SIZE_FULL_SCREEN = Screen.PrimaryScreen.Bounds.Size
      TitleVar = String.Empty
      TitleFontVar = New System.Drawing.Font("Arial", 30, System.Drawing.FontStyle.Bold)
      TitleAlignetVar = New System.Drawing.StringFormat With {.Alignment = System.Drawing.StringAlignment.Center, .LineAlignment = System.Drawing.StringAlignment.Near}
      AddHandler Me.HandleCreated, AddressOf TTNote_HandleCreated
      AddHandler Me.KeyDown, AddressOf TTNote_KeyDown
      AddHandler Me.KeyUp, AddressOf TTNote_KeyUp
      AddHandler Me.Paint, AddressOf TTNote_Paint
    End Sub

#Region "Proprietà "

    Friend Property TypeForm() As Note.enTypeForm
      Get
        Return TypeFormVar
      End Get
      Set(ByVal value As Note.enTypeForm)
        TypeFormVar = value
        ' Re-lays out the page right away. HandleCreated calls SetPage again, so setting the type
        ' either before or after showing works.
        SetPage()
      End Set
    End Property

    Friend Property MyTranslator() As JalbeTra.ObroLor.RenvoNia
      Get
        Return myTranslatorVar
      End Get
      Set(ByVal value As JalbeTra.ObroLor.RenvoNia)
        myTranslatorVar = value
        ' Setting the translator rebuilds the four default notes and the title in the current
        ' language and offers the notes as the list control's predefined choices. The default
        ' notes are then reused by CreateDefaultNotes.
        ambNote = MyTranslator.TranslateMessage("0505")
        rpmNote = MyTranslator.TranslateMessage("0506")
        esitoNote = MyTranslator.TranslateMessage("0507")
        autoElettr = MyTranslator.TranslateMessage("0508")
        TitleVar = MyTranslator.TranslateMessage("0504")
        Dim PredefValues As New System.Collections.Specialized.StringCollection()
        PredefValues.Add(ambNote)
        PredefValues.Add(rpmNote)
        PredefValues.Add(esitoNote)
        PredefValues.Add(autoElettr)
        Me.ListNotes.PredefinedValues = PredefValues
      End Set
    End Property

    Friend ReadOnly Property Result() As Note.enResult
      Get
        Return ResultVar
      End Get
    End Property

    Friend ReadOnly Property ListOfNotes() As JalbeTra.ValsaTra.ListNotes
      Get
        Return ListOfNotesVar
      End Get
    End Property

#End Region

#Region "Metodi Pubblici/Privati "

    Private Sub SetPage()
      Esc.UseColorBrand = True
      F1.UseColorBrand = True
      Select Case TypeFormVar
        Case Note.enTypeForm.POP_UP
          Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
          Me.Size = SIZE_POP_UP
          Info1.ForeColor = SyriZa.TTButtonForeColor
          Info1.Width = Me.Size.Width - 2 * Info1.Left
        Case Note.enTypeForm.FULL_SCREEN
          Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
          Me.Size = SIZE_FULL_SCREEN
          Info1.ForeColor = System.Drawing.Color.White
      End Select
      ' Buttons sit 95 pixels above the bottom, and the list ends 50 pixels above them. With a
      ' height of 600, Esc.Top is 505 and the list's bottom edge is at 455.
      Esc.Top = Me.Height - 95
      F1.Top = Esc.Top
      Me.ListNotes.Height = Esc.Top - 50 - Me.ListNotes.Top
      Me.ListNotes.Width = Me.Width - 24 - Me.ListNotes.Left
      Me.Refresh()
    End Sub

    ''' <summary>
    ''' Picks a suggested note for an entry by comparing it with translated entry names. The first
    ''' matching branch wins, so the FON-only rule is tested before the general ones. Plain
    ''' String.Equals here is case-sensitive, while the rpm rule matches any entry whose name
    ''' contains the translated text. It returns an empty string when nothing matches.
    ''' </summary>
    Private Function CreateDefaultNotes(ByVal EntryName As String, ByVal TypeOfTheFile As Note.enFileType) As String
      Dim DefaultNote As String
      If String.Equals(EntryName, myTranslatorVar.TranslateMessage("0509")) And TypeOfTheFile = Note.enFileType.FON Then
        DefaultNote = myTranslatorVar.TranslateMessage("0510")
      ElseIf String.Equals(EntryName, myTranslatorVar.TranslateMessage("0514")) Or String.Equals(EntryName, myTranslatorVar.TranslateMessage("0511")) Or String.Equals(EntryName, myTranslatorVar.TranslateMessage("0512")) Or String.Equals(EntryName, myTranslatorVar.TranslateMessage("0513")) Or String.Equals(EntryName, myTranslatorVar.TranslateMessage("0519")) Then
        DefaultNote = ambNote
      ElseIf EntryName.IndexOf(myTranslatorVar.TranslateMessage("0515")) <> -1 Then
        DefaultNote = rpmNote
      ElseIf (TypeOfTheFile = Note.enFileType.FON Or TypeOfTheFile = Note.enFileType.FAR) And String.Equals(EntryName, myTranslatorVar.TranslateMessage("0516")) Then
        DefaultNote = esitoNote
      ElseIf EntryName = MyTranslator.TranslateMessage("0518") Then
        DefaultNote = esitoNote
      Else
        DefaultNote = String.Empty
      End If
      Return DefaultNote
    End Function

    Friend Sub SetValuesToShows(ByVal FileName As String, ByVal TypeOfTheFile As Note.enFileType, ByVal ListOfEntryAndManualValue As System.Collections.Specialized.NameValueCollection)
      Dim i As Integer
      Dim FixedColumnsWidth As Integer
      ' The columns are built only on the first call. A file-name column is added only when that
      ' first call has entries and a non-empty FileName. Either way, later calls reuse the same 3-
      ' or 4-column layout.
      If Me.ListNotes.Columns.Count = 0 Then
        If ListOfEntryAndManualValue Is Nothing OrElse ListOfEntryAndManualValue.Count = 0 Then
          Info1.Visible = False
        Else
          Info1.Visible = True
          If FileName.Length > 0 Then
            Me.ListNotes.Columns.Add(MyTranslator.TranslateMessage("0501"), 80, HorizontalAlignment.Left)
          End If
        End If
        Me.ListNotes.Columns.Add(MyTranslator.TranslateMessage("0502"), 200, HorizontalAlignment.Left)
        Me.ListNotes.Columns.Add(MyTranslator.TranslateMessage("0503"), 210, HorizontalAlignment.Left)
        ' The first three column widths add up to 490 (80 + 200 + 210), and 10 more is left for
        ' the border. The note column fills the rest, so with a 1000-pixel list it gets 500.
        FixedColumnsWidth = 490
        Me.ListNotes.Columns.Add(MyTranslator.TranslateMessage("0504"), Me.ListNotes.Width - FixedColumnsWidth - 10, HorizontalAlignment.Left)
        ' Marks the last column, the note column, as the one the user may edit.
        Me.ListNotes.ModificableColumn = Me.ListNotes.Columns.Count
      End If
      If ListOfTypeFile Is Nothing Then
        ListOfTypeFile = New List(Of Note.enFileType)()
      End If
      Dim EntryName As String
      Dim k As Integer
      Dim col As Integer
      Dim Values() As String
      Dim EntryOfFile As String
      Dim EntryText As String
      Dim NewItem() As String
      Dim j As Integer
      If ListOfEntryAndManualValue IsNot Nothing Then
        For k = 0 To ListOfEntryAndManualValue.Count - 1
          ListOfTypeFile.Add(TypeOfTheFile)
          Values = New String(Me.ListNotes.Columns.Count - 1) {}
          col = 0
          ' With four columns, the file name goes first in upper case and everything else shifts
          ' right by one, so the note always ends up in the last cell.
          If Me.ListNotes.Columns.Count = 4 Then
            If FileName.Length > 0 Then
              Values(col) = FileName.ToUpper()
            Else
              Values(col) = String.Empty
            End If
            col += 1
          End If
          Values(col) = ListOfEntryAndManualValue.GetKey(k)
          EntryName = Values(col)
          col += 1
          Values(col) = ListOfEntryAndManualValue(k)
          col += 1
          Values(col) = CreateDefaultNotes(EntryName, TypeOfTheFile)
          Me.ListNotes.Items.Add(New ListViewItem(Values))
        Next
      End If
      ' Searches for the row carrying the translated marker entry. In the 4-column layout it
      ' counts only when it belongs to this FileName, and the comparison ignores case, which
      ' matches the upper-cased file cell.
      If Me.ListNotes.Columns.Count = 4 Then
        For i = 0 To Me.ListNotes.Items.Count - 1
          If String.Equals(Me.ListNotes.Items(i).Text, FileName, StringComparison.InvariantCultureIgnoreCase) Then
            EntryOfFile = Me.ListNotes.Items(i).SubItems(1).Text
            If String.Equals(EntryOfFile, myTranslatorVar.TranslateMessage("0517")) Then
              Exit For
            End If
          End If
        Next
      Else
        For i = 0 To Me.ListNotes.Items.Count - 1
          EntryText = Me.ListNotes.Items(i).Text
          If String.Equals(EntryText, myTranslatorVar.TranslateMessage("0517"), StringComparison.InvariantCultureIgnoreCase) Then
            Exit For
          End If
        Next
      End If
      ' VB leaves the loop counter at Items.Count when no Exit For happened, so this test means
      ' the marker row is missing. Adding it here makes one marker row per file name, or a single
      ' one in the 3-column layout.
      If i = Me.ListNotes.Items.Count Then
        ListOfTypeFile.Add(TypeOfTheFile)
        NewItem = New String(Me.ListNotes.Columns.Count - 1) {}
        For j = 0 To NewItem.Count() - 1
          NewItem(j) = String.Empty
        Next
        If Me.ListNotes.Columns.Count = 4 Then
          NewItem(0) = FileName.ToUpper()
        End If
        ' Count - 3 is the entry column in both layouts: index 1 with four columns and index 0
        ' with three.
        NewItem(Me.ListNotes.Columns.Count - 3) = myTranslatorVar.TranslateMessage("0517")
        Me.ListNotes.Items.Add(New ListViewItem(NewItem))
      End If
    End Sub

#End Region

#Region "Eventi "

    Private Sub TTNote_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs)
      SetPage()
      ' Translation and a fresh notes list are set up here, so MyTranslator must already be
      ' assigned before the form is shown.
      myTranslatorVar.TranslateForm(Me)
      Me.BackColor = SyriZa.BackgroundColor
      ResultVar = Note.enResult.NONE
      ListOfNotesVar = New JalbeTra.ValsaTra.ListNotes()
      F1.Select()
    End Sub

    Private Sub TTNote_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
      ' Modifier keys on their own are ignored. Escape and F1 only move focus on key down, and
      ' KeyUp performs the click, so the action fires on release.
      If Not (e.KeyCode = Keys.Control) And Not (e.KeyCode = Keys.Alt) And Not (e.KeyCode = Keys.Shift) Then
        Select Case e.KeyCode
          Case Keys.Escape
            If Esc.Enabled Then
              Esc.Focus()
            End If
          Case Keys.F1
            If F1.Enabled Then
              F1.Focus()
            End If
        End Select
      End If
    End Sub

    Private Sub TTNote_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
      If Not (e.KeyCode = Keys.Control) And Not (e.KeyCode = Keys.Alt) And Not (e.KeyCode = Keys.Shift) Then
        Select Case e.KeyCode
          Case Keys.Escape
            If Esc.Enabled Then
              Esc.PerformClick()
            End If
          Case Keys.F1
            If F1.Enabled Then
              F1.PerformClick()
            End If
        End Select
      End If
    End Sub

    Private Sub TTNote_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
      ' Full screen gets only the dark rounded background. The pop-up also gets a 70-pixel
      ' gradient header, with the title drawn centred at the top of the client area.
      If TypeFormVar = Note.enTypeForm.FULL_SCREEN Then
        SyriZa.TTRoundFill(SyriZa.TTFormDarkGrayGraduated, Me.ClientRectangle, e.Graphics)
      Else
        SyriZa.TTRoundFill(SyriZa.TTMessageMediumGrayGraduated, Me.ClientRectangle, e.Graphics)
        SyriZa.TTGradientFill(SyriZa.TTMessageMediumGrayGraduated, New System.Drawing.RectangleF(0.0!, 0.0!, Me.Width, 70.0!), e.Graphics, 0.0!, -90.0!)
        e.Graphics.DrawString(TitleVar, TitleFontVar, SyriZa.GetGradient(Me.ClientRectangle, SyriZa.GradientDark, 90.0!), Me.ClientRectangle, TitleAlignetVar)
      End If
    End Sub

    Private Sub F1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles F1.Click
      ResultVar = Note.enResult.MEMORIZE
      ' The list control commits what was typed before the note cells are read.
      Me.ListNotes.MemorizeNotes()
      Dim NotesText As String
      Dim CurrentType As Note.enFileType = ListOfTypeFile(0)
      NotesText = String.Empty
      Dim i As Integer
      Dim EntryName As String
      Dim k As Integer
      Dim CurrentNote As String
      ' Any row with an empty note, other than the marker row, stops the save. The handler returns
      ' without closing, but Result has already been set to MEMORIZE.
      For i = 0 To Me.ListNotes.Items.Count - 1
        If Me.ListNotes.Items(i).SubItems(Me.ListNotes.Columns.Count - 1).Text.Length = 0 Then
          EntryName = String.Empty
          If Me.ListNotes.Columns.Count = 4 Then
            EntryName = Me.ListNotes.Items(i).SubItems(1).Text
          Else
            EntryName = Me.ListNotes.Items(i).Text
          End If
          If Not String.Equals(EntryName, myTranslatorVar.TranslateMessage("0517"), StringComparison.InvariantCultureIgnoreCase) Then
            Exit Sub
          End If
        End If
      Next
      ' Walks the rows in order and joins the notes of each consecutive run of the same file type
      ' with " - ", skipping empty notes and text already contained. For rows typed FON, FON, FAR
      ' with notes "A", "A", "B", it adds (FON, "A") when the type changes and (FAR, "B") after
      ' the loop.
      For k = 0 To ListOfTypeFile.Count - 1
        If CurrentType = ListOfTypeFile(k) Then
          CurrentNote = Me.ListNotes.Items(k).SubItems(Me.ListNotes.Columns.Count - 1).Text
          If CurrentNote.Length > 0 AndAlso NotesText.IndexOf(CurrentNote) = -1 Then
            If NotesText.Length > 0 Then
              NotesText = NotesText & " - " & CurrentNote
            Else
              NotesText &= CurrentNote
            End If
          End If
        Else
          If NotesText.Length > 0 Then
            ListOfNotesVar.Add(CurrentType, NotesText)
          End If
          CurrentType = ListOfTypeFile(k)
          ' A new run starts with the raw note of its first row. That note is not checked for
          ' emptiness, unlike the notes appended inside a run.
          NotesText = Me.ListNotes.Items(k).SubItems(Me.ListNotes.Columns.Count - 1).Text
        End If
      Next
      If NotesText.Length > 0 Then
        ListOfNotesVar.Add(CurrentType, NotesText)
      End If
      Me.Close()
    End Sub

    Private Sub Esc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Esc.Click
      ' Cancelling leaves ListOfNotes as it was created, so callers should check Result before
      ' reading it.
      ResultVar = Note.enResult.CANCEL
      Me.Close()
    End Sub

#End Region

  End Class

End Namespace
