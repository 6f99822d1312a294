' A picker form that lists vehicles by description or category, plate and file name, and hands the
' chosen one back through FileName and InfoVehicle. The caller must set VehicleList, myTranslator,
' ContainerForm, ApplicationName and isDemo before the window handle exists, because HandleCreated
' uses them to translate the form, build the title bar and columns, and fill the rows. Activated
' closes the form with an error message when the list is empty. Shown preselects the first row. F1
' or Esc then close the form with or without a selection, and RecreateList can refill the rows
' afterwards.
Imports System.IO
Imports System.Collections.Specialized

#Region "GUI di Scelta fra i Veicoli da caricare"


Namespace PriraLix
    Friend Class VehiclesList

#Region "Variables"
        ''' <summary>
        ''' Rows in PlateList are added in this list's order, so a PlateList row index is also an
        ''' item index here, which F1_Click relies on.
        ''' </summary>
        Private VehicleListVar As JalbeTra.CyreZo.TTListInfoVehicles

        ''' <summary>
        ''' Result for the caller. F1_Click sets it to the chosen item's full file name, and it is
        ''' emptied on Esc and on the empty-list close in Activated.
        ''' </summary>
        Private FileNameVar As String
        Private myTranslatorVar As JalbeTra.ObroLor.RenvoNia
        Private ContainerFormVar As System.Windows.Forms.Form
        Private isDemoVar As Boolean
        Private ApplicationNameVar As String
        ''' <summary>
        ''' Activated fires each time the form regains focus, for example after the message window
        ''' closes, so this flag keeps the empty-list message to a single showing.
        ''' </summary>
        Private isMsgShown As Boolean
        Private InfoVehicleVar As JalbeTra.CyreZo.TTVehicle
#End Region

#Region "Handle Form on Key press"

        ''' <summary>
        ''' Pressing a key only moves focus to the matching enabled button, and KeyUp performs the
        ''' click. A key pressed together with Alt, Control or Shift alone is ignored.
        ''' </summary>
        Private Sub VehiclesList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

            If CBool(e.Modifiers = Keys.Alt) = False And CBool(e.Modifiers = Keys.Control) = False And CBool(e.Modifiers = Keys.Shift) = False Then
                Select Case e.KeyCode

                    Case Keys.Escape
                        If Esc.Enabled = True Then Esc.Focus()

                    Case Keys.F1
                        If F1.Enabled = True Then F1.Focus()

                End Select
            End If

        End Sub
        ''' <summary>
        ''' Releasing Escape or F1 clicks the matching button, using the same modifier filter and
        ''' enabled check as KeyDown.
        ''' </summary>
        Private Sub VehiclesList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

            If CBool(e.Modifiers = Keys.Alt) = False And CBool(e.Modifiers = Keys.Control) = False And CBool(e.Modifiers = Keys.Shift) = False Then
                Select Case e.KeyCode

                    Case Keys.Escape
                        If Esc.Enabled = True Then Esc.PerformClick()

                    Case Keys.F1
                        If F1.Enabled = True Then F1.PerformClick()

                End Select
            End If

        End Sub


#End Region

#Region "Button Click"
        Private Sub Esc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Esc.Click

            Me.Close()
            ' The form is already closed here, so a caller reading FileName afterwards gets an
            ' empty string for a cancelled choice.
            FileNameVar = String.Empty

        End Sub
        Private Sub F1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F1.Click

            ' With no row selected, the first list item is taken as the default. Otherwise the
            ' first selected row's index picks the item.
            If PlateList.SelectedIndices.Count = 0 Then
                FileNameVar = Me.VehicleListVar.Item(0).FileName
                Me.InfoVehicleVar = Me.VehicleListVar.Item(0)
            Else
                FileNameVar = Me.VehicleListVar.Item(PlateList.SelectedIndices.Item(0)).FileName
                Me.InfoVehicleVar = Me.VehicleListVar.Item(PlateList.SelectedIndices.Item(0))
            End If

            Me.Close()

        End Sub
#End Region

