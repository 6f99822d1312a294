' Tray-resident host that mirrors an order client's order list onto networked stations and reports
' their start, stop and finish events back to that client. On load it exits if another ACAsaHost
' process is running, activates the order client, starts a background thread running
' GEN_SearchAcStations and then a 250 ms refresh timer. Each order-list change rewrites
' AsanetServices.txt and pushes it to every connected station. Each timer tick, under
' StationTcpLock, syncs the list view with Station_TCP, retries failed pushes, completes orders
' from returned result XML files and applies start/stop flags carried on each station entry. The
' OrderStarted array records which station started which order and position, so abort and finish
' are reported only for orders started through this host.
Imports System.Threading
Imports System.IO
Imports System.ComponentModel

Imports JalbeTra
Imports JalbeTra.TTCore.TTConst
Imports JalbeTra.TTCore.TTColorConst
Imports JalbeTra.ValsaTra.SyriZa
Imports JalbeTra.TTAppBars

Imports AxoNet

Public Class frmMain

    ''' <summary>
    ''' Started at most once in frmMain_Load and aborted in btnESC_Click during shutdown.
    ''' </summary>
    Dim ThreadSearch As Thread
    Public newbutton() As Button
    Public selectedSOCKET As Integer = 0
    ''' <summary>
    ''' While True, frmMain_SizeChanged does not hide a minimized window; it is raised around the
    ''' tray restore and when the exit dialog opens.
    ''' </summary>
    Public blnClosing As Boolean = False
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arrProcess() As Diagnostics.Process = Diagnostics.Process.GetProcessesByName("ACAsaHost")

        ' GetProcessesByName also returns this process, so a length above 1 means a second
        ' instance is already running.
        If arrProcess.Length > 1 Then
            MessageBox.Show("ACAsaHost is already Running", "ACAsaHost", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
            ' The tray icon is hidden before closing so no leftover icon stays in the notification
            ' area.
            NotifyIcon.Visible = False
            Me.Close()
            Exit Sub
        End If

        ' If ControlResources fails, the form shuts down the same way as for a duplicate instance.
        If Not ControlResources() Then
            NotifyIcon.Visible = False
            Me.Close()
            Exit Sub
        End If

        ' Publishes this form through frm for code outside this class.
        frm = Me
        ' Per-user data folder for the client's saved lists; CreateDirectory does nothing if the
        ' folder already exists.
        Dim dataFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ACAsaHost"
        System.IO.Directory.CreateDirectory(dataFolder)
        ' The config path is built from the current directory, the same place used for
        ' AsanetServices.txt and the result XML files. Active is set only after ConfigFile,
        ' License and ListSaveDir are assigned.
        AwnOrderClient1.ConfigFile = Environment.CurrentDirectory + "\OK_Services.xml"
        AwnOrderClient1.License = "YOUR-AWN-LICENSE-KEY"
        AwnOrderClient1.ListSaveDir = dataFolder
        AwnOrderClient1.Active = True


        Me.Text = "ACAsaHost v1.4"
        frmMainBar.ProgramName = "ACAsaHost"
        frmMainBar.VersionNumber = "v1.4"
        frmMainBar.Title = "A/C Asanetwork"

        SetBrandingColor("TT")
        NotifyIcon.Text = Me.Text

        ' The search thread is created only if none exists yet, so a repeated Load does not start
        ' a second one.
        If ThreadSearch Is Nothing Then
            ThreadSearch = New Thread(AddressOf GEN_SearchAcStations)
            ThreadSearch.Start()
        End If

        ' 'CANCELLO VECCHI FILES XML
        DeleteOldXmlFiles()

        ' The timer is enabled last, so the first tick only comes once the client, thread and file
        ' cleanup are set up.
        tmrRefresh.Interval = 250
        tmrRefresh.Enabled = True
    End Sub


    ''' <summary>
    ''' Runs three passes each tick: add or update rows per station, drop rows with no matching
    ''' station, then act on order start/stop flags. Column 0 of each list row holds the station
    ''' serial number and is the key for every match; column 3 holds the status text.
    ''' </summary>
    Private Sub TimerRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRefresh.Tick
        Dim strItems() As String
        Dim litem As ListViewItem
        Dim i As Integer
        Dim indexprec As Integer = 0
        Dim find As Boolean = False

        ' Any exception not caught inside ends the whole tick silently; the next tick repeats the
        ' work from the start.
        Try
            If Station_TCP IsNot Nothing Then

                ' CONTROLLO SE IL SERIALNUMBER DELLA TCP E' GIA' NELLA LISTVIEW ALTRIMENTI LO AGGIUNGO
                For x = 0 To UBound(Station_TCP)
                    find = False
                    ' The lock is held per station while its fields are read or changed, so the
                    ' background thread cannot alter that entry in the middle of a check.
                    SyncLock StationTcpLock
                        If Not Station_TCP(x) Is Nothing Then
                            For c = 0 To listUDP.Items.Count - 1
                                If Station_TCP(x).stazione.SerialNumber = listUDP.Items(c).Text Then
                                    find = True
                                    Exit For
                                End If
                            Next
                            If Not find Then
                                ' A new row shows serial, model, IP and "Waiting..." until a later
                                ' tick finds the serial and writes its order status.
                                strItems = New String() {Station_TCP(x).stazione.SerialNumber, Station_TCP(x).stazione.StationModel, Station_TCP(x).stazione.IpAddress, "Waiting..."}
                                litem = New ListViewItem(strItems)
                                listUDP.Items.Insert(listUDP.Items.Count, litem)
                            Else
                                ' 'CONTROLLO SE HO FATTO LA RICHIESTA DI ASANETSERVICES.TXT O SE DEVO FARLA
                                If Station_TCP(x).AsanetFileRequest = True Then
                                    ' Retry of the list push: AsanetFileRequest is set True by
                                    ' AwnOrderClient1_DataChangedEvent when a send fails, and
                                    ' stays True here until a send succeeds.
                                    If Station_TCP(x).SendFilesTCP(COMMAND.SENDASANETLIST, Environment.CurrentDirectory + "\AsanetServices.txt", "\NANDFlash\Ac\AsanetServices.txt", 1, 1) Then
                                        Station_TCP(x).AsanetFileRequest = False
                                    Else
                                        Station_TCP(x).AsanetFileRequest = True
                                    End If
                                    Station_TCP(x).AsanetFileReceived = False
                                End If

                                ' 'CONTROLLO SE E' ARRIVATO IL FILE XML DI CONFERMA CHE HA SCARICATO CORRETTAMENTE I DATI INVIATI
                                If Station_TCP(x).AsanetXMLFileReceived = True Then

                                    ' EndOrder returns True once the result file was matched and
                                    ' finished. On False the counter grows and the command is
                                    ' still sent on the fourth failure: counts 1, 2 and 3 wait,
                                    ' count 4 exceeds 3, sends and resets to 0.
                                    Select Case EndOrder(Station_TCP(x).gstrFileNameResXml, Station_TCP(x).stazione.SerialNumber)
                                        Case True
                                            Station_TCP(x).SendCommandTCP(13, MODE.WRITE, Station_TCP(x).gstrFileNameResXml)

                                        Case False
                                            Station_TCP(x).gcountFileXMLErr += 1
                                            If Station_TCP(x).gcountFileXMLErr > 3 Then
                                                Station_TCP(x).SendCommandTCP(13, MODE.WRITE, Station_TCP(x).gstrFileNameResXml)
                                                Station_TCP(x).gcountFileXMLErr = 0
                                            End If
                                    End Select
                                    ' Both flags are cleared whatever EndOrder returned, so one
                                    ' received file is processed only once.
                                    Station_TCP(x).AsanetXMLFileReceived = False
                                    Station_TCP(x).AsanetOrderInProcess = False
                                End If

                                ' 'CONTROLLO SE C'E' UN'ORDINE IN CORSO PER QUELL'APPARATO
                                If Station_TCP(x).AsanetOrderInProcess = True Then
                                    ' The status text is written only when it does not already
                                    ' start with "Order:", so an unchanged row is not rewritten on
                                    ' every 250 ms tick.
                                    For i = 0 To listUDP.Items.Count - 1
                                        If Station_TCP(x).stazione.SerialNumber = listUDP.Items(i).Text Then
                                            If listUDP.Items(i).SubItems(3).Text.StartsWith("Order:") Then
                                                Exit For
                                            Else
                                                listUDP.Items(i).SubItems(3).Text = "Order:" + Station_TCP(x).AsanetOrderNumber + " Pos:" + Station_TCP(x).AsanetOrderPos.ToString + " in progress..."
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    ' 'SE NON HO PIU' UNA COMMESSA IN CORSO SCRIVO NELLA LISTVIEW READY....
                                    For i = 0 To listUDP.Items.Count - 1
                                        If Station_TCP(x).stazione.SerialNumber = listUDP.Items(i).Text Then
                                            If listUDP.Items(i).SubItems(3).Text = "Ready..." Then
                                                Exit For
                                            Else
                                                listUDP.Items(i).SubItems(3).Text = "Ready..."
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End SyncLock
                Next

                ' CONTROLLO SE IL SERIALNUMBER DELLA LISTVIEW E' ANCORA ATTIVO, ALTIMENTI RIMUOVO ITEM
                For c = 0 To listUDP.Items.Count - 1
                    find = False
                    For x = 0 To UBound(Station_TCP)
                        If Not Station_TCP(x) Is Nothing Then
                            SyncLock StationTcpLock
                                If listUDP.Items(c).Text = Station_TCP(x).stazione.SerialNumber Then
                                    find = True
                                    Exit For
                                Else
                                    indexprec = c
                                End If
                            End SyncLock
                        End If
                    Next
                    If Not find Then
                        listUDP.Items.RemoveAt(indexprec)
                        Exit For
                    End If
                Next
            End If

            ' With no station arrays at all, every row is dropped at once.
            If Station_TCP Is Nothing AndAlso Station_USB Is Nothing Then
                listUDP.Items.Clear()
            End If

            ' CONTROLLO SE NELLA ORDINE ARRIVATO DA DMS E' CAMBIATO LO STATO E QUINDI DEVO FARE FLAG ORDINE ABORTITO SU SINGOLA STAZIONE
            If Not Station_TCP Is Nothing Then
                For x = 0 To UBound(Station_TCP)
                    SyncLock StationTcpLock
                        If Not Station_TCP(x) Is Nothing Then
                            Try
                                If Station_TCP(x).AsanetOrderStateChangeFlag = True Then
                                    ' Looks up the client order whose number and position match
                                    ' the station's; StartOrder and AbortOrder take no order
                                    ' argument, so SelectedOrderIndex is set first.
                                    For i = 0 To AwnOrderClient1.OrderList.Count - 1
                                        Dim ordSend As AwnCore.AwnSend = AwnOrderClient1.OrderList(i)
                                        Dim ord As AwnCore.AwnOrder = DirectCast(ordSend.Data, AwnCore.AwnOrder)
                                        If ordSend.Reference.Order = Station_TCP(x).AsanetOrderNumber And ordSend.Pos = Station_TCP(x).AsanetOrderPos Then
                                            AwnOrderClient1.SelectedOrderIndex = i
                                            If Station_TCP(x).AsanetOrderState = "START" Then
                                                AwnOrderClient1.StartOrder()
                                                ' After a start the station is sent command 17 and
                                                ' the start is recorded in OrderStarted for a later
                                                ' abort or finish check.
                                                Station_TCP(x).SendCommandTCP(17, MODE.WRITE, Nothing)
                                                Station_TCP(x).AsanetOrderInProcess = True
                                                AddStartedOrder(ordSend.Reference.Order, ordSend.Pos, Station_TCP(x).stazione.SerialNumber)
                                            ElseIf Station_TCP(x).AsanetOrderState = "STOP" Then

                                                ' An abort is reported to the client only if this
                                                ' station had started that order and position;
                                                ' ControlAbortOrder also removes the entry. The
                                                ' order is marked not in progress either way.
                                                If ControlAbortOrder(ordSend.Reference.Order, ordSend.Pos, Station_TCP(x).stazione.SerialNumber) Then
                                                    AwnOrderClient1.AbortOrder(AwnCore.AwnResult.Abort, "", "")
                                                    Station_TCP(x).SendCommandTCP(18, MODE.WRITE, Nothing)
                                                End If

                                                Station_TCP(x).AsanetOrderInProcess = False
                                            End If
                                            ' The flag is cleared only when a matching order was
                                            ' found; with no match it stays set and the lookup
                                            ' repeats on every tick.
                                            Station_TCP(x).AsanetOrderStateChangeFlag = False
                                            Exit For
                                        End If
                                    Next
                                End If
                            Catch ex As AwnClient.AwnWrongStateException
                                Station_TCP(x).AsanetOrderStateChangeFlag = False
                                Station_TCP(x).AsanetOrderInProcess = False
                            End Try
                        End If
                    End SyncLock
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

