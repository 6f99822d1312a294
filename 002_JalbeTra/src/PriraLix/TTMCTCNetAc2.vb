' Lets the user pick a vehicle .ac2 file from a folder and then reads chosen section and entry
' values from it. SelectAc2File searches the folder for a lane and, unless all vehicles are
' wanted, keeps only files accepted today. With one match and no list requested it returns that
' match at once; otherwise it shows a VehiclesList dialog while a FileSystemWatcher raises a flag
' and a 500 ms timer rebuilds the list. The chosen file name, folder, lane and form are stored in
' fields, so ReadSelectedAc2File depends on a prior SelectAc2File or a set SelectedFileName. It
' shows a warnings dialog and returns False when the file reports errors, otherwise it fills each
' requested Value.
Imports System.Windows.Forms
Imports System.IO
Imports JalbeTra.ObroLor
Imports JalbeTra.CyreZo
Imports JalbeTra.TTLibraryUtilities

Namespace PriraLix
    <CLSCompliant(True)> _
    Public Class TTMCTCNetAc2
        ''' <summary>
        ''' MSG is the base name of the messages file; MCTCFILE is looked up in the parent folder of
        ''' the .ac2 path by ReadSelectedAc2File.
        ''' </summary>
        Const MSG As String = "MsgJalbeTra"
        Const MCTCFILE As String = "mctc.ini"

        Dim myTranslator As RenvoNia
        Dim ApplicationNameVar As String
        Dim isDemoVar As Boolean
        ''' <summary>
        ''' Set by every path of SelectAc2File (empty when nothing was found) and opened by
        ''' ReadSelectedAc2File, which takes no file name of its own.
        ''' </summary>
        Dim SelectedFileNameVar As String
        Dim LaneNumberVar As String
        ''' <summary>
        ''' Stored by SelectAc2File so the short ReadSelectedAc2File overload and RecreateList can
        ''' reuse them; they stay Nothing until that call.
        ''' </summary>
        Dim PathAc2FileVar As String
        Dim ContainerFromVar As Form

        WithEvents Ac2Watcher As System.IO.FileSystemWatcher
        Dim MyVehiclesList As VehiclesList
        Dim ShowAllVehiclesVar As Boolean
        WithEvents TimerFile As System.Windows.Forms.Timer
        ''' <summary>
        ''' True once the dialog has closed, so a timer tick still pending returns without
        ''' rebuilding the list; the watcher events below only set ThereIsAChange, which the tick
        ''' clears and acts on.
        ''' </summary>
        Dim CloseForm As Boolean

        'Gestione Eventi File
        Dim ThereIsAChange As Boolean

        'Metodo New
        Public Sub New(ByVal PathMessagesFile As String, ByVal LanguageUsed As String, ByVal ApplicationName As String, ByVal isDemo As Boolean)
            Dim s As String

            ' The messages file is MSG, a dot, then the language, e.g. "ITA" gives
            ' "MsgJalbeTra.ITA" inside PathMessagesFile.
            s = Path.Combine(PathMessagesFile, MSG & "." & LanguageUsed)
            ' The same translator is passed to the vehicle list dialog and the warnings dialog.
            myTranslator = New ObroLor.RenvoNia(s)
            ApplicationNameVar = ApplicationName
            isDemoVar = isDemo
        End Sub

        'Lancia la form di Selezione dei Files .ac2
        Public Function SelectAc2File( _
        ByVal PathAc2File As String, _
        ByVal LaneNumber As String, _
        ByVal ShowVehiclesList As Boolean, _
        ByVal ShowAllVehicles As Boolean, _
        ByVal ContainerForm As Form) As TTVehicle

            ' Returns the chosen vehicle, or Nothing when the filtered search is empty; with
            ' exactly one match and ShowVehiclesList False it returns that match and no dialog,
            ' watcher or timer is created.
            Dim MySearchFiles As TTSearchAc2File
            Dim InfoVehicles As TTListInfoVehicles
            Dim j As Integer

            'Conserva per eventuali riletture
            PathAc2FileVar = PathAc2File
            LaneNumberVar = LaneNumber
            ShowAllVehiclesVar = ShowAllVehicles
            ContainerFromVar = ContainerForm

            'Inizializza Risultati Ricerca
            MySearchFiles = New TTSearchAc2File(PathAc2File)
            InfoVehicles = MySearchFiles.SearchFiles(LaneNumber)

            ' The filter compares AcceptaceDate as text with today in ddMMyyyy form (two-digit
            ' day, two-digit month, four-digit year, no separators); the loop runs backwards so
            ' RemoveAt does not shift entries not yet visited. An entry whose date is Nothing is
            ' kept here.
            If (ShowAllVehicles = False) Then
                For j = InfoVehicles.Count - 1 To 0 Step -1
                    Try
                        If (Not InfoVehicles.Item(j).AcceptaceDate Is Nothing) Then
                            If (Not String.Equals(InfoVehicles.Item(j).AcceptaceDate, DateTime.Now.ToString("ddMMyyyy"))) Then
                                InfoVehicles.RemoveAt(j)
                            End If
                        End If
                    Catch Ex As Exception
                        ' An entry whose date cannot be read is dropped instead of ending the
                        ' search.
                        InfoVehicles.RemoveAt(j)
                    End Try
                Next
            End If

            'Visualizza Form Se Ci sono Files
            If (InfoVehicles.Count = 0) Then
                ' Message 1300 is shown with a timeout argument of 5000, and the selection is
                ' cleared so a later ReadSelectedAc2File has no file name to open.
                DisplayErrorMessage("1300", 5000, ContainerForm, myTranslator)
                SelectedFileNameVar = String.Empty
                Return Nothing
            End If

            'Se c'e' un solo File da visualizzare
            If (InfoVehicles.Count = 1 And ShowVehiclesList = False) Then
                SelectedFileNameVar = InfoVehicles.Item(0).FileName
                Return InfoVehicles.Item(0)
            End If


            'Lista dei Files ed eventuale lettura 
            MyVehiclesList = New VehiclesList
            ' The dialog gets the filtered list plus the translator and settings; its FileName and
            ' InfoVehicle are read back after it closes.
            MyVehiclesList.ContainerForm = ContainerForm
            MyVehiclesList.myTranslator = myTranslator
            MyVehiclesList.VehicleList = InfoVehicles
            MyVehiclesList.isDemo = isDemoVar
            MyVehiclesList.ApplicationName = ApplicationNameVar

            'Inizializza le proprieta' di osservazione di Watcher
            CloseForm = False
            ' CloseForm is reset before the new watcher and timer start, so ticks during this
            ' dialog rebuild the list.
            Ac2Watcher = New FileSystemWatcher

            'Inizializza gli Handler per gestire Eventi File
            InitializeFileSystemWatcher()

            'Chiude Eventuali Form Figlie Aperte
            If Not ContainerForm Is Nothing Then
                ' Any open MDI child is closed before the modal list is shown.
                If Not ContainerForm.ActiveMdiChild Is Nothing Then
                    ContainerForm.ActiveMdiChild.Close()
                End If
            End If

            'Visualizza Routine GUI
            MyVehiclesList.ShowDialog()

            ' CloseForm is set before disposing so a queued tick returns early; TimerFile is
            ' Nothing when no watched folder existed on the first call.
            CloseForm = True 'Chiude Lista Veicoli
            Ac2Watcher.Dispose()
            If Not TimerFile Is Nothing Then TimerFile.Dispose()

            SelectedFileNameVar = MyVehiclesList.FileName

            Return MyVehiclesList.InfoVehicle
        End Function

        ''' <summary>
        ''' Reuses the lane, folder and form stored by the last SelectAc2File.
        ''' </summary>
        Public Function ReadSelectedAc2File(ByRef ListOfAc2Data As TTListOfMCTCSection, ByVal UtilityPath As String) As Boolean
            Return ReadSelectedAc2File(ListOfAc2Data, UtilityPath, LaneNumberVar, PathAc2FileVar, ContainerFromVar)
        End Function


        ''' <summary>
        ''' Opens SelectedFileNameVar, not a parameter, so a file must have been chosen or set
        ''' first; returns False after showing warnings, True after filling every Value of
        ''' ListOfAc2Data.
        ''' </summary>
        Public Function ReadSelectedAc2File(ByRef ListOfAc2Data As TTListOfMCTCSection, ByVal UtilityPath As String, ByVal LaneNumber As String, ByVal PathAc2File As String, ByVal ContainerForm As Form) As Boolean
            Dim MyAc2File As TTAc2File
            Dim MySuppliesAndWarnings As VehicleWarnings
            Dim i As Integer
            Dim MctcIniFilePath As String

            ' mctc.ini is taken from the parent of PathAc2File, e.g. C:\Lane\Ac2 gives
            ' C:\Lane\mctc.ini; with a trailing separator, C:\Lane\Ac2\ gives
            ' C:\Lane\Ac2\mctc.ini.
            MctcIniFilePath = Path.Combine(Directory.GetParent(PathAc2File).FullName, MCTCFILE)

            MyAc2File = New TTAc2File(SelectedFileNameVar, UtilityPath, LaneNumber, MctcIniFilePath)

            'Legge Il File da AbtAcs per Verificare che non sia Vuoto o Scaduto Tolleranza
            MyAc2File.ReadFromFile()

            'Esce Se Il Veicolo E' Senza Licenze o Ci Sono Errori Di Lettura
            If (MyAc2File.ContainsErrorsOrWarnings = True) Then

                MySuppliesAndWarnings = New VehicleWarnings

                'Inizializza il Traduttore
                VehicleWarnings.myTranslator = myTranslator

                ' Every error reported by the file is copied into a new list for the dialog.
                MySuppliesAndWarnings.MyWarnings = New TTListErrors

                'Gestione Errori
                For i = 0 To MyAc2File.ErrorsList.Count - 1
                    MySuppliesAndWarnings.MyWarnings.Add(MyAc2File.ErrorsList.Item(i))
                Next

                ' Only the file name part, without its folder, is shown.
                MySuppliesAndWarnings.FileWithErrorName = System.IO.Path.GetFileName(SelectedFileNameVar)

                ' The file is closed before the modal dialog, so it is not held open while the
                ' warnings are on screen.
                MyAc2File.CloseFile()

                'Chiude Eventuali Form Figlie Aperte
                If Not ContainerForm Is Nothing Then
                    If Not ContainerForm.ActiveMdiChild Is Nothing Then
                        ContainerForm.ActiveMdiChild.Close()
                    End If
                End If

                MySuppliesAndWarnings.ShowDialog()
                Return False
            End If

            'Se ci sono dati da leggere allora cicliamo e leggiamo le singole informazioni
            For i = 0 To ListOfAc2Data.Count - 1
                ' Each Value is replaced by what the file holds under that item's SectionName and
                ' EntryName. The Item functions of TTListOfMCTCSection are declared without
                ' Overloads, so they hide the base indexer by name; the DirectCast reaches List(Of
                ' TTMCTCSection).Item(Integer).
                DirectCast(ListOfAc2Data, System.Collections.Generic.List(Of TTMCTCSection)).Item(i).Value = MyAc2File.Item(DirectCast(ListOfAc2Data, System.Collections.Generic.List(Of TTMCTCSection)).Item(i).SectionName, DirectCast(ListOfAc2Data, System.Collections.Generic.List(Of TTMCTCSection)).Item(i).EntryName)
            Next

            ' Closed on the success path as well.
            MyAc2File.CloseFile()
            Return True
        End Function

        ''' <summary>
        ''' Setting this lets ReadSelectedAc2File open a file without going through the selection
        ''' dialog.
        ''' </summary>
        Public Property SelectedFileName() As String
            Get
                Return SelectedFileNameVar
            End Get
            Set(ByVal Value As String)
                SelectedFileNameVar = Value
            End Set
        End Property

        'Ricostruisce La lista delle Patenti
        Private Sub RecreateList()
            ' Repeats the search and date filter of SelectAc2File with the stored folder, lane and
            ' flag, then hands the new list to the open dialog.
            Dim MySearchFiles As TTSearchAc2File
            Dim InfoVehicles As TTListInfoVehicles
            Dim j As Integer

            MySearchFiles = New TTSearchAc2File(PathAc2FileVar)
            InfoVehicles = MySearchFiles.SearchFiles(LaneNumberVar)
            If (ShowAllVehiclesVar = False) Then
                For j = InfoVehicles.Count - 1 To 0 Step -1
                    Try
                        ' Here an entry whose AcceptaceDate is Nothing does not equal today's text
                        ' and is removed.
                        If (Not String.Equals(InfoVehicles.Item(j).AcceptaceDate, DateTime.Now.ToString("ddMMyyyy"))) Then
                            InfoVehicles.RemoveAt(j)
                        End If
                    Catch Ex As Exception
                        InfoVehicles.RemoveAt(j)
                    End Try
                Next
            End If

            'Ricostruisce La Lista
            MyVehiclesList.RecreateList(InfoVehicles)
            ' DoEvents lets the dialog repaint with the new list before the tick ends.
            Application.DoEvents()
        End Sub

        'Event Handler che gestisce il Watch della Cartella File Ac2
        Private Sub InitializeFileSystemWatcher()
            ' If the folder is missing, the watcher is never enabled and no timer is created, so
            ' the list is not refreshed while the dialog is open.
            If Not Directory.Exists(PathAc2FileVar) Then Exit Sub
            Ac2Watcher.Path = PathAc2FileVar
            Ac2Watcher.EnableRaisingEvents = True
            Ac2Watcher.Filter = "*.ac2"

            'Istanzia un Timer per gestire Tempi di Attesa Chiusura File
            TimerFile = New Timer
            ' A Windows Forms timer ticks on the UI thread every 500 ms, so changes flagged by the
            ' watcher are handled there at most once per tick, not once per event.
            TimerFile.Interval = 500
            TimerFile.Enabled = True
        End Sub

        ''' <summary>
        ''' Each of the four watcher events only raises the flag; the rebuild waits for the next
        ''' tick.
        ''' </summary>
        Private Sub Ac2Watcher_Changed(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles Ac2Watcher.Changed
            ThereIsAChange = True
        End Sub

        Private Sub Ac2Watcher_Created(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles Ac2Watcher.Created
            ThereIsAChange = True
        End Sub

        Private Sub Ac2Watcher_Deleted(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles Ac2Watcher.Deleted
            ThereIsAChange = True
        End Sub
        Private Sub Ac2Watcher_Renamed(ByVal sender As System.Object, ByVal e As System.IO.RenamedEventArgs) Handles Ac2Watcher.Renamed
            ThereIsAChange = True
        End Sub

        'Imposta Un Timer Per Evitare Conflitti di Uso
        Private Sub TimerFile_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerFile.Tick
            ' Disabled during the tick so RecreateList and DoEvents cannot re-enter this handler;
            ' once CloseForm is True it returns before re-enabling, so the timer stays stopped.
            TimerFile.Enabled = False
            If (CloseForm = True) Then Return

            If (ThereIsAChange = True) Then
                ' Cleared before the rebuild, so an event arriving during RecreateList sets it
                ' again and causes another rebuild on a later tick.
                ThereIsAChange = False
                RecreateList()
            End If
            TimerFile.Enabled = True
            Windows.Forms.Application.DoEvents()
        End Sub
    End Class
End Namespace
