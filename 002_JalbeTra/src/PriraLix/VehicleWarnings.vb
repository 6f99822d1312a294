' Shows the errors held in a CyreZo.TTListErrors collection as rows of a three-column ListView, in
' a form derived from FenleNix. A constructor stores the list and sets the title bar and the MCTC
' type label. When the window handle is created, the form is translated and gets a default title
' if it has none. On Load, WarningString turns each error into message text, GetSubstring wraps
' that text, and the result is written as a group of highlighted rows followed by a white
' separator; then the columns are sized. All text comes from the shared myTranslator, which must
' be assigned before any constructor that translates, before the handle is created and before
' Load, while the shared IsShown flag follows the Shown and FormClosed events.
#Region " Option "
Option Strict On
Option Explicit On
#End Region

#Region " Imports "
Imports System.Globalization
Imports JalbeTra.ObroLor
#End Region

Namespace PriraLix
''' <summary>
''' The rows are built only in the Load handler, so a list assigned through MyWarnings after Load is
''' not shown.
''' </summary>
Public Class VehicleWarnings
    Inherits JalbeTra.ValsaTra.FenleNix

#Region " Property "

    ''' <summary>
    ''' Backing field, also written directly by the list constructor; only the Load handler reads
    ''' it.
    ''' </summary>
    Private MyWarningsVar As CyreZo.TTListErrors
    Public Property MyWarnings() As CyreZo.TTListErrors
        Get
            Return MyWarningsVar
        End Get
        Set(ByVal value As CyreZo.TTListErrors)
            MyWarningsVar = value
        End Set
    End Property

    ''' <summary>
    ''' The list constructor writes the title bar itself without storing the name here, so this
    ''' stays Nothing unless the property is set.
    ''' </summary>
    Private FileWithErrorNameVar As String
    Public Property FileWithErrorName() As String
        Get
            Return FileWithErrorNameVar
        End Get
        Set(ByVal value As String)
            FileWithErrorNameVar = value
            ' Reads back through the getter, so the title bar shows exactly the value just stored.
            TitleBar.Text = FileWithErrorName
        End Set
    End Property

    ''' <summary>
    ''' Shared by every instance. Load, HandleCreated, WarningString and the constructors that get
    ''' an MCTC type or a file object call it without a null check, so it must be assigned before
    ''' any of them runs.
    ''' </summary>
    Public Shared Property myTranslator() As RenvoNia
        Get
            Return myTranslatorVar
        End Get
        Set(ByVal value As RenvoNia)
            myTranslatorVar = value
        End Set
    End Property
    Private Shared myTranslatorVar As RenvoNia

    ''' <summary>
    ''' Setting Title overwrites whatever a constructor put in the title bar; if the title is still
    ''' non-empty when the handle is created, the default title is not applied.
    ''' </summary>
    Private TitleVar As String
    Public Property Title() As String
        Get
            Return TitleVar
        End Get
        Set(ByVal value As String)
            TitleVar = value
            TitleBar.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller replace the MCTC type label text that a constructor chose.
    ''' </summary>
    Private MctcFileTypeVar As String
    Public Property MctcFileType() As String
        Get
            Return MctcFileTypeVar
        End Get
        Set(ByVal value As String)
            MctcFileTypeVar = value
            LblMctcType.Text = value
        End Set
    End Property

    ''' <summary>
    ''' One flag for the whole class, not one per form: with two forms open, closing either one sets
    ''' it to False.
    ''' </summary>
    Public Shared Property IsShown() As Boolean
        Get
            Return isShownVar
        End Get
        Set(ByVal value As Boolean)
            isShownVar = value
        End Set
    End Property
    Private Shared isShownVar As Boolean

#End Region

