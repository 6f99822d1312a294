' A user control that shows a configuration file as a two-level list and lets the user edit one
' value column in place. Each section becomes a coloured bold header row, followed by one row per
' entry with its value. For ACC-type files that have an alias, a third column holds a derived
' value. Clicking or pressing Enter on the editable column lays ComboToShowColumn1 over the cell.
' MemorizedValue writes the combo text back and hides the combo, and hiding raises VisibleChanged,
' which runs LoadData to recompute the third column. SaveAllData walks the rows in display order
' and writes every entry back to whichever file was loaded, chosen by whether TTFileMCTC is set.
Imports System.Windows.Forms
Imports JalbeTra.ObroLor

Namespace ValsaTra
Public Class TTEditListView


#Region "DECLARATIONS"


    ''' <summary>
    ''' Base name of the messages file; SetTranslator appends the language code to it as the
    ''' extension.
    ''' </summary>
    Private Const MSG As String = "MsgJalbeTra"
    ''' <summary>
    ''' Values offered by the first combo. For a generic list, MemorizedValue appends each new text
    ''' the user types. For an ACC list, ReloadValueFromFile replaces the contents with the values
    ''' the file gives for the selected entry.
    ''' </summary>
    Private PredefinedValuesVar As Specialized.StringCollection

    ''' <summary>
    ''' 1-based numbers of the columns edited by the first and second combo: value n means Columns(n
    ''' - 1). The constructor's -1, like 0, disables editing, because every handler tests for a
    ''' value greater than 0.
    ''' </summary>
    Private ModificableColumnVar As Integer
    Private ModificableColumn2Var As Integer
    ''' <summary>
    ''' Row currently being edited. It is set on mouse down or Enter and read by MemorizedValue,
    ''' ShowCombo, LoadAccPossibleValues and the VisibleChanged handlers, so the pending edit must
    ''' be committed before it changes.
    ''' </summary>
    Private SelectedItem As ListViewItem

    ''' <summary>
    ''' Read only by LoadData: ACC_AC2 recomputes the derived third column after an edit, while
    ''' GENERIC goes to LoadStrings.
    ''' </summary>
    Private ListTypeVar As ListTypeEn = ListTypeEn.GENERIC

    Private LanguageToUseVar As String

    ''' <summary>
    ''' Raised by ShowCombo after the user confirms the warning dialog on a row listed in
    ''' DeleteFileResEntries.
    ''' </summary>
    Public Event DeleteResultFile()

    ''' <summary>
    ''' Number of rows treated as one page, used as the scrollbar LargeChange and as the scroll
    ''' offset. topMostItem holds the previous scrollbar value, so a scroll can be told apart as up
    ''' or down.
    ''' </summary>
    Private maxNoOfVisibleItems As Integer = 20
    Private topMostItem As Integer = 0

    ''' <summary>
    ''' Both collections hold upper-cased entry names, and ShowCombo upper-cases the row's first
    ''' cell before looking it up.
    ''' </summary>
    Private NotModifyVar As Specialized.StringCollection = New Specialized.StringCollection
    Private DeleteFileResEntriesVar As Specialized.StringCollection = New Specialized.StringCollection
    Private myTranslatorVar As ObroLor.RenvoNia

    ''' <summary>
    ''' Set only by LoadAccFileListView. While it is Nothing, MemorizedValue learns typed values and
    ''' SaveAllData writes the generic file instead.
    ''' </summary>
    Private TTFileMCTC As CyreZo.TTViewFileMCTC
    ''' <summary>The INI shown by LoadGenericFileListView, which SaveAllData writes back.</summary>
    Private GenericFileName As String

    Private CompareWithVar As String = Nothing
    ''' <summary>
    ''' Loaded only when the ACC file has an alias. Its error list also paints rows red, and
    ''' LoadAccPossibleValues reads its MCTCType.
    ''' </summary>
    Private FileToCompare As CyreZo.TTCommonAccPre
    ''' <summary>
    ''' Extension of the file given to LoadAccFileListView; an upper-cased ".ACC" or ".AC2" enables
    ''' hiding of the VIS and ESITO sections.
    ''' </summary>
    Private ExtensionFile As String
    ''' <summary>
    ''' Section names of the loaded file. ReloadValueFromFile uses them to refuse editing of header
    ''' rows.
    ''' </summary>
    Private Sections As Specialized.StringCollection
    Private ErrorColorEntry As System.Drawing.Color = Color.Red
    ''' <summary>
    ''' Header rows are painted with this colour, and LoadAccPossibleValues finds a row's section by
    ''' searching upward for this colour. Entry rows therefore must never share it, and it must be
    ''' set before loading.
    ''' </summary>
    Private SectionBackColorVar As System.Drawing.Color = Color.LightCyan

    ''' <summary>
    ''' When False, ACC and AC2 loading skips every section whose name starts with VIS or ESITO,
    ''' ignoring case. It must be set before LoadAccFileListView runs.
    ''' </summary>
    Public ShowVisualInspection As Boolean = False

    Private CanModifyVar As Boolean


#End Region