#Region " Codice aggiunto via via "

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick
        ' Restores the window from the tray on a left double-click only.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Under Mono, showing the minimized window raises SizeChanged before the restore; the
            ' flag keeps that from hiding it again.
            blnClosing = True
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
            blnClosing = False
        End If
    End Sub

#End Region


    Private Sub btnESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnESC.Click
        ' Set before the dialog and left True, so size changes during shutdown never hide the
        ' window.
        blnClosing = True
        msgBox.ShowDialog()
        ' Shutdown goes ahead only if gblnCloseAll is True after the modal dialog closes;
        ' otherwise the form keeps running.
        If gblnCloseAll = True Then
            ' Mono's clean-up touches a tray icon still shown after the window system is gone.
            NotifyIcon.Visible = False
            Try
                ' Stations are disconnected first, then both threads aborted, the broadcast client
                ' closed and the order client deactivated. Environment.Exit runs in the Catch as
                ' well, so a failing cleanup step still ends the process.
                GEN_DisconnectAll()
                If ThreadSearch IsNot Nothing Then
                    ThreadSearch.Abort()
                End If


                If UDP_ThreadReceive IsNot Nothing Then UDP_ThreadReceive.Abort()

                If cliRentadexAsaHostBroadCast IsNot Nothing Then
                    cliRentadexAsaHostBroadCast.Close()
                End If

                If AwnOrderClient1 IsNot Nothing Then
                    AwnOrderClient1.Active = False
                End If

                Environment.Exit(0)
            Catch ex As Exception
                Environment.Exit(0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds AsanetServices.txt from the whole order list on every change and pushes it to each
    ''' station only when the text differs from the last push.
    ''' </summary>
    Private Sub AwnOrderClient1_DataChangedEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AwnOrderClient1.DataChangedEvent
        Dim x As Integer
        Dim ordine As String = Nothing
        ' Opening the writer overwrites any existing file, so the file always reflects the current
        ' list only.
        Dim listAppoggio As New StreamWriter(Environment.CurrentDirectory + "\AsanetServices.txt")
        ' Static, so the last pushed text survives between events and an unchanged list is not
        ' sent again.
        Static oldlistOrder As String = Nothing


        'VADO AD INSERIRE TUTTE LE COMMESSE IN UN FILE TXT
        Dim order As AwnCore.AwnOrder
        Dim ordSend As AwnCore.AwnSend
        Dim riga As String
        Dim y As Integer
        Dim timer As Integer


        Try
            For x = 0 To AwnOrderClient1.OrderList.Count - 1
                ordSend = AwnOrderClient1.OrderList(x)
                order = DirectCast(ordSend.Data, AwnCore.AwnOrder)
                riga = Nothing

                ' Each order becomes one line of 19 fields, each ended by a semicolon, in this
                ' fixed column order.
                riga &= InsertField(ordSend.Reference.LicensePlate) 'Targa
                riga &= InsertField(order.VehicleManufacturer)
                riga &= InsertField(order.VehicleModel)
                riga &= InsertField(order.VehicleTypeKey)
                riga &= InsertField(order.VehicleKbaNumber1)
                riga &= InsertField(order.VehicleKbaNumber)
                riga &= InsertField(order.VehicleMileage)
                riga &= InsertField(order.VehicleIdentificationNumber)
                riga &= InsertField(ordSend.Reference.Order)
                riga &= InsertField(ordSend.Pos.ToString)
                riga &= InsertField(order.OrderState.ToString)
                riga &= InsertField(order.CustomerTitle)
                riga &= InsertField(order.CustomerFirstName)
                riga &= InsertField(order.CustomerLastName)
                riga &= InsertField(order.CustomerAddress)
                riga &= InsertField(order.CustomerCity)
                riga &= InsertField(order.CustomerZip)
                riga &= InsertField(order.CustomerTel)
                ' Planned start date as day/month/year without zero padding, e.g. day 5 of month 3
                ' gives "5/3/" followed by the year.
                riga &= InsertField(order.OrderPlannedStart.Time.Day.ToString + "/" + order.OrderPlannedStart.Time.Month.ToString + "/" + order.OrderPlannedStart.Time.Year.ToString)

                listAppoggio.WriteLine(riga)
                ' The same lines are gathered in memory to compare with the text from the previous
                ' event.
                ordine = ordine + riga.ToString + vbNewLine
            Next
            ' CHIUSURA DEL FILE APPPOGGIO
            listAppoggio.Close()

            ' SCRITTURA DEL FILE SU A.C.
            If ordine <> oldlistOrder Then
                oldlistOrder = ordine
                If Not Station_TCP Is Nothing Then
                    For y = 0 To UBound(Station_TCP)
                        If Not Station_TCP(y) Is Nothing AndAlso File.Exists(Environment.CurrentDirectory + "\AsanetServices.txt") Then
                            timer = 0
                            ' Waits up to 10 × 100 ms, about one second per station, for
                            ' AsanetFileReceived, blocking the calling thread. On timeout nothing
                            ' is sent and AsanetFileRequest keeps its previous value.
                            While Station_TCP(y).AsanetFileReceived = False And timer < 10
                                Thread.Sleep(100)
                                timer += 1
                            End While

                            If timer < 10 Then
                                ' A failed send sets AsanetFileRequest, which makes
                                ' TimerRefresh_Tick retry the push.
                                If Station_TCP(y).SendFilesTCP(COMMAND.SENDASANETLIST, Environment.CurrentDirectory + "\AsanetServices.txt", "\NANDFlash\Ac\AsanetServices.txt", 1, 1) Then
                                    Station_TCP(y).AsanetFileRequest = False
                                Else
                                    Station_TCP(y).AsanetFileRequest = True
                                End If
                            End If
                            Station_TCP(y).AsanetFileReceived = False
                        End If
                    Next
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns one value into a field ending in a semicolon; Nothing and "" both give just ";", so
    ''' the column count stays fixed.
    ''' </summary>
    Public Function InsertField(ByVal strIn As String) As String
        InsertField = Nothing
        If strIn = "" Then
            InsertField = ";"
        Else
            InsertField = strIn + ";"
        End If
    End Function


    ''' <summary>
    ''' Finishes the client order named by a station's result file and returns True only when the
    ''' order was found and this station had started it. The file name is checked first by
    ''' ResolveInCurrentDirectory.
    ''' </summary>
    Public Function EndOrder(ByVal resultFile As String, ByVal station As String) As Boolean
        Dim filename As String = Nothing
        Dim string_name As String = Nothing
        Dim x As Integer
        Dim position As Integer
        Dim result As String

        filename = ResolveInCurrentDirectory(resultFile)
        ' A name that leaves the current directory resolves to Nothing and is treated like a
        ' missing file.
        If filename IsNot Nothing AndAlso File.Exists(filename) Then

            Try
                ' Result file names are expected as order_pos_result_..., e.g.
                ' "4711_2_Y_AsanetResult.xml" gives order "4711", pos 2 and result "Y". A name
                ' with fewer than three parts, or a pos that is not numeric, returns False like any
                ' other failed attempt.
                Dim arr As String() = resultFile.Split("_")
                string_name = arr(0)
                position = arr(1)
                result = arr(2)
                For x = 0 To AwnOrderClient1.OrderList.Count - 1
                    Dim ordSend As AwnCore.AwnSend = AwnOrderClient1.OrderList(x)
                    Dim ord As AwnCore.AwnOrder = DirectCast(ordSend.Data, AwnCore.AwnOrder)
                    ' The order number is compared as text and the position as a number converted
                    ' from the file name.
                    If ordSend.Reference.Order = string_name And ordSend.Pos = position Then
                        AwnOrderClient1.SelectedOrderIndex = x
                        ' If the started-order record does not match this station, the result file
                        ' is deleted and False returned. A result other than "Y" or "N" sends
                        ' nothing to the client but still returns True.
                        If ControlFinishOrder(ordSend.Reference.Order, ordSend.Pos, station) Then
                            If result = "Y" Then
                                AwnOrderClient1.FinishOrder(AwnCore.AwnResult.OK, "", filename)
                            ElseIf result = "N" Then
                                AwnOrderClient1.FinishOrder(AwnCore.AwnResult.ModifyRefused, "", filename)
                            End If
                            Return True
                        Else
                            File.Delete(filename)
                            Return False
                        End If
                    End If
                Next
                ' With no matching order the file is kept and False returned, which feeds the
                ' retry counter in TimerRefresh_Tick.
                Return False
            Catch ex As AwnClient.AwnWrongStateException
                Return False
            Catch ex As AwnClient.AwnInvalidIndexException
                Return False
            Catch ex As IndexOutOfRangeException
                Return False
            Catch ex As InvalidCastException
                Return False
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the full path of name inside the current directory, or Nothing if it resolves
    ''' elsewhere. With base "C:\app\", "..\x.xml" gives "C:\x.xml", which does not start with the
    ''' base, so the result is Nothing.
    ''' </summary>
    Private Function ResolveInCurrentDirectory(ByVal name As String) As String
        Dim baseDir As String = Path.GetFullPath(Environment.CurrentDirectory)
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            ' The trailing separator stops a sibling folder such as "C:\app2" from passing the
            ' prefix check for "C:\app".
            baseDir &= Path.DirectorySeparatorChar
        End If
        Dim fullPath As String
        Try
            fullPath = Path.GetFullPath(Path.Combine(baseDir, name))
        Catch ex As Exception
            ' Names that GetFullPath rejects, such as ones with invalid characters, also give
            ' Nothing.
            Return Nothing
        End Try
        If fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Return fullPath
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes every result XML file left in the current directory, so stale results from an
    ''' earlier run are never matched to new orders.
    ''' </summary>
    Public Sub DeleteOldXmlFiles()
        Dim filePaths As String()
        Dim x As Integer
        filePaths = Directory.GetFiles(Environment.CurrentDirectory, "*_AsanetResult.xml")
        If filePaths.Length > 0 Then
            For x = 0 To UBound(filePaths)
                If File.Exists(filePaths(x)) Then
                    File.Delete(filePaths(x))
                End If
            Next
        End If
    End Sub


#Region " Codice aggiunto via via "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        ' Minimizing triggers frmMain_SizeChanged, which hides the window so only the tray icon
        ' remains.
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub frmMain_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Hides the form whenever it becomes minimized, unless blnClosing is set.
        If blnClosing = False Then
            If WindowState = FormWindowState.Minimized Then
                Me.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores a started order for a station, first reusing any cleared slot (Order is Nothing) left
    ''' by ControlAbortOrder, ControlFinishOrder or Button1_Click. Otherwise the array grows by one:
    ''' with slots 0 and 1 full, CountOrderStarted becomes 2 and ReDim Preserve gives three slots,
    ''' with the new entry written at index 2.
    ''' </summary>
    Private Sub AddStartedOrder(order As String, pos As Integer, station As String)
        If Not OrderStarted Is Nothing Then
            For x = 0 To OrderStarted.Length - 1
                If OrderStarted(x).Order Is Nothing Then
                    OrderStarted(x).Order = order
                    OrderStarted(x).Pos = pos
                    OrderStarted(x).SerialNumber = station
                    Exit Sub
                End If
            Next
            CountOrderStarted += 1
        Else
            ' First use: the index is 0, so ReDim creates a single slot.
            CountOrderStarted = 0
        End If

        ReDim Preserve OrderStarted(CountOrderStarted)
        OrderStarted(CountOrderStarted).Order = order
        OrderStarted(CountOrderStarted).Pos = pos
        OrderStarted(CountOrderStarted).SerialNumber = station
    End Sub

    ''' <summary>
    ''' Succeeds only for an entry matching order, position and station; the first match is cleared
    ''' so its slot can be reused and the same abort is not reported twice.
    ''' </summary>
    Private Function ControlAbortOrder(order As String, pos As Integer, station As String) As Boolean
        If Not OrderStarted Is Nothing Then
            For x = 0 To OrderStarted.Length - 1
                If OrderStarted(x).Order = order And _
                    OrderStarted(x).Pos = pos And _
                    OrderStarted(x).SerialNumber = station Then
                    OrderStarted(x) = Nothing
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same three-way match and clearing as ControlAbortOrder, used by EndOrder before an order is
    ''' finished.
    ''' </summary>
    Private Function ControlFinishOrder(order As String, pos As Integer, station As String) As Boolean
        If Not OrderStarted Is Nothing Then
            For x = 0 To OrderStarted.Length - 1
                If OrderStarted(x).Order = order And _
                    OrderStarted(x).Pos = pos And _
                    OrderStarted(x).SerialNumber = station Then
                    OrderStarted(x) = Nothing
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Aborts the order selected in the grid after the user confirms. The grid's current row index
    ''' is used directly as the OrderList index, so grid rows must follow list order.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        Try
            i = DataGrid1.CurrentRowIndex
            If Not AwnOrderClient1.Active Or i < 0 Then Exit Sub

            Dim ordSend As AwnCore.AwnSend = AwnOrderClient1.OrderList(i)
            Dim ord As AwnCore.AwnOrder = DirectCast(ordSend.Data, AwnCore.AwnOrder)
            ' Only orders in Start state can be aborted here; other states do nothing.
            If ord.OrderState = AwnCore.AwnOrderState.Start Then
                Dim msg As New msgBoxAbort
                Dim result As DialogResult = msg.ShowDialog()
                If result = Windows.Forms.DialogResult.Yes Then
                    AwnOrderClient1.SelectedOrderIndex = i
                    AwnOrderClient1.AbortOrder(AwnCore.AwnResult.Abort, "", "")
                    If Not OrderStarted Is Nothing Then
                        ' Clears the first started-order entry with this order and position,
                        ' whatever station started it.
                        For x = 0 To OrderStarted.Length - 1
                            If OrderStarted(x).Order = ordSend.Reference.Order And _
                                OrderStarted(x).Pos = ordSend.Pos Then
                                OrderStarted(x) = Nothing
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

    
End Class