#Region " Builders "

    ''' <summary>
    ''' Base constructor used by the other two; it empties the MCTC type label, which stays empty
    ''' unless a type or file object gives it text.
    ''' </summary>
    Sub New()
        InitializeComponent()
        LblMctcType.Text = String.Empty
    End Sub

    ''' <summary>
    ''' The label changes only for a type other than NONE: RESULT_MCTC_1 gets message 0670, and
    ''' every other non-NONE value gets 0671.
    ''' </summary>
    Sub New(ByVal ErrorList As Object, ByVal FileWithErrorName As String, Optional ByVal MctcProtocolType As CyreZo.TTResultFile.enResultMCTCType = CyreZo.TTResultFile.enResultMCTCType.NONE)

        Me.New()
        ' ErrorList is typed Object, but DirectCast needs a CyreZo.TTListErrors or Nothing here;
        ' any other object throws InvalidCastException.
        MyWarningsVar = DirectCast(ErrorList, CyreZo.TTListErrors)
        ' Writes the title bar only; the FileWithErrorName property is bypassed, so its getter
        ' still returns Nothing.
        TitleBar.Text = FileWithErrorName

        'Label per identificare il tipo di File MCTCNet che contiene gli errori visualizzati
        If MctcProtocolType <> CyreZo.TTResultFile.enResultMCTCType.NONE Then
            If MctcProtocolType = CyreZo.TTResultFile.enResultMCTCType.RESULT_MCTC_1 Then
                LblMctcType.Text = myTranslator.TranslateMessage("0670")    '<471>
            Else
                LblMctcType.Text = myTranslator.TranslateMessage("0671")    '<472>
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the form from a CyreZo.TTCommonAccPre object: its ErrorsList becomes the list, and
    ''' the title and label are taken from the file rather than from arguments. Unlike the other two
    ''' constructors, this one always sets the label.
    ''' </summary>
    Sub New(ByVal FileToShow As Object)

        ' Chains with an empty name and type NONE, so the title and label below replace what that
        ' constructor set; FileToShow must be a TTCommonAccPre or the cast throws.
        Me.New(DirectCast(FileToShow, CyreZo.TTCommonAccPre).ErrorsList, String.Empty)
        ' Only the file name part of the path follows the translated prefix; for example, a
        ' FileName of C:\data\car.ini shows "car.ini".
        TitleBar.Text = myTranslator.TranslateMessage("0110") & " " & IO.Path.GetFileName(CType(FileToShow, CyreZo.TTCommonAccPre).FileName)  '<0110>"Errori File : "   
        ' When the alias has errors or warnings, the title switches to the alias file name and the
        ' label uses 0670 instead of 0671.
        If CType(FileToShow, CyreZo.TTCommonAccPre).AliasContainsErrorOrWarnings Then
            LblMctcType.Text = myTranslator.TranslateMessage("0670")    '<471>
            TitleBar.Text = myTranslator.TranslateMessage("0110") & " " & IO.Path.GetFileName(CType(FileToShow, CyreZo.TTCommonAccPre).AliasFileName)  '<0110>"Errori File : "   
        Else
            LblMctcType.Text = myTranslator.TranslateMessage("0671")    '<472>
        End If

    End Sub

#End Region

    'Esce dal form
    Private Sub ESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Esc.Click
        ' Closing raises FormClosed, which clears the shared IsShown flag.
        Close()
    End Sub

    ''' <summary>
    ''' Escape works in two steps: pressing it moves focus to the Esc button, and releasing it
    ''' (KeyUp) clicks that button, which closes the form. While Esc is disabled, Escape does
    ''' nothing.
    ''' </summary>
    Private Sub LstWarnings_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' If esc is enabled, the focus goes to it
                If Esc.Enabled Then Esc.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' The click goes through Esc.Click, so closing follows the same path as a mouse click.
    ''' </summary>
    Private Sub LstWarnings_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                ' If esc is enabled and his focus, execute click
                If Esc.Enabled Then Esc.PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Runs when the window handle is created, after the constructors have set the title.
    ''' Translation happens here, and a title that is empty at this point gets the default message.
    ''' </summary>
    Private Sub VehicleWarnings_HandleCreated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated

        'Translate the form
        myTranslator.TranslateForm(Me)

        If TitleBar.Text = String.Empty Then
            TitleBar.Text = myTranslator.TranslateMessage("1301")           '<1301>Errori Veicolo
        End If

        'Set background color 
        BackColor = JalbeTra.ValsaTra.SyriZa.BackgroundColor
    End Sub

    ''' <summary>
    ''' Repaints a gradient band 60 pixels high across the form's current width at the top, on every
    ''' Paint.
    ''' </summary>
    Private Sub VehicleWarnings_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        JalbeTra.ValsaTra.SyriZa.TTGradientFill(JalbeTra.ValsaTra.SyriZa.GradientWarning, New RectangleF(0, 0, Width, 60), e.Graphics, 0, 90)
    End Sub

    ''' <summary>
    ''' Each error gives a section row, an entry row, one extra row for each wrapped chunk after the
    ''' second, and a white separator. For example, a message wrapped into four chunks gives 1 + 1 +
    ''' 2 + 1 = 5 rows. Afterwards each column is either fitted to its content or left at its
    ''' starting width, and any spare width is shared out.
    ''' </summary>
    Private Sub LstWarnings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Alcune costanti usate percalcolare le dimensioni delle colonne
        Dim TotalWidth As Integer = 0
        Dim i As Integer = 0

        'Set Listview dimension in base al numero di errori
        WarningList.Clear()
        WarningList.View = View.Details
        WarningList.Columns.Clear()

        ' Starting widths are 300, 250 and 300 pixels; the resize loops below may replace them.
        WarningList.Columns.Add(myTranslator.TranslateMessage("1302"), 300, HorizontalAlignment.Center)
        WarningList.Columns.Add(myTranslator.TranslateMessage("1303"), 250, HorizontalAlignment.Center)
        WarningList.Columns.Add(myTranslator.TranslateMessage("1304"), 300, HorizontalAlignment.Center)

        WarningList.FullRowSelect = True
        WarningList.GridLines = True

        'carica la listwiew con i warning passati nella collection
        If MyWarnings Is Nothing Then Return
        ' With no list or an empty list, only the headers appear and the column sizing below is
        ' skipped.
        If MyWarnings.Count = 0 Then Return

        For SectionNumber As Integer = 0 To MyWarnings.Count - 1

            'Stringa da trascrivere nel formato INI
            Dim AllSubstring As String() = GetSubstring(WarningString(MyWarnings.Item(SectionNumber)))

            Dim ItemToInsert As ListViewItem
            Const NumberOfCol As Integer = 3
            Dim StringaArray(NumberOfCol - 1) As String

            'Sezione prima parte di errore
            If MyWarnings.Item(SectionNumber).SectionName = String.Empty AndAlso MyWarnings.Item(SectionNumber).NumberLine = -1 Then
                StringaArray(0) = myTranslator.TranslateMessage("1366")     '<1366>Sezione:
            Else
                StringaArray(0) = MyWarnings.Item(SectionNumber).SectionName & "-"
            End If
            ' The first wrapped chunk goes on the section row and the second on the entry row; the
            ' rest get rows of their own.
            StringaArray(1) = AllSubstring(0)
            StringaArray(2) = MyWarnings.Item(SectionNumber).ConditionSection & "-"

            'Aggiunge un item nella listview
            ItemToInsert = New ListViewItem(StringaArray)
            ItemToInsert.EnsureVisible() ' scroll 
            Me.WarningList.Items.Add(ItemToInsert)
            ' The item just added is the last one, so Count - 1 indexes it; LightSteelBlue marks
            ' every row of one error's group.
            Me.WarningList.Items(WarningList.Items.Count - 1).BackColor = Color.LightSteelBlue

            'Entry: verifica se esinste l'informazione che l'errore riguarda una riga file ini
            If MyWarnings.Item(SectionNumber).NumberLine = -1 Then
                StringaArray(0) = MyWarnings.Item(SectionNumber).EntryName
            Else
                StringaArray(0) = MyWarnings.Item(SectionNumber).EntryName & " " & myTranslator.TranslateMessage("1305") & MyWarnings.Item(SectionNumber).NumberLine.ToString & ")"   '<1305>(Riga N. 
            End If
            ' GetSubstring may return only one chunk, so the second is read only when it exists.
            If (AllSubstring.Length > 1) AndAlso (Not (AllSubstring(1) Is Nothing)) Then
                StringaArray(1) = AllSubstring(1)
            Else
                StringaArray(1) = String.Empty
            End If
            StringaArray(2) = MyWarnings.Item(SectionNumber).ConditionEntry

            'Aggiunge un item nella listview
            ItemToInsert = New ListViewItem(StringaArray)
            ItemToInsert.EnsureVisible() ' scroll 
            Me.WarningList.Items.Add(ItemToInsert)
            Me.WarningList.Items(WarningList.Items.Count - 1).BackColor = Color.LightSteelBlue

            'aggiunge stringhe supplementari
            For SubstringNumber As Integer = 2 To AllSubstring.Length - 1
                Dim StringaArray2(2) As String
                StringaArray2(0) = ""
                StringaArray2(1) = AllSubstring(SubstringNumber)
                StringaArray2(2) = ""

                'Aggiunge un item nella listview
                ItemToInsert = New ListViewItem(StringaArray2)
                ItemToInsert.EnsureVisible() ' scroll 
                Me.WarningList.Items.Add(ItemToInsert)
                Me.WarningList.Items(WarningList.Items.Count - 1).BackColor = Color.LightSteelBlue
            Next

            'Crea una linea bianca come separatore
            Dim StringaArray1(2) As String
            StringaArray1(0) = String.Empty
            StringaArray1(1) = String.Empty
            StringaArray1(2) = String.Empty
            Dim ItemToInsert2 As ListViewItem = New ListViewItem(StringaArray1)
            ItemToInsert2.EnsureVisible() ' scroll 
            Me.WarningList.Items.Add(ItemToInsert2)
            Me.WarningList.Items(WarningList.Items.Count - 1).BackColor = Color.White
        Next
        'imposta la larghezza della prima colonna
        For Each Warninglist_Entry As ListViewItem In WarningList.Items
            If (Warninglist_Entry.SubItems.Item(0).Text <> "-") AndAlso (Warninglist_Entry.SubItems.Item(0).Text.Length > 10) Then
                WarningList.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                Exit For
            End If
        Next
        'imposta la larghezza della seconda colonna
        For Each Warninglist_Entry As ListViewItem In WarningList.Items
            If (Warninglist_Entry.SubItems.Item(1).Text <> "-") AndAlso (Warninglist_Entry.SubItems.Item(1).Text.Length > 10) Then
                WarningList.Columns(1).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                Exit For
            End If
        Next
        'imposta la larghezza della terza colonna
        For Each Warninglist_Entry As ListViewItem In WarningList.Items
            If (Warninglist_Entry.SubItems.Item(2).Text <> "-") AndAlso (Warninglist_Entry.SubItems.Item(2).Text.Length > 10) Then
                WarningList.Columns(2).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                Exit For
            End If
        Next

        'verifica la larghezza totale
        For i = 0 To WarningList.Columns.Count - 1
            TotalWidth += WarningList.Columns(i).Width
        Next

        'adatta le colonne
        If TotalWidth < WarningList.Width Then
            'impostazione formato numero
            Dim instanceFormatNumber As New NumberFormatInfo
            instanceFormatNumber.NumberDecimalSeparator = "."
            instanceFormatNumber.NumberGroupSeparator = String.Empty

            ' Spare width is split evenly and rounded down. For example, a list 1000 wide with
            ' columns of 300 + 251 + 300 = 851 leaves 149 / 3 = 49.67, so each column gets 49 more
            ' and 2 pixels stay unused.
            Dim Extension As Double = (WarningList.Width - TotalWidth) / WarningList.Columns.Count
            For i = 0 To WarningList.Columns.Count - 1
                WarningList.Columns(i).Width += Convert.ToInt32(Math.Floor(Extension), instanceFormatNumber)
            Next
        End If

    End Sub

    Private Sub VehicleWarnings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        IsShown = True
    End Sub

    ''' <summary>
    ''' Clears the shared flag even if another form of this class is still open.
    ''' </summary>
    Private Sub Frm_LstWarnings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        IsShown = False
    End Sub

    'Il parse della stringa di warning per metterla a capo! Torna un array di sting, dove 
    Private Function GetSubstring(ByVal OriginalStr As String) As String()
        ' Splits text into display lines of about 30 to 40 characters, cutting at a space and
        ' dropping it. Text of 40 characters or fewer comes back as one element. Otherwise the
        ' loop looks for the first space in the window from Min to Max and cuts there. If the
        ' window has no space but the text's first space lies at or beyond Min, it cuts there and
        ' stops. If neither holds, the window moves 10 characters left, and the loop gives up once
        ' Min reaches 0. Whatever remains is appended as the last element.
        Dim EndOfLoop As Boolean    'parameter to marking the end of loop
        Dim MinLimitStringChar As Integer = 30  'numero di carratteri minimo dopo cui ho la possibilita di mettere uno spazio
        Dim MaxLimitStringChar As Integer = 40  'numero di carratteri massimo entro cui ho la possibilita di mettere uno spazio
        ' A one-element array for the short case; the split path replaces it with an empty array,
        ' so that ReDim Preserve can add one element per chunk.
        Dim SubStrvet() As String = New String(0) {}
        If (OriginalStr.Length <= MaxLimitStringChar) Then
            SubStrvet(0) = OriginalStr
            Return SubStrvet
        Else
            SubStrvet = New String(-1) {}
            Do
                'Prende un intero di questa dimenzione (min-max)
                Dim tmpString As String = OriginalStr.Substring(MinLimitStringChar, MaxLimitStringChar - MinLimitStringChar)
                EndOfLoop = False                                           'Inizializza il parametro di exit delle linee di testo
                Dim PosfirstSpace As Integer = tmpString.IndexOf(" "c)      'trova la prima occorrenza di spazio a partire dall'indice 30 
                If (PosfirstSpace <> -1) Then
                    ' Example: 50 characters whose first space in the window is at index 34 give
                    ' PosfirstSpace = 4 and a chunk of characters 0 to 33. The remainder from
                    ' index 35 has 15 characters, which ends the loop, and it becomes the second
                    ' chunk.
                    tmpString = OriginalStr.Substring(0, MinLimitStringChar + PosfirstSpace)
                    ReDim Preserve SubStrvet(SubStrvet.Length)              'ridimenzione il vettore delle stringhe aumentando di 1 
                    SubStrvet(SubStrvet.Length - 1) = tmpString             'assegna l'ultimo campo del vector stringhe
                    OriginalStr = OriginalStr.Substring((MinLimitStringChar + PosfirstSpace) + 1)
                Else
                    ' Reached only when the window holds no space. If the text's first space is at
                    ' or beyond Min, which here means at or after Max, the text is cut there,
                    ' giving one chunk longer than Max, and the loop ends.
                    If (OriginalStr.IndexOf(" "c) >= MinLimitStringChar) Then
                        tmpString = OriginalStr.Substring(0, OriginalStr.IndexOf(" "c))
                        ReDim Preserve SubStrvet(SubStrvet.Length)              'ridimenzione il vettore delle stringhe aumentando di 1 
                        SubStrvet(SubStrvet.Length - 1) = tmpString             'assegna l'ultimo campo del vector stringhe
                        OriginalStr = OriginalStr.Substring((OriginalStr.IndexOf(" "c)) + 1)
                        EndOfLoop = True
                    Else
                        ' The narrower window is retried, and the lowered limits stay in force for
                        ' later chunks of the same text. For example, 50 characters with no space
                        ' move the window to 20–30, then to 10–20, then Min reaches 0, and the
                        ' whole text comes back as one element.
                        MinLimitStringChar -= 10
                        MaxLimitStringChar -= 10
                        If (MinLimitStringChar <= 0) Then
                            EndOfLoop = True
                        End If
                    End If
                End If
            Loop While (OriginalStr.Length > MaxLimitStringChar AndAlso Not EndOfLoop)
            ' Appends the remainder, which may still be longer than Max when the loop ended
            ' through EndOfLoop.
            ReDim Preserve SubStrvet(SubStrvet.Length)              'ridimenzione il vettore delle stringhe aumentando di 1 
            SubStrvet(SubStrvet.Length - 1) = OriginalStr           'assegna l'ultimo campo del vector stringhe
            Return SubStrvet
        End If
    End Function

    'Calcola le stringhe di errore da mostrare
    Shared Function WarningString(ByVal err As CyreZo.TTErrorClass) As String

        ' Maps an error to translated text by its ErrorCode. Most codes return one fixed message;
        ' a few append the section, entry or condition names, and
        ' ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK builds its text from the condition type. Codes in
        ' the OK group and any code not listed give an empty string, which Load still shows as an
        ' empty first chunk.
        Dim ConditionSymbol As String
        Dim Must As Boolean, Compare As Boolean

        'Genera una stringa da mostrare
        Select Case err.ErrorCode

            'c'è stato un errore nel calcolo del controllo speciale 
            'il controllo speciale non può essere eseguito per mancanza del file MCTC esito o accettazione, o di una sezione 
            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SECTION_NOT_FOUND_SPECIAL_CHECK
                Return myTranslator.TranslateMessage("1370") & " " & err.SectionName    '<1370>Controllo speciale</1370>

                'c'è stato un errore nel calcolo del controllo speciale 
                'il controllo speciale non può essere eseguito per mancanza del file MCTC esito o accettazione, o di una sezione 
            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK
                Return myTranslator.TranslateMessage("1371") & " " & err.SectionName    '<1371>Formato errato nel controllo speciale sulla sezione</1370>

            Case CyreZo.TTErrorClass.enErrorCode.ERR_CHECK_FILE
                Return myTranslator.TranslateMessage("1306")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_CHECKSUM_ERROR
                Return myTranslator.TranslateMessage("1307")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_DELETE_ACC_FILE
                Return myTranslator.TranslateMessage("1308")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_DUP_ENTRY
                Return myTranslator.TranslateMessage("1309")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_DUP_SECTION
                Return myTranslator.TranslateMessage("1310")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_EMPTY_FILE
                Return myTranslator.TranslateMessage("1311")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_ENTRY_CHECK
                Return myTranslator.TranslateMessage("1312")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND
                Return myTranslator.TranslateMessage("1313")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_FILE_CHECK_NAME
                Return myTranslator.TranslateMessage("1314")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_FILE_FORMAT
                Return myTranslator.TranslateMessage("1315")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_FILE_IN_MEMORY
                Return myTranslator.TranslateMessage("1316")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_FILE_NAME
                Return myTranslator.TranslateMessage("1317")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_FIND_FILE
                Return myTranslator.TranslateMessage("1318")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_INCORRECT_OPERATION
                Return myTranslator.TranslateMessage("1319")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE
                Return myTranslator.TranslateMessage("1320")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND
                Return myTranslator.TranslateMessage("1321")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED
                Return myTranslator.TranslateMessage("1322")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_INI_FILE
                Return myTranslator.TranslateMessage("1323")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_MANDATORY_VALUE
                Return myTranslator.TranslateMessage("1324")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_NOT_MANUAL_VALUE
                Return myTranslator.TranslateMessage("1325")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED
                Return myTranslator.TranslateMessage("1326")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED
                ' The limit shown is today's date plus one year, made into text with the current
                ' culture's date format, so it changes with the day and the locale.
                Return myTranslator.TranslateMessage("1390") & " (<= " & ( _
                    System.DateTime.Now.Date.AddYears(1)) & ")"

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PROTOCOL_DATE
                Return myTranslator.TranslateMessage("1327")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PROTOCOL_VERSION
                Return myTranslator.TranslateMessage("1328")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SECTIONS_NOT_FOUND
                Return myTranslator.TranslateMessage("1329")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SECTIONS_NOT_REQUIRED
                Return myTranslator.TranslateMessage("1330")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_TODAY
                Return myTranslator.TranslateMessage("1331")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY
                Return myTranslator.TranslateMessage("1294")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_NOW
                Return myTranslator.TranslateMessage("1295")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_UGUALEAC2
                ' Needs both condition names; if either one is empty, the generic message 1332 is
                ' used instead.
                If err.ConditionSection <> String.Empty AndAlso err.ConditionEntry <> String.Empty Then
                    Return myTranslator.TranslateMessage("1372") & " " & err.ConditionSection & "-" & err.ConditionEntry & myTranslator.TranslateMessage("1373")      '<1372> "Controllo speciale fallito. La variabile:", <1373> = "rispetta il controllo speciale solo se è <= di quella messa in ACC"   
                Else
                    Return myTranslator.TranslateMessage("1332")    '<1332> "Situazione non confrontabile col file accettazione"
                End If

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT
                Return myTranslator.TranslateMessage("1333")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_ID
                Return myTranslator.TranslateMessage("1375")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_KEYDATE
                Return myTranslator.TranslateMessage("1376")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_PROTOCOL
                Return myTranslator.TranslateMessage("1377")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_HOMOL
                Return myTranslator.TranslateMessage("1378")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_CHECKSUM_COMPARISON
                Return myTranslator.TranslateMessage("1379") & " " & err.SectionName & " - " & err.EntryName     '<1379> "Checksum di "

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_EMPTY
                Return myTranslator.TranslateMessage("1344")    'Il campo non può essere vuoto 

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK
                'Calcolo della tipologia di confronto
                ConditionSymbol = vbCrLf
                ' ConditionSymbol starts as a line break, so a condition type not matched below
                ' gives the prefix, a space and a CRLF. Compare marks types whose message is
                ' followed by ValueToCompare, and Must marks types that may be followed by the
                ' related condition field.
                Must = False
                Compare = False
                Select Case err.ConditionToCheck
                    Case CyreZo.TTMCTCFile.enTypeValue.NONE
                        ConditionSymbol = String.Empty

                    Case CyreZo.TTMCTCFile.enTypeValue.DIVERSO_CON_CHAR_SPECIALE, _
                        CyreZo.TTMCTCFile.enTypeValue.DIVERSO_CON_CHAR_SPECIALE_2, _
                        CyreZo.TTMCTCFile.enTypeValue.DIVERSO        '<1353> tipo = !=
                        ConditionSymbol = myTranslator.TranslateMessage("1335")        'Deve essere diverso
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.MAGGIORE      '<1355> tipo = >
                        ConditionSymbol = myTranslator.TranslateMessage("1337")     'Deve essere maggiore di
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.MAGGIORE_UGUALE       '<1356> tipo = >=
                        ConditionSymbol = myTranslator.TranslateMessage("1338")     'Deve essere maggiore o uguale a
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.MINORE        '<1357> tipo = <
                        ConditionSymbol = myTranslator.TranslateMessage("1339")     'Deve essere minore di
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.MINORE_UGUALE     '<1358> tipo = <=
                        ConditionSymbol = myTranslator.TranslateMessage("1340")     'Deve essere minore o uguale a
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.OBBLIGATORIO      '<1359> tipo = !
                        ConditionSymbol = myTranslator.TranslateMessage("1341")     'È obbligatorio
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.ASSENTE       '<1352> tipo = vuoto
                        ConditionSymbol = myTranslator.TranslateMessage("1334")     '<1334>È vietato 
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.PRESENTE      '<1360> tipo = !vuoto 
                        ConditionSymbol = myTranslator.TranslateMessage("1342")     'È consentito
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.UGUALE          '<1354> tipo = ==
                        ConditionSymbol = myTranslator.TranslateMessage("1343")     'Deve essere uguale
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.UGUALE_CON_CHAR_SPECIALE
                        ConditionSymbol = myTranslator.TranslateMessage("1292")
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.UGUALE_CON_CHAR_SPECIALE_2
                        ConditionSymbol = myTranslator.TranslateMessage("1293")
                        Compare = True
                        Must = True

                    Case CyreZo.TTMCTCFile.enTypeValue.VUOTO     '<1361> tipo = !"" PICCOLO
                        ConditionSymbol = myTranslator.TranslateMessage("1344")     'Il campo deve essere vuoto
                        Must = True

                        'Gestione speciale dei codici MDL e propone mostrazione dei messaggi di errore specifico per asse
                    Case CyreZo.TTMCTCFile.enTypeValue.OBB_ASSECON1RUOTA
                        ' This and the remaining axle and comparison types set neither flag, so
                        ' neither the value nor the related field is appended to their message.
                        ConditionSymbol = myTranslator.TranslateMessage("1345")     'for hand: le 2 condizioni sono obbligatorie

                    Case CyreZo.TTMCTCFile.enTypeValue.OBB_ASSECON2RUOTE
                        ConditionSymbol = myTranslator.TranslateMessage("1345")     'for hand: le 2 condizioni sono obbligatorie

                    Case CyreZo.TTMCTCFile.enTypeValue.VUOTO_ASSECON1RUOTA
                        ConditionSymbol = myTranslator.TranslateMessage("1346")     'for hand: le 2 condizioni sono vuote

                    Case CyreZo.TTMCTCFile.enTypeValue.VUOTO_ASSECON2RUOTE
                        ConditionSymbol = myTranslator.TranslateMessage("1346")     'for hand: le 2 condizioni sono vuote

                    Case CyreZo.TTMCTCFile.enTypeValue.CONFRONTO, _
                        CyreZo.TTMCTCFile.enTypeValue.CONFRONTO_TRA
                        ConditionSymbol = myTranslator.TranslateMessage("1290")     '"confronto tra ACC e ESITO" Definition of types for next developments (see <96>)

                    Case CyreZo.TTMCTCFile.enTypeValue.CONFRONTO_OUT
                        ConditionSymbol = myTranslator.TranslateMessage("1291")     '"confronto settore out ACC(R0)-ESITO(R1)" Definition of types for next developments (see <96>)

                End Select

                'Se è da confrontare compare il valore solo in quel caso
                If Compare Then
                    ' Example: MAGGIORE with ValueToCompare "5", ConditionSection "S1" and
                    ' ConditionEntry "E2" returns message 1347, a space, message 1337, " 5", then
                    ' a space, message 1336 and " S1-E2".
                    Compare = False
                    If (err.ValueToCompare.Length > 0) Then
                        ConditionSymbol &= " " & err.ValueToCompare
                    End If
                End If

                'Se è obbligatorio e ci ono altre condizioni allora compare anche l'obbligatorietà
                If Must Then
                    Must = False
                    ' The related field is appended only when both its section and its entry are
                    ' non-empty.
                    If (err.ConditionSection.Length <> 0 AndAlso err.ConditionEntry.Length <> 0) Then
                        ConditionSymbol = ConditionSymbol & " " & myTranslator.TranslateMessage("1336") & " " & err.ConditionSection & "-" & err.ConditionEntry
                    End If
                End If

                'Ritorna il messaggio
                Return myTranslator.TranslateMessage("1347") & " " & ConditionSymbol       '<1347>Hex</1347>

            Case CyreZo.TTErrorClass.enErrorCode.ERR_NUMBER_LANE
                Return myTranslator.TranslateMessage("1348")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_REMOVING_SECTION
                Return myTranslator.TranslateMessage("1349")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_SECTION_NOT_FOUND
                Return myTranslator.TranslateMessage("1350")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_VEHICLE
                Return myTranslator.TranslateMessage("1351")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_WRITE_FILE
                Return myTranslator.TranslateMessage("1352")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_CODE_FORMAT
                Return myTranslator.TranslateMessage("1354")

            Case CyreZo.TTErrorClass.enErrorCode.UNUSED
                Return myTranslator.TranslateMessage("1355")

            Case CyreZo.TTErrorClass.enErrorCode.CODERRORE_NOT_EMPTY
                Return myTranslator.TranslateMessage("1356")

            Case CyreZo.TTErrorClass.enErrorCode.EXCEPTION_SOURCE_CODE
                Return myTranslator.TranslateMessage("1357")

            Case CyreZo.TTErrorClass.enErrorCode.ERR_EXTERNALFILE_NOTFOUND
                Return myTranslator.TranslateMessage("1358")

            ' These codes have no Return in their branch, so control leaves the Select and reaches
            ' the final Return of an empty string.
            Case CyreZo.TTErrorClass.enErrorCode.OK, _
                CyreZo.TTErrorClass.enErrorCode.ERR_REMOVING_ENTRY, _
                CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_MISSING_CHECKSUM_CODE, _
                CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_CODE_READ, _
                CyreZo.TTErrorClass.enErrorCode.ERR_PUBL_PRIV_KEY_FILE_NOT_FOUND, _
                CyreZo.TTErrorClass.enErrorCode.ERR_PUBL_KEY_FILE_NOT_FOUND, _
                CyreZo.TTErrorClass.enErrorCode.ERR_HASP_NOT_FOUND

            Case CyreZo.TTErrorClass.enErrorCode.ERR_START_CHAR
                Return myTranslator.TranslateMessage("1359")

            ' Any other code value also produces an empty message.
            Case Else
                Return String.Empty
        End Select

        Return String.Empty
    End Function

    'Verfica quando viene fatto click sul mouse
    Private Sub WarningList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningList.SelectedIndexChanged
        ' Shows the first two cells of the first selected row, joined by four spaces, as the
        ' list's tooltip. When the selection becomes empty, SelectedItems(0) throws, the empty
        ' Catch swallows the exception, and the previous tooltip text stays.
        Try
            Dim SelectedText As String = WarningList.SelectedItems(0).SubItems(0).Text & "    " & WarningList.SelectedItems(0).SubItems(1).Text
            Me.ToolTip1.SetToolTip(Me.WarningList, SelectedText)
        Catch
        End Try
    End Sub

End Class
End Namespace