#Region "Initialize"
    ''' <summary>
    ''' Starting both editable columns at -1 keeps the mouse and key handlers from opening an editor
    ''' until ModificableColumn is assigned.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.PredefinedValuesVar = New Specialized.StringCollection
        Me.ModificableColumnVar = -1
        Me.ModificableColumn2Var = -1
    End Sub

    ''' <summary>
    ''' MyTranslator is assigned only here, and ShowCombo reads its messages for the delete warning,
    ''' so this must run before a row listed in DeleteFileResEntries can be opened.
    ''' </summary>
    Public Sub SetTranslator(ByVal LanguageToUse As String, ByVal PathMessagesFile As String)

        Me.LanguageToUseVar = LanguageToUse
        ' Example: language "EN" and folder "Msg" give "Msg\MsgJalbeTra.EN".
        Dim PathMsg As String = IO.Path.Combine(PathMessagesFile, MSG + "." + LanguageToUse)
        Me.MyTranslator = New ObroLor.RenvoNia(PathMsg)

    End Sub

#End Region

#Region "ListView"

    Public Property ShowItemToolTips() As Boolean
        Get
            Return MyList.ShowItemToolTips
        End Get
        Set(ByVal value As Boolean)
            MyList.ShowItemToolTips = value
        End Set
    End Property

    Public Shadows Property ListType As ListTypeEn
        Get
            Return ListTypeVar
        End Get
        Set(ByVal value As ListTypeEn)
            ListTypeVar = value
        End Set
    End Property
    ''' <summary>
    ''' Font is kept on the control only; both loaders build every row font from it at 4 points
    ''' smaller, for example 12 pt giving 8 pt rows.
    ''' </summary>
    Public Overloads Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
        End Set
    End Property


    ''' <summary>
    ''' Set on both the control and the inner list so the rows take the colour and not only the
    ''' frame.
    ''' </summary>
    Public Overloads Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.ForeColor = value
            MyList.ForeColor = value
        End Set
    End Property


    Public Shadows Property GridLines() As Boolean
        Get
            Return MyList.GridLines
        End Get
        Set(ByVal value As Boolean)
            MyList.GridLines = value
        End Set
    End Property


    Public Overloads Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
            MyList.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' These return the inner list's own collections, so rows added through Items bypass the
    ''' padding to Columns.Count that ItemsAdd performs.
    ''' </summary>
    Public ReadOnly Overloads Property Columns As ListView.ColumnHeaderCollection
        Get
            Return MyList.Columns
        End Get
    End Property

    Public ReadOnly Overloads Property Items As ListView.ListViewItemCollection
        Get
            Return MyList.Items
        End Get
    End Property

    Public Property PredefinedValues As Specialized.StringCollection
        Get
            Return Me.PredefinedValuesVar
        End Get
        Set(ByVal value As Specialized.StringCollection)
            Me.PredefinedValuesVar = value
        End Set
    End Property

    ''' <summary>
    ''' Clamped to the range 0 to Columns.Count, so the columns must be added first. With 3 columns,
    ''' 5 becomes 3 and -2 becomes 0, which disables editing; with no columns every value becomes 0.
    ''' </summary>
    Public Property ModificableColumn As Integer
        Get
            Return Me.ModificableColumnVar
        End Get
        Set(ByVal value As Integer)
            If value > Me.Columns.Count Then
                value = Me.Columns.Count
            End If
            If value < 0 Then
                value = 0
            End If
            Me.ModificableColumnVar = value
        End Set
    End Property


    Public Property ModificableColumn2 As Integer
        Get
            Return Me.ModificableColumn2Var
        End Get
        Set(ByVal value As Integer)
            If value > Me.Columns.Count Then
                value = Me.Columns.Count
            End If
            If value < 0 Then
                value = 0
            End If
            Me.ModificableColumn2Var = value
        End Set
    End Property

    ''' <summary>
    ''' These style only the first combo editor, not the list rows.
    ''' </summary>
    Public Property ListFont As Drawing.Font
        Get
            Return Me.ComboToShowColumn1.Font
        End Get
        Set(ByVal value As Drawing.Font)
            Me.ComboToShowColumn1.Font = value
        End Set
    End Property

    Public Property ListBackColor As Drawing.Color
        Get
            Return Me.ComboToShowColumn1.BackColor
        End Get
        Set(ByVal value As Drawing.Color)
            Me.ComboToShowColumn1.BackColor = value
        End Set
    End Property


    Public Property ListForeColor As Drawing.Color
        Get
            Return Me.ComboToShowColumn1.ForeColor
        End Get
        Set(ByVal value As Drawing.Color)
            Me.ComboToShowColumn1.ForeColor = value
        End Set
    End Property

    Public Property SectionBackColor As Drawing.Color
        Get
            Return Me.SectionBackColorVar
        End Get
        Set(ByVal value As Drawing.Color)
            Me.SectionBackColorVar = value
        End Set
    End Property

    Public Overloads Sub ColumnsHeaderAdd(ByVal TextString As String, ByVal WidthDimension As Integer, ByVal textAlign As HorizontalAlignment)
        Me.MyList.Columns.Add(TextString, WidthDimension, textAlign)
    End Sub


    Public Overloads Sub ColumnsHeaderAdd(ByVal value As ColumnHeader)
        Me.MyList.Columns.Add(value)
    End Sub


    Public Overloads Sub ColumnsHeaderAdd(ByVal TextString As String, ByVal WidthDimension As Integer)
        Me.MyList.Columns.Add(TextString, WidthDimension)
    End Sub


    ''' <summary>
    ''' ListView.Clear drops columns as well as rows, so columns must be added again before
    ''' ModificableColumn is set. TTFileMCTC and Sections are left as they are.
    ''' </summary>
    Public Shadows Sub Clear()
        Me.MyList.Clear()
    End Sub

    ''' <summary>
    ''' Pads the new row with one empty subitem per extra column, so every row holds Columns.Count
    ''' cells; with 3 columns it gets the text plus 2 empty cells.
    ''' </summary>
    Public Overloads Sub ItemsAdd(ByVal TextString As String)

        Me.MyList.Items.Add(TextString)

        Dim i As Integer
        For i = 1 To Me.MyList.Columns.Count - 1
            Dim MySubItem As ListViewItem.ListViewSubItem
            MySubItem = New ListViewItem.ListViewSubItem(MyList.Items(Me.MyList.Items.Count - 1), String.Empty)
            MyList.Items(Me.MyList.Items.Count - 1).SubItems.Add(MySubItem)
        Next


    End Sub

    ''' <summary>
    ''' Trims surplus subitems from the end, then pads short rows. With 3 columns, an item with 5
    ''' subitems loses indexes 4 and 3, and an item with 1 gets 2 empty cells.
    ''' </summary>
    Public Overloads Sub ItemsAdd(ByVal Value As ListViewItem)
        If Value.SubItems.Count > Columns.Count Then
            For i As Integer = Value.SubItems.Count - 1 To Columns.Count Step -1
                Value.SubItems.RemoveAt(i)
            Next
        End If

        Me.MyList.Items.Add(Value)

        If Not Value.SubItems.Count = Me.Columns.Count Then
            Dim j As Integer
            For j = Value.SubItems.Count To Me.MyList.Columns.Count - 1
                Dim MySubItem As ListViewItem.ListViewSubItem
                MySubItem = New ListViewItem.ListViewSubItem(MyList.Items(Me.MyList.Items.Count - 1), String.Empty)
                MyList.Items(Me.MyList.Items.Count - 1).SubItems.Add(MySubItem)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The check refuses only when the row already has more than Columns.Count subitems; a row with
    ''' exactly Columns.Count still accepts one more.
    ''' </summary>
    Public Sub SubItemsAdd(ByVal index As Integer, ByVal value As ListViewItem.ListViewSubItem)
        If Me.MyList.Items(index).SubItems.Count > Me.Columns.Count Then
            MsgBox("Si sta cercando di inserire troppi valori", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Me.MyList.Items(index).SubItems.Add(value)
    End Sub


    ''' <summary>
    ''' Finds the first row whose text equals Sec, then the first row from there onward whose text
    ''' equals Ent, colours it and stops. The match is case-sensitive and is not limited to that
    ''' section, so an Ent further down under another section can be the one coloured.
    ''' </summary>
    Public Sub UnderlineSecEntry(ByVal Sec As String, ByVal Ent As String, ByVal Color As Color)
        For i As Integer = 0 To MyList.Items.Count - 1
            If MyList.Items(i).Text.Equals(Sec) Then
                For j As Integer = i To MyList.Items.Count - 1
                    If MyList.Items(j).Text.Equals(Ent) Then
                        MyList.Items(j).BackColor = Color
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub


#Region "EVENTS"

    ''' <summary>
    ''' Both list and control mouse events arrive here, forwarded by MyList_MouseDown. LeftPos sums
    ''' the widths of the columns before the editable one: with widths 100 and 150 and
    ''' ModificableColumn 2, LeftPos is 100 and a hit needs 100 &lt; X &lt; 250.
    ''' </summary>
    Private Sub TTEditListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If Me.ModificableColumnVar > 0 Then
            Dim LeftPos As Integer
            Dim i As Integer
            For i = 0 To Me.ModificableColumnVar - 2
                LeftPos += Me.Columns.Item(i).Width
            Next i
            If e.X > LeftPos And e.X < LeftPos + Me.Columns.Item(Me.ModificableColumnVar - 1).Width Then
                Dim XPos As Integer
                XPos = e.X
                ' Committing before SelectedItem is replaced makes the pending edit land in the
                ' old row, not the newly clicked one.
                Me.MemorizedValue()
                ' GetItemAt returns Nothing below the last row, and ShowCombo then just hides the
                ' combo.
                Me.SelectedItem = MyList.GetItemAt(XPos, e.Y)
                Me.ShowCombo(LeftPos)
            Else
                Me.MemorizedValue()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over the editable column, using the same column sum but starting from
    ''' the control's Left offset.
    ''' </summary>
    Private Sub TTEditListView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Me.ModificableColumnVar > 0 Then
            Dim LeftPos As Integer
            LeftPos = Me.Left
            Dim i As Integer
            For i = 0 To Me.ModificableColumnVar - 2
                LeftPos += Me.Columns.Item(i).Width
            Next i
            If e.X > LeftPos And e.X < LeftPos + Me.Columns.Item(Me.ModificableColumnVar - 1).Width Then
                Cursor.Current = Cursors.Hand
            End If
        End If
    End Sub


    ''' <summary>
    ''' Leaving the control commits any open edit.
    ''' </summary>
    Private Sub Me_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Me.MemorizedValue()
    End Sub

    ''' <summary>
    ''' Forwarding the inner list's mouse events raises the control's own events, so the handlers
    ''' above run for clicks on the list.
    ''' </summary>
    Private Sub MyList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyList.MouseDown
        MyBase.OnMouseDown(e)
    End Sub


    Private Sub MyList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyList.MouseMove
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Enter commits when an editor is open and otherwise opens one on the selected row. Escape
    ''' also commits the combo text rather than discarding it.
    ''' </summary>
    Private Sub TTEditListView_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Select Case e.KeyChar
            Case Chr(13)
                If Me.ComboToShowColumn1.Visible Then
                    Me.MemorizedValue()
                Else
                    ' Only a row that has the editable cell opens the editor, so Enter does nothing
                    ' on a section row or when no editable column is set.
                    If Me.MyList.SelectedItems.Count > 0 AndAlso Me.ModificableColumn > 0 AndAlso _
                       Me.MyList.SelectedItems.Item(0).SubItems.Count >= Me.ModificableColumn Then
                        Me.SelectedItem = Me.MyList.SelectedItems.Item(0)

                        Dim GoTo_i_LeftPos As Integer
                        ' The subitem's Bounds.X gives the cell's left edge as drawn, so the combo
                        ' lines up with the column after horizontal scrolling.
                        GoTo_i_LeftPos = SelectedItem.SubItems(Me.ModificableColumn - 1).Bounds.X
                        Me.ShowCombo(GoTo_i_LeftPos)
                    End If
                End If
            Case Chr(27)
                If Me.ComboToShowColumn1.Visible Then
                    Me.MemorizedValue()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Key presses from the list and both combos are raised as the control's own KeyPress, so
    ''' TTEditListView_KeyPress sees Enter and Escape wherever focus is.
    ''' </summary>
    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyList.KeyPress, ComboToShowColumn1.KeyPress, ComboToShowColumn2.KeyPress
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Commits any edit, then moves the scrollbar thumb to the list's new top row so the two stay
    ''' in step.
    ''' </summary>
    Private Sub MyList_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyList.MouseWheel
        ScrollManager()
        If MyList.TopItem IsNot Nothing Then
            VScrollBar1.Value = MyList.TopItem.Index
        End If
    End Sub

#Region "Scroll Code"
    ''' <summary>
    ''' Maximum is set to 100 here; both loaders and Resize replace it with the last row index
    ''' straight after.
    ''' </summary>
    Private Sub SetScrollBar()
        VScrollBar1.Dock = DockStyle.Right
        VScrollBar1.Minimum = 0

        VScrollBar1.Maximum = 100

        VScrollBar1.SmallChange = 1
        VScrollBar1.LargeChange = Me.maxNoOfVisibleItems

        VScrollBar1.Height = Me.MyList.Height
        ' Places a 20-pixel-wide bar over the right edge of the list, at the list's height.
        VScrollBar1.Left = MyList.Left + MyList.Width - 20
        VScrollBar1.Top = MyList.Top
        VScrollBar1.Width = 20
        VScrollBar1.BringToFront()
    End Sub

    ''' <summary>
    ''' Scrolling down targets the row a page below the new value: with a page of 20, moving from 0
    ''' to 5 targets min(24, Maximum). Scrolling up targets the value itself, capped at Items.Count
    ''' - 20, so with 50 rows any value above 30 becomes 30.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged

        Dim topItem As Integer

        If VScrollBar1.Value > Me.topMostItem Then
            'Scroll down
            topItem = Math.Min((VScrollBar1.Value + Me.maxNoOfVisibleItems - 1), VScrollBar1.Maximum)
        Else
            'Scroll up
            topItem = VScrollBar1.Value
            If topItem > MyList.Items.Count - Me.maxNoOfVisibleItems Then
                topItem = MyList.Items.Count - Me.maxNoOfVisibleItems
            End If
        End If

        ' With fewer rows than a page, the scroll-up cap goes negative; the Try swallows what
        ' EnsureVisible throws for an out-of-range index.
        Try
            MyList.EnsureVisible(topItem)
        Catch ex As Exception

        End Try

        ' The value is stored for the next direction test, and the open edit is committed because
        ' the combo is placed at fixed coordinates and would stay over a row that has scrolled
        ' away.
        Me.topMostItem = VScrollBar1.Value
        ScrollManager()


    End Sub
#End Region

    Private Sub ScrollManager()
        If ComboToShowColumn1 IsNot Nothing Then Me.MemorizedValue()
        If ComboToShowColumn2 IsNot Nothing Then
            If ComboToShowColumn2.Visible Then Me.MemorizedValue()
        End If
    End Sub
#End Region

#Region "SUBS"

    ''' <summary>
    ''' Spaces are trimmed from both ends, not tabs. In a generic list, an empty text only hides the
    ''' first combo, so the cell keeps its old value. A new non-empty text is added to both the
    ''' combo and PredefinedValues, so it is offered next time.
    ''' </summary>
    Private Sub MemorizedValue()
        If SelectedItem Is Nothing Then Return
        Dim SpaceChar() As Char = {" "c}
        If Not Me.ComboToShowColumn1.Text Is Nothing Then
            Me.ComboToShowColumn1.Text = Me.ComboToShowColumn1.Text.TrimStart(SpaceChar)
            Me.ComboToShowColumn1.Text = Me.ComboToShowColumn1.Text.TrimEnd(SpaceChar)
        End If
        If Not Me.ComboToShowColumn2.Text Is Nothing Then
            Me.ComboToShowColumn2.Text = Me.ComboToShowColumn2.Text.TrimStart(SpaceChar)
            Me.ComboToShowColumn2.Text = Me.ComboToShowColumn2.Text.TrimEnd(SpaceChar)
        End If
        If Me.TTFileMCTC Is Nothing Then
            If Me.ComboToShowColumn1.Text.Equals(String.Empty) Then
                Me.ComboToShowColumn1.Visible = False
                Return
            End If
            If Not Me.PredefinedValues.Contains(Me.ComboToShowColumn1.Text) Then
                Me.ComboToShowColumn1.Items.Add(Me.ComboToShowColumn1.Text)
                Me.PredefinedValues.Add(Me.ComboToShowColumn1.Text)
            End If
        End If
        If Me.ModificableColumnVar > 0 Then
            If Me.ComboToShowColumn1.Visible Then
                ' The cell is written before the combo is hidden, because hiding raises
                ' VisibleChanged, which runs LoadData, and its NONE path copies the row's second
                ' cell into the third.
                Me.SelectedItem.SubItems(Me.ModificableColumnVar - 1).Text = Me.ComboToShowColumn1.Text
                Me.ComboToShowColumn1.Visible = False
            End If
        End If
        If Me.ModificableColumn2Var > 0 Then
            If Me.ComboToShowColumn2.Visible Then
                Me.SelectedItem.SubItems(Me.ModificableColumn2Var - 1).Text = Me.ComboToShowColumn2.Text
                Me.ComboToShowColumn2.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The setter appends upper-cased copies to the existing collection instead of replacing it, so
    ''' assigning twice accumulates names. Names added through the getter's live collection are not
    ''' upper-cased.
    ''' </summary>
    Public Property NotModifyEntries As Specialized.StringCollection
        Get
            Return Me.NotModifyVar
        End Get
        Set(ByVal value As Specialized.StringCollection)
            If Me.NotModifyVar Is Nothing Then Me.NotModifyVar = New Specialized.StringCollection
            Dim i As String
            For Each i In value
                Me.NotModifyVar.Add(i.ToUpper)
            Next i
        End Set
    End Property
    ''' <summary>
    ''' Same accumulate-and-upper-case rule as NotModifyEntries.
    ''' </summary>
    Public Property DeleteFileResEntries As Specialized.StringCollection
        Get
            Return Me.DeleteFileResEntriesVar
        End Get
        Set(ByVal value As Specialized.StringCollection)
            If Me.DeleteFileResEntriesVar Is Nothing Then Me.DeleteFileResEntriesVar = New Specialized.StringCollection
            Dim i As String
            For Each i In value
                Me.DeleteFileResEntriesVar.Add(i.ToUpper)
            Next i
        End Set
    End Property

    Private Property MyTranslator As ObroLor.RenvoNia
        Get
            Return Me.myTranslatorVar
        End Get
        Set(ByVal value As ObroLor.RenvoNia)
            Me.myTranslatorVar = value
        End Set
    End Property

    ''' <summary>
    ''' Held WithEvents so its EscClick and F1Click close it while ShowDialog is blocking.
    ''' </summary>
    Private WithEvents ew As TTMsgWindow
    ''' <summary>
    ''' Runs these checks in order: no row hides the editor; a row in NotModifyEntries leaves
    ''' everything as it is; a row in DeleteFileResEntries shows the warning dialog. Then, for an
    ''' editable column, an ACC list may veto through ReloadValueFromFile before the combo is placed
    ''' over the cell and filled.
    ''' </summary>
    Private Sub ShowCombo(ByVal LeftPos As Integer)

        If SelectedItem Is Nothing Then
            ComboToShowColumn1.Visible = False
            Exit Sub
        End If
        ' The first cell of a row holds the entry or section name.
        If Me.NotModifyVar.Contains(Me.SelectedItem.SubItems.Item(0).Text.ToUpper) Then
            Exit Sub
        End If

        If Me.DeleteFileResEntriesVar.Contains(Me.SelectedItem.SubItems.Item(0).Text.ToUpper) Then
            ' A fresh dialog is built on each open with one info line and two button captions, all
            ' read through the translator by message key.
            ew = New TTMsgWindow
            ew.Height = 400
            ew.TypeMsgWindow = TTMsgWindow.enTypeMsgWindow.WARNINGWINDOW
            ew.NumberButtons = 2
            ew.NumberInfos = 1
            ew.SelectedButton = 0
            Dim InfosString As New Specialized.StringCollection
            InfosString.Add(MyTranslator.TranslateMessage("1400"))
            ew.Infos = InfosString
            InfosString.Clear()
            InfosString.Add(MyTranslator.TranslateMessage("1401"))
            InfosString.Add(MyTranslator.TranslateMessage("1402"))
            ew.ButtonsText = InfosString
            ew.ShowDialog()
            ' Button index 0 ends the method without raising DeleteResultFile or opening the
            ' editor; any other index raises the event and goes on to the editor.
            If ew.ButtonPressedIndex = 0 Then Exit Sub
            RaiseEvent DeleteResultFile()
        End If

        If ModificableColumnVar > 0 Then
            ' A section row has no value cell to edit.
            If SelectedItem Is Nothing OrElse SelectedItem.SubItems.Count < ModificableColumnVar Then
                ComboToShowColumn1.Visible = False
                Exit Sub
            End If

            ' Only ACC lists reload the offered values from the file; a generic list keeps
            ' PredefinedValues as built up by typing.
            If Not TTFileMCTC Is Nothing Then
                If Not ReloadValueFromFile() Then Exit Sub
            End If
            ComboToShowColumn1.Location = New Drawing.Point(LeftPos, SelectedItem.Bounds.Y)
            ComboToShowColumn1.Size = New Drawing.Size(Columns.Item(ModificableColumnVar - 1).Width - 10, SelectedItem.Bounds.Y - SelectedItem.Bounds.Height)
            ' Rebuilt on every open, so the list reflects PredefinedValues as they are now. With
            ' predefined values A and B, a cell holding C offers C, A, B, while a cell holding A
            ' offers A, B.
            ComboToShowColumn1.Items.Clear()

            ComboToShowColumn1.Text = SelectedItem.SubItems.Item(Me.ModificableColumnVar - 1).Text
            If Not PredefinedValues.Contains(Me.ComboToShowColumn1.Text) Then
                ComboToShowColumn1.Items.Add(ComboToShowColumn1.Text)
            End If
            If Not PredefinedValues Is Nothing Then
                Dim i As Integer
                For i = 0 To PredefinedValues.Count - 1
                    ComboToShowColumn1.Items.Add(PredefinedValues(i))
                Next
            End If

            ComboToShowColumn1.Visible = True ' comboToShowColumn1 is the combo instance
            ' Focus makes Enter and Escape go to the combo, whose key presses are forwarded to the
            ' control's handler.
            ComboToShowColumn1.Focus()
        End If
    End Sub

    Private Sub ComboToShowColumn1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboToShowColumn1.KeyUp

        MyBase.OnKeyUp(e)

    End Sub

    Private Sub ComboToShowColumn2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboToShowColumn2.KeyUp

        MyBase.OnKeyUp(e)

    End Sub

    ''' <summary>
    ''' Public way to commit the open edit, so a caller can do so before reading cells or calling
    ''' SaveAllData.
    ''' </summary>
    Public Sub MemorizeNotes()
        MemorizedValue()
    End Sub

    Public Property CanModify As Boolean
        Get
            Return Me.CanModifyVar
        End Get
        Set(ByVal value As Boolean)
            Me.CanModifyVar = value
        End Set
    End Property




    ''' <summary>
    ''' Rows are appended to whatever the list already holds. If the file fails to load, nothing is
    ''' added but TTFileMCTC stays set. A FileContainsErrors result while reading a section or value
    ''' stops loading with the rows so far and without the scrollbar range being set.
    ''' </summary>
    Public Sub LoadAccFileListView(ByVal FileName As String, ByVal CheckFileName As String, ByVal MCTCFileName As String, ByVal TipoVeicolo As CyreZo.TTVehicle.enVehicleType, Optional ByVal SpecialFileCheckPath As String = "")

        Me.TTFileMCTC = New CyreZo.TTViewFileMCTC(FileName, CheckFileName, MCTCFileName, TipoVeicolo, SpecialFileCheckPath)
        If Not Me.TTFileMCTC.ErrorViewFile = CyreZo.TTViewFileMCTC.enErrorLoadFile.OK Then Exit Sub
        If Me.TTFileMCTC.AliasExists Then
            Me.FileToCompare = New CyreZo.TTCommonAccPre(FileName)
            Me.FileToCompare.ReadFromFile(True)
        End If
        Sections = TTFileMCTC.GetSections

        ' Computed once: a clean file gets the derived third column, while a file with errors or
        ' warnings gets its faulty rows painted red instead.
        Dim containsErrOrWarn As Boolean
        If Me.TTFileMCTC.FileContainsErrorsOrWarnings() Then

            containsErrOrWarn = True
        Else
            containsErrOrWarn = False
        End If

        Me.ExtensionFile = System.IO.Path.GetExtension(FileName)

        Dim i As Integer
        For i = 0 To Sections.Count - 1
            Dim SectionOK As Boolean
            ' Compared after upper-casing, so ".acc" and ".Ac2" also match.
            If String.Equals(Me.ExtensionFile.ToUpper, ".ACC") Or String.Equals(Me.ExtensionFile.ToUpper, ".AC2") Then
                If Not Me.ShowVisualInspection Then
                    If Sections.Item(i).StartsWith("VIS", StringComparison.InvariantCultureIgnoreCase) Or Sections.Item(i).StartsWith("ESITO", StringComparison.InvariantCultureIgnoreCase) Then
                        SectionOK = False
                    Else
                        SectionOK = True
                    End If
                Else
                    SectionOK = True
                End If
            Else
                SectionOK = True
            End If

            If SectionOK And Not Sections.Item(i).Length = 0 Then
                Dim ItemSectionList As ListViewItem
                ItemSectionList = New ListViewItem(Sections.Item(i))
                ItemSectionList.BackColor = SectionBackColorVar
                ItemSectionList.Font = New Font(Me.Font.FontFamily, Me.Font.Size - 4, FontStyle.Bold)
                ItemSectionList.EnsureVisible()
                ItemSectionList.ToolTipText = Sections.Item(i)
                Items.Add(ItemSectionList)
                Dim Entries As Specialized.StringCollection
                Entries = TTFileMCTC.Item(Sections.Item(i))
                If TTFileMCTC.FileContainsErrors Then Exit Sub

                Dim j As Integer
                For j = 0 To Entries.Count - 1
                    If Not Entries.Item(j).Length = 0 Then
                        Dim ItemList As ListViewItem
                        ItemList = New ListViewItem(Entries.Item(j))

                        Dim myValue As String
                        myValue = Me.TTFileMCTC.Item(Sections.Item(i), Entries.Item(j))
                        If TTFileMCTC.FileContainsErrors Then Exit Sub
                        ItemList.SubItems.Add(myValue)

                        ' Rows built here have exactly 3 cells, which is the count
                        ' LoadAccPossibleValues looks for when it writes a derived value.
                        If Not containsErrOrWarn Then
                            If Me.TTFileMCTC.AliasExists Then


                                Dim table As String = Nothing
                                Dim field As String = Nothing
                                Dim possibleValues As String() = Nothing
                                Dim checkType As CyreZo.TTAccPre2File.CheckType
                                Dim paramNumber As Integer
                                Dim paramNumber2 As Integer
                                Dim Result As String = String.Empty
                                ' The check type, table and field as they stand after this call
                                ' pick how the derived value is read: CONDITION looks it up by
                                ' this section and entry, any other type by table and field.
                                CyreZo.TTAccPre2File.GetPossibleValuesLst(Me.TTFileMCTC.AliasAccFileMCTC, Sections(i), Entries.Item(j), myValue, table, field, possibleValues, checkType, paramNumber, paramNumber2)
                                If checkType = CyreZo.TTAccPre2File.CheckType.CONDITION Then
                                    Result = Me.TTFileMCTC.AliasAccFileMCTC(Sections(i), Entries.Item(j))
                                Else
                                    Result = Me.TTFileMCTC.AliasAccFileMCTC(table, field)
                                End If
                                ItemList.SubItems.Add(Result)

                            End If
                        End If

                        ' Error matches need the exact, case-sensitive section and entry names,
                        ' and errors from both this file and FileToCompare give the same red.
                        If containsErrOrWarn Then
                            For Each err As CyreZo.TTErrorClass In Me.TTFileMCTC.FileErrorsList
                                If String.Equals(err.SectionName, Sections.Item(i)) And String.Equals(err.EntryName, Entries.Item(j)) Then
                                    ItemList.BackColor = ErrorColorEntry
                                End If
                            Next
                        End If

                        If Not FileToCompare Is Nothing Then
                            If FileToCompare.ContainsErrorsOrWarnings Then
                                For Each err As CyreZo.TTErrorClass In FileToCompare.ErrorsList
                                    If String.Equals(err.SectionName, Sections.Item(i)) And String.Equals(err.EntryName, Entries.Item(j)) Then
                                        ItemList.BackColor = ErrorColorEntry
                                    End If
                                Next
                            End If
                        End If


                        ItemList.Font = New Font(Me.Font.FontFamily, Me.Font.Size - 4, FontStyle.Regular)
                        ItemList.EnsureVisible()
                        ItemList.ToolTipText = Entries.Item(j)
                        ' The tooltip joins the non-empty parts: entry A with value 5 and derived
                        ' value 5 gives "A - 5 - 5".
                        If Not myValue.Length = 0 Then
                            ItemList.ToolTipText += " - " + myValue
                        End If
                        If Not containsErrOrWarn Then
                            If Me.TTFileMCTC.AliasExists Then
                                ' The third cell exists here because it is added under the same
                                ' two conditions above.
                                If Not ItemList.SubItems(2).Text.Length = 0 Then ItemList.ToolTipText += " - " + ItemList.SubItems(2).Text
                            End If
                        End If
                        Items.Add(ItemList)
                    End If
                Next
            End If
        Next

        SetScrollBar()
        ' The range runs from 0 to the last row index: 40 rows give 0 to 39.
        VScrollBar1.Maximum = MyList.Items.Count - 1
    End Sub
    ''' <summary>
    ''' Lays out the same header and entry rows with two cells each, without error colouring. Any
    ''' error or warning closes the file and stops, keeping the rows added so far. The name is
    ''' stored first so SaveAllData can reopen the file.
    ''' </summary>
    Public Sub LoadGenericFileListView(ByVal FileName As String)
        GenericFileName = FileName

        Dim iniFile As CyreZo.TTConfigurationFile
        iniFile = New CyreZo.TTConfigurationFile(FileName)

        iniFile.ReadFromFileWithoutCheck()

        If iniFile.ContainsErrorsOrWarnings Then
            iniFile.CloseFile()
            Exit Sub
        End If

        Sections = iniFile.GetSections()


        Dim i As Integer
        For i = 0 To Sections.Count - 1
            If Not Sections.Item(i).Length = 0 Then
                Dim ItemSectionList As ListViewItem
                ItemSectionList = New ListViewItem(Sections.Item(i))
                ItemSectionList.BackColor = SectionBackColorVar
                ItemSectionList.Font = New Font(Me.Font.FontFamily, Me.Font.Size - 4, FontStyle.Bold)
                ItemSectionList.EnsureVisible()
                ItemSectionList.ToolTipText = Sections.Item(i)
                Items.Add(ItemSectionList)
                Dim Entries As Specialized.StringCollection
                Entries = iniFile.Item(Sections.Item(i))
                If iniFile.ContainsErrorsOrWarnings Then
                    iniFile.CloseFile()
                    Exit Sub
                End If


                Dim j As Integer
                For j = 0 To Entries.Count - 1
                    If Not Entries.Item(j).Length = 0 Then
                        Dim ItemList As ListViewItem
                        ItemList = New ListViewItem(Entries.Item(j))

                        Dim myValue As String
                        myValue = iniFile.Item(Sections.Item(i), Entries.Item(j))
                        If iniFile.ContainsErrorsOrWarnings Then
                            iniFile.CloseFile()
                            Exit Sub
                        End If
                        ItemList.SubItems.Add(myValue)

                        ItemList.Font = New Font(Me.Font.FontFamily, Me.Font.Size - 4, FontStyle.Regular)
                        ItemList.EnsureVisible()
                        ItemList.ToolTipText = Entries.Item(j)
                        If Not myValue.Length = 0 Then
                            ItemList.ToolTipText += " - " + myValue
                        End If

                        Items.Add(ItemList)
                    End If
                Next
            End If
        Next

        SetScrollBar()
        VScrollBar1.Maximum = MyList.Items.Count - 1
        ' The file is closed here; SaveAllData opens it again by name.
        iniFile.CloseFile()

    End Sub


    Private Function ReloadValueFromFile() As Boolean

        ' A False return vetoes the editor. CanModify defaults to False, so nothing can be edited
        ' after LoadAccFileListView until it is set to True. Header rows, NotModifyEntries
        ' entries and a file that can't be modified are refused here too.
        If Not CanModify Then Return False

        ' Cleared after the CanModify check but before the row checks, so a refused row still
        ' leaves both lists empty.
        Me.PredefinedValues.Clear()
        Me.ComboToShowColumn1.Items.Clear()

        If Not SelectedItem Is Nothing Then
            Dim SelectedIndex As Integer
            SelectedIndex = SelectedItem.Index
            If Me.TTFileMCTC.CanModify Then
                Dim Entry As String
                Entry = SelectedItem.SubItems(0).Text
                Dim Value As String
                If SelectedItem.SubItems.Count > 1 Then
                    Value = SelectedItem.SubItems(1).Text
                Else
                    Value = String.Empty
                End If

                If Sections.Contains(Entry) Or Me.NotModifyVar.Contains(Entry) Then

                    Return False
                Else
                    ' The offered values below are read after CreateDataEntry for this entry, so
                    ' they belong to the selected row.
                    TTFileMCTC.CreateDataEntry(Entry)

                    If Not Me.TTFileMCTC.ListPredefinedValues Is Nothing Then
                        ' Count is converted to Boolean here, so only zero skips the copy.
                        If Me.TTFileMCTC.ListPredefinedValues.Count Then
                            Dim i As Integer
                            For i = 0 To Me.TTFileMCTC.ListPredefinedValues.Count - 1
                                Me.PredefinedValues.Add(TTFileMCTC.ListPredefinedValues(i))
                            Next
                        End If
                    End If

                    ' Runs with the row's stored value before the combo appears, so the third
                    ' column is current when editing starts.
                    LoadData(Entry, Value)
                    Me.Refresh()
                End If
            Else
                Return False
            End If
        End If

        Return True
    End Function
   
#End Region

#Region "FUNCTIONS"
    ''' <summary>
    ''' LoadStrings has no body, so with the default GENERIC type an edit changes only the cell.
    ''' </summary>
    Private Sub LoadData(ByVal EntryName As String, ByVal EntryValue As String)
        Select Case Me.ListTypeVar
            Case ListTypeEn.ACC_AC2
                LoadAccPossibleValues(EntryName, EntryValue)

            Case Else
                LoadStrings()
        End Select
    End Sub
    Private Sub LoadStrings()

    End Sub


    ''' <summary>
    ''' Does nothing unless the file is clean and has an alias. It then derives a value from the
    ''' edited entry according to its check type and writes it both into the third cell of the first
    ''' matching 3-cell row and into the alias file.
    ''' </summary>
    Private Sub LoadAccPossibleValues(ByVal EntryName As String, ByVal EntryValue As String)
        If Not Me.TTFileMCTC.FileContainsErrorsOrWarnings() Then
            If Not Me.TTFileMCTC.AliasExists Then Exit Sub

            Dim SectionName As String = String.Empty
            Dim ListOfReadValues As String
            Dim ListOfWriteValues As String
            Dim ValuesArray() As String
            Dim MaxParam As Integer
            Dim paramNumberInt As Integer
            Dim MyCheckType As CyreZo.TTAccPre2File.CheckType

            Dim YearParam As String


            'Recupera sezione wnd entry che cambia 
            If SelectedItem IsNot Nothing AndAlso SelectedItem.Index > 0 Then
                Dim AppoIndex As Integer = SelectedItem.Index
                For i As Integer = AppoIndex To 0 Step -1
                    If MyList.Items.Item(i).BackColor = SectionBackColorVar Then
                        SectionName = MyList.Items.Item(i).SubItems.Item(0).Text
                        Exit For
                    End If
                Next
            Else
                ' Row 0 is always a header after loading, so only an entry with no row above it
                ' needs the file lookup.
                SectionName = Me.TTFileMCTC.GetSectionToEntry(EntryName)
            End If

            ListOfReadValues = Nothing
            ListOfWriteValues = Nothing
            ValuesArray = Nothing
            Dim conditionResult As String = String.Empty

            CyreZo.TTAccPre2File.GetPossibleValuesLst(Me.TTFileMCTC.AliasAccFileMCTC, SectionName, EntryName, EntryValue, ListOfReadValues, ListOfWriteValues, ValuesArray, MyCheckType, MaxParam, paramNumberInt)
            If MyCheckType = CyreZo.TTAccPre2File.CheckType.EQUALS_ACC Then
                ' FileToCompare is loaded whenever an alias exists, which this method already
                ' requires, so it is set here.
                If Me.FileToCompare.MCTCType = CyreZo.TTCommonAccPre.enMCTCType.ACC_MCTC_2 OrElse Me.FileToCompare.MCTCType = CyreZo.TTCommonAccPre.enMCTCType.ACC_MCTC_1 Then
                    MyCheckType = CyreZo.TTAccPre2File.CheckType.EQUALS
                Else
                    MyCheckType = CyreZo.TTAccPre2File.CheckType.NOTCOMPARE
                End If

            End If

            Select Case MyCheckType
                Case CyreZo.TTAccPre2File.CheckType.NOTCOMPARE

                Case CyreZo.TTAccPre2File.CheckType.EQUALS
                    ' The first 3-cell row with this entry name is updated, which may lie under
                    ' another section when names repeat.
                    For Each myItem As ListViewItem In MyList.Items
                        If myItem.SubItems.Count = 3 Then
                            If myItem.SubItems(0).Text = EntryName Then
                                myItem.SubItems(2).Text = EntryValue
                                Exit For
                            End If
                        End If
                    Next

                    TTFileMCTC.AliasAccFileMCTC(ListOfReadValues, ListOfWriteValues) = EntryValue

                Case CyreZo.TTAccPre2File.CheckType.YEAR
                    ' Example: "12345678" gives "5678". A value shorter than 8 characters is
                    ' passed on as it is, as CompareAccAc2Files expects it in the twin.
                    YearParam = If(EntryValue.Length >= 8, EntryValue.Substring(4, 4), EntryValue)
                    For Each myItem As ListViewItem In MyList.Items
                        If myItem.SubItems.Count = 3 Then
                            If myItem.SubItems(0).Text = EntryName Then
                                myItem.SubItems(2).Text = YearParam
                                Exit For
                            End If
                        End If
                    Next
                    TTFileMCTC.AliasAccFileMCTC(ListOfReadValues, ListOfWriteValues) = YearParam
                ' Truncates only when paramNumberInt is below MaxParam: with 3 and 10, "ABCDE"
                ' gives "ABC" and "AB" stays "AB"; with 10 and 10, nothing is cut.
                Case CyreZo.TTAccPre2File.CheckType.LENGTH
                    Dim LenParam As String = EntryValue
                    If paramNumberInt < MaxParam Then
                        If EntryValue.Length > paramNumberInt Then LenParam = EntryValue.Substring(0, paramNumberInt)
                    End If
                    For Each myItem As ListViewItem In MyList.Items
                        If myItem.SubItems.Count = 3 Then
                            If myItem.SubItems(0).Text = EntryName Then
                                myItem.SubItems(2).Text = LenParam
                                Exit For
                            End If
                        End If
                    Next
                    TTFileMCTC.AliasAccFileMCTC(ListOfReadValues, ListOfWriteValues) = LenParam
                Case CyreZo.TTAccPre2File.CheckType.DIGITS_SUM
                    Dim sum As Integer = 0
                    Dim Digit As String = EntryValue
                    ' Only upper-case S and N are mapped to 1 and 0, and any other non-digit is
                    ' skipped, as CompareAccAc2Files counts it. Example: "SNS2" gives 1+0+1+2 = 4,
                    ' and an empty value gives "0".
                    Digit = Digit.Replace("S", "1")
                    Digit = Digit.Replace("N", "0")

                    Dim i As Integer
                    For i = 0 To Digit.Length - 1
                        If Char.IsDigit(Digit(i)) Then sum += System.Convert.ToInt32(Digit(i).ToString)
                    Next
                    Digit = sum.ToString

                    For Each myItem As ListViewItem In MyList.Items
                        If myItem.SubItems.Count = 3 Then
                            If myItem.SubItems(0).Text = EntryName Then
                                myItem.SubItems(2).Text = Digit
                                Exit For
                            End If
                        End If
                    Next
                    TTFileMCTC.AliasAccFileMCTC(ListOfReadValues, ListOfWriteValues) = Digit
                ' For CONDITION the lookup is redone with the entry name joined by "_" to the
                ' value found at the returned table and field: entry X with that value 2 becomes
                ' X_2. No list copies the second cell, one value is used directly, and several
                ' values open the second combo.
                Case CyreZo.TTAccPre2File.CheckType.NONE, CyreZo.TTAccPre2File.CheckType.CONDITION
                    If MyCheckType = CyreZo.TTAccPre2File.CheckType.CONDITION Then
                        Dim entryToConsider As String
                        entryToConsider = EntryName & "_" & TTFileMCTC(ListOfReadValues, ListOfWriteValues)
                        CyreZo.TTAccPre2File.GetPossibleValuesLst(Me.TTFileMCTC.AliasAccFileMCTC, SectionName, entryToConsider, EntryValue, ListOfReadValues, ListOfWriteValues, ValuesArray, MyCheckType, MaxParam, paramNumberInt)
                    End If

                    ' Hiding it first commits its current text to SelectedItem through its
                    ' VisibleChanged handler.
                    Me.ComboToShowColumn2.Visible = False

                    If ValuesArray Is Nothing Then
                        SelectedItem.SubItems(2).Text = SelectedItem.SubItems(1).Text
                        TTFileMCTC.AliasAccFileMCTC(SectionName, EntryName) = SelectedItem.SubItems(1).Text
                    ElseIf ValuesArray.Length = 1 Then
                        SelectedItem.SubItems(2).Text = ValuesArray(0)
                        TTFileMCTC.AliasAccFileMCTC(SectionName, EntryName) = ValuesArray(0)
                    Else
                        Dim NewPredefinedValues As Specialized.StringCollection
                        NewPredefinedValues = New Specialized.StringCollection
                        For Each it As String In ValuesArray
                            NewPredefinedValues.Add(it)
                        Next

                        Dim LeftPos As Integer
                        Dim ColumnNo As Integer = Me.ModificableColumn2Var - 1
                        Dim Jp As Integer
                        ' LeftPos sums the widths of the columns before ModificableColumn2: widths
                        ' 100, 150 and 120 with ModificableColumn2 3 give 250.
                        For Jp = 0 To ColumnNo - 1
                            LeftPos += Me.Columns.Item(Jp).Width
                        Next

                        ComboToShowColumn2.Location = New Drawing.Point(LeftPos, SelectedItem.Bounds.Y)
                        ComboToShowColumn2.Size = New Drawing.Size(Columns.Item(ColumnNo).Width - 10, SelectedItem.Bounds.Y - SelectedItem.Bounds.Height)
                        ComboToShowColumn2.Items.Clear()
                        If Not NewPredefinedValues Is Nothing Then
                            Dim q As Integer
                            For q = 0 To NewPredefinedValues.Count - 1
                                ComboToShowColumn2.Items.Add(NewPredefinedValues(q))
                            Next
                        End If

                        ' When the combo shows no text, the first offered value is preselected.
                        If ComboToShowColumn2.Text = String.Empty Then
                            ComboToShowColumn2.SelectedIndex = 0
                        End If

                        Me.ComboToShowColumn2.Visible = True
                        ' The alias takes the third cell as it is now; a choice made in the second
                        ' combo reaches the cell only when that combo hides.
                        TTFileMCTC.AliasAccFileMCTC(SectionName, EntryName) = SelectedItem.SubItems(2).Text
                    End If
            End Select
        End If

    End Sub

#End Region

#Region "CLOSE"

    ''' <summary>
    ''' With no ACC file loaded, the generic file is reopened by name and read. Rows are then walked
    ''' in display order: a one-cell row sets the current section, and each longer row writes its
    ''' first cell as entry and its second as value. Entry rows before any header are skipped, and
    ''' the third column is never written here.
    ''' </summary>
    Public Function SaveAllData() As CyreZo.TTListErrors
        Dim CurrentSection As String = Nothing
        Dim GenericFile As CyreZo.TTConfigurationFile = Nothing
        If TTFileMCTC Is Nothing Then
            GenericFile = New CyreZo.TTConfigurationFile(GenericFileName)
            GenericFile.ReadFromFileWithoutCheck()
        End If

        For Each myItem As ListViewItem In MyList.Items
            ' Rows "General" and then "Name" with "X" write X into entry Name of section General.
            If myItem.SubItems.Count > 1 Then
                Dim MyEntry As String
                Dim MyValue As String
                MyEntry = myItem.SubItems(0).Text
                MyValue = myItem.SubItems(1).Text

                If GenericFile IsNot Nothing AndAlso CurrentSection IsNot Nothing Then
                    GenericFile(CurrentSection, MyEntry) = MyValue
                ElseIf Not CurrentSection Is Nothing Then
                    TTFileMCTC(CurrentSection, MyEntry) = MyValue
                End If
            Else
                CurrentSection = myItem.SubItems(0).Text
            End If
        Next

        If GenericFile IsNot Nothing Then
            GenericFile.WriteToFile()
            ' The errors are taken before CloseFile, so the caller still gets them once the file
            ' is closed.
            Dim Errors As CyreZo.TTListErrors = CyreZo.Utilities.CopyOfErrors(GenericFile.ErrorsList)
            GenericFile.CloseFile()
            Return Errors
        End If

        ' The ACC file stays open after writing; CloseFile closes it.
        TTFileMCTC.WriteToFile()

        Return TTFileMCTC.FileErrorsList
    End Function

    ''' <summary>
    ''' Only the ACC file stays open between calls; the generic file is opened and closed inside
    ''' each loader and SaveAllData.
    ''' </summary>
    Public Sub CloseFile()
        If Not TTFileMCTC Is Nothing Then TTFileMCTC.CloseFile()
    End Sub

#End Region


    Public Enum ListTypeEn
        GENERIC = 0
        ACC_AC2 = 1
    End Enum

    ''' <summary>
    ''' Recomputes the third column on each pick, from the combo text before it is written into the
    ''' cell.
    ''' </summary>
    Private Sub ComboToShowColumn1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboToShowColumn1.SelectedIndexChanged
        If SelectedItem Is Nothing Then Exit Sub
        Me.LoadData(SelectedItem.SubItems(0).Text, Me.ComboToShowColumn1.Text)

    End Sub


    ''' <summary>
    ''' Runs on every hide, including when MemorizedValue hides an empty combo without writing it.
    ''' </summary>
    Private Sub ComboToShowColumn1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboToShowColumn1.VisibleChanged
        If SelectedItem Is Nothing Then Exit Sub
        If Me.ComboToShowColumn1.Visible = False Then
            Me.LoadData(SelectedItem.SubItems(0).Text, Me.ComboToShowColumn1.Text)
        End If

    End Sub

    ''' <summary>
    ''' Hiding the second combo is what copies its choice into column ModificableColumn2 of the row.
    ''' </summary>
    Private Sub ComboToShowColumn2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboToShowColumn2.VisibleChanged
        If SelectedItem Is Nothing Then Exit Sub
        If Me.ComboToShowColumn2.Visible = False Then
            Me.SelectedItem.SubItems(Me.ModificableColumn2Var - 1).Text = Me.ComboToShowColumn2.Text
        End If

    End Sub

    ''' <summary>
    ''' Both keys only close the dialog; ShowCombo then reads ButtonPressedIndex.
    ''' </summary>
    Private Sub ew_EscClick() Handles ew.EscClick
        ew.Close()
    End Sub

    Private Sub ew_F1Click() Handles ew.F1Click
        ew.Close()
    End Sub

    Private Sub TTEditListView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' This re-docks the scrollbar, and the range is set back to end at the last row, as the
        ' loaders leave it.
        SetScrollBar()
        ' Skipped for an empty list, so Maximum never becomes -1.
        If MyList.Items.Count > 0 Then VScrollBar1.Maximum = MyList.Items.Count - 1
    End Sub

#End Region

End Class
End Namespace