#Region "Form Load"
        Private Sub VehiclesList_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

            If Me.isMsgShown = True Then
                Exit Sub
            End If


            ' A Nothing list passes without a message. Only an existing list with zero items shows
            ' message 1300 and closes with an empty FileName.
            If (Not VehicleListVar Is Nothing) AndAlso Me.VehicleListVar.Count = 0 Then
                Me.isMsgShown = True

                JalbeTra.TTLibraryUtilities.DisplayErrorMessage("1300", 5000, Me.ContainerForm, myTranslator)
                Me.FileNameVar = String.Empty
                Me.Close()
            End If

        End Sub
        ''' <summary>
        ''' All setup that depends on the caller's properties happens here, once the handle exists,
        ''' rather than at construction.
        ''' </summary>
        Private Sub VehiclesList_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated

            Me.myTranslator.TranslateForm(Me)
            Me.BackColor = JalbeTra.ValsaTra.SyriZa.BackgroundColor

            ' The subtitle uses the last three characters of the assembly name. For example, an
            ' assembly named "ToolXYZ" gives "AppName - XYZ".
            Dim CopyRight As String = Me.ApplicationNameVar & " - " & My.Application.Info.AssemblyName.Substring(My.Application.Info.AssemblyName.Length - 3, 3)

            Dim Version As String = myTranslator.TranslateMessage("0009") & " " & My.Application.Info.Version.ToString(3)

            TitleBar.LoadBar(Me.myTranslator.TranslateMessage("1363"), CopyRight, Version, String.Empty, isDemoVar)

            ' Clear removes columns as well as items, so re-adding the three columns below does
            ' not duplicate them.
            PlateList.Clear()
            ListOfDuplicatedPlates.Clear()

            ' Both lists use the same widths, 876 pixels in total, so their columns line up.
            Dim firstColumn As Integer = 400
            Dim secondColumn As Integer = 238
            Dim thirdColumn As Integer = 238

            PlateList.Columns.Add(myTranslator.TranslateMessage("1360"), firstColumn, HorizontalAlignment.Center)
            PlateList.Columns.Add(myTranslator.TranslateMessage("1361"), secondColumn, HorizontalAlignment.Center)
            PlateList.Columns.Add(myTranslator.TranslateMessage("1362"), thirdColumn, HorizontalAlignment.Center)

            ListOfDuplicatedPlates.Columns.Add(myTranslator.TranslateMessage("1360"), firstColumn, HorizontalAlignment.Center)
            ListOfDuplicatedPlates.Columns.Add(myTranslator.TranslateMessage("1361"), secondColumn, HorizontalAlignment.Center)
            ListOfDuplicatedPlates.Columns.Add(myTranslator.TranslateMessage("1362"), thirdColumn, HorizontalAlignment.Center)

            UpdateAllList(VehicleListVar)

        End Sub

        ''' <summary>
        ''' Resets the layout to the no-duplicates state, then shows the duplicate list and moves
        ''' PlateList from y 231 to 142 only when GetDoublePlates finds entries. It does not clear
        ''' existing rows, so callers clear them first.
        ''' </summary>
        Private Sub UpdateAllList(ByVal VList As JalbeTra.CyreZo.TTListInfoVehicles)

            ListOfDuplicatedPlates.Visible = False
            LblDoublePlates.Visible = False
            PlateList.Location = New Point(63, 231)

            Dim DoublePlates As JalbeTra.CyreZo.TTListInfoVehicles = JalbeTra.CyreZo.Utilities.GetDoublePlates(VList)

            ' The user gets a two-line warning with a single button before the duplicates are
            ' listed.
            If DoublePlates IsNot Nothing AndAlso DoublePlates.Count > 0 Then
                ListOfDuplicatedPlates.Visible = True
                LblDoublePlates.Visible = True
                PlateList.Location = New Point(63, 142)

                Dim Messages As New StringCollection
                Messages.Add(myTranslator.TranslateMessage("1364"))
                Messages.Add(myTranslator.TranslateMessage("1365"))
                Dim Buttons As New StringCollection
                Buttons.Add(myTranslator.TranslateMessage("0400"))
                JalbeTra.TTLibraryUtilities.DisplayErrorMessage(Messages, Buttons, Me.ContainerForm)

                Dim DoubleRow(2) As String
                For i As Integer = 0 To DoublePlates.Count - 1
                    DoubleRow(0) = DoublePlates.Item(i).DescriptionValue
                    ' An empty description falls back to the international category, so the first
                    ' column is not blank.
                    If DoubleRow(0).Length = 0 Then
                        DoubleRow(0) = DoublePlates.Item(i).InternationalCategory
                    End If
                    DoubleRow(1) = DoublePlates.Item(i).Plate
                    ' Only the file name without its folder is shown, while FileName returns the
                    ' item's full path.
                    DoubleRow(2) = Path.GetFileName(DoublePlates.Item(i).FileName)
                    Dim DoubleItem As New ListViewItem(DoubleRow)
                    DoubleItem.EnsureVisible()
                    ListOfDuplicatedPlates.Items.Add(DoubleItem)
                Next
            End If

            ' Every vehicle is listed here, duplicates included, which keeps row indices aligned
            ' with VehicleListVar.
            If VList IsNot Nothing Then
                Dim Row(2) As String
                For i As Integer = 0 To VList.Count - 1
                    Row(0) = VList.Item(i).DescriptionValue
                    If Row(0).Length = 0 Then
                        Row(0) = VList.Item(i).InternationalCategory
                    End If
                    Row(1) = VList.Item(i).Plate
                    Row(2) = Path.GetFileName(VList.Item(i).FileName)
                    Dim PlateItem As New ListViewItem(Row)
                    PlateItem.EnsureVisible()
                    PlateList.Items.Add(PlateItem)
                Next
            End If

        End Sub
#End Region

#Region "Properties"
        Public Property VehicleList() As JalbeTra.CyreZo.TTListInfoVehicles
            Get
                Return Me.VehicleListVar
            End Get
            Set(ByVal Value As JalbeTra.CyreZo.TTListInfoVehicles)
                Me.VehicleListVar = Value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return Me.FileNameVar
            End Get
            Set(ByVal value As String)
                Me.FileNameVar = value
            End Set
        End Property
        Public Property myTranslator() As JalbeTra.ObroLor.RenvoNia
            Get
                Return Me.myTranslatorVar
            End Get
            Set(ByVal Value As JalbeTra.ObroLor.RenvoNia)
                Me.myTranslatorVar = Value
            End Set
        End Property
        Public Property ContainerForm() As System.Windows.Forms.Form
            Get
                Return Me.ContainerFormVar
            End Get
            Set(ByVal Value As System.Windows.Forms.Form)
                Me.ContainerFormVar = Value
            End Set
        End Property
        Public Property isDemo() As Boolean
            Get
                Return isDemoVar
            End Get
            Set(ByVal Value As Boolean)
                Me.isDemoVar = Value
            End Set
        End Property
        Public Property ApplicationName() As String
            Get
                Return ApplicationNameVar
            End Get
            Set(ByVal value As String)
                ApplicationNameVar = value
            End Set
        End Property

        ''' <summary>
        ''' Set only by F1_Click, so it stays Nothing after Esc or the empty-list close.
        ''' </summary>
        Public ReadOnly Property InfoVehicle() As JalbeTra.CyreZo.TTVehicle
            Get
                Return Me.InfoVehicleVar
            End Get
        End Property
        ''' <summary>
        ''' Double-clicking a row accepts it exactly as F1 does, using the row just selected by the
        ''' click.
        ''' </summary>
        Private Sub PlateList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlateList.DoubleClick

            Me.F1.PerformClick()

        End Sub

#End Region

#Region "Show"

        Private Sub VehiclesList_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
            ' With nothing to show there is no first row to select.
            If VehicleListVar Is Nothing OrElse VehicleListVar.Count = 0 Then
                Exit Sub
            End If
            ' Preselecting row 0 and focusing F1 means Enter or F1 accepts the first vehicle
            ' unless the user picks another.
            PlateList.Items.Item(0).Selected = True
            F1.Focus()
        End Sub
#End Region

        ''' <summary>
        ''' Rows are cleared but columns kept, then rebuilt from the new list. VehicleList is
        ''' replaced afterwards so later F1 clicks index the new list. DoEvents lets the emptied and
        ''' refilled lists repaint between steps.
        ''' </summary>
        Public Sub RecreateList(ByVal MyVehicleList As JalbeTra.CyreZo.TTListInfoVehicles)
            PlateList.Items.Clear()      'Elimino tutte le righe della tabella
            ListOfDuplicatedPlates.Items.Clear()
            System.Windows.Forms.Application.DoEvents()

            'Ricostruisco tutto
            UpdateAllList(MyVehicleList)
            Me.VehicleList = MyVehicleList
            System.Windows.Forms.Application.DoEvents()

        End Sub

    End Class
End Namespace
#End Region
