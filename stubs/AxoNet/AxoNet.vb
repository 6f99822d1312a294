' Stand-in for the AxoNet order-network client (AwnClient/AwnCore), written from the callers in
' ACAsaHost. The dealer system (DMS) is a folder named by <DmsFolder> in the client's config file
' (OK_Services.xml), relative to that file. Each order is one XML file there:
'   <AwnSend><Order/><Pos/><LicensePlate/><AwnOrder><VehicleModel/>...<OrderState/><OrderPlannedStart/></AwnOrder></AwnSend>
' Every AwnOrder property may appear as an element of that name. Answers to StartOrder, AbortOrder
' and FinishOrder are written to <DmsFolder>/Answers as <order>_<pos>.xml, with a copy of the file
' attached to a FinishOrder.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Namespace AwnCore

    Public Enum AwnOrderState
        [New]
        Start
        Finished
        Aborted
    End Enum

    Public Enum AwnResult
        OK
        Abort
        ModifyRefused
    End Enum

    Public Class AwnReference
        Public Property Order As String
        Public Property LicensePlate As String
    End Class

    Public Class AwnTime
        Public Property Time As DateTime
    End Class

    Public Class AwnOrder
        Public Property VehicleManufacturer As String
        Public Property VehicleModel As String
        Public Property VehicleTypeKey As String
        Public Property VehicleKbaNumber1 As String
        Public Property VehicleKbaNumber As String
        Public Property VehicleMileage As String
        Public Property VehicleIdentificationNumber As String
        Public Property OrderState As AwnOrderState
        Public Property CustomerTitle As String
        Public Property CustomerFirstName As String
        Public Property CustomerLastName As String
        Public Property CustomerAddress As String
        Public Property CustomerCity As String
        Public Property CustomerZip As String
        Public Property CustomerTel As String
        Public Property OrderPlannedStart As New AwnTime
    End Class

    Public Class AwnSend
        Public Property Reference As New AwnReference
        Public Property Pos As Integer
        Public Property Data As Object
        Friend SourceFile As String
        Friend Loaded As DateTime

        ''' <summary>Reads one DMS order file.</summary>
        Friend Shared Function Load(file As String) As AwnSend
            Dim doc As New XmlDocument
            doc.Load(file)
            Dim root As XmlElement = doc.DocumentElement
            Dim send As New AwnSend With {.SourceFile = file, .Loaded = IO.File.GetLastWriteTimeUtc(file), .Pos = CInt(Text(root, "Pos", "0"))}
            send.Reference.Order = Text(root, "Order", "")
            send.Reference.LicensePlate = Text(root, "LicensePlate", "")
            Dim order As New AwnOrder
            Dim node As XmlElement = If(root("AwnOrder"), root)
            For Each p In GetType(AwnOrder).GetProperties()
                Dim value As String = Text(node, p.Name, Nothing)
                If value Is Nothing Then Continue For
                If p.PropertyType Is GetType(AwnOrderState) Then
                    order.OrderState = CType([Enum].Parse(GetType(AwnOrderState), value, True), AwnOrderState)
                ElseIf p.PropertyType Is GetType(AwnTime) Then
                    order.OrderPlannedStart.Time = XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)
                Else
                    p.SetValue(order, value, Nothing)
                End If
            Next
            send.Data = order
            Return send
        End Function

        Private Shared Function Text(node As XmlElement, name As String, fallback As String) As String
            Dim child As XmlElement = node(name)
            Return If(child Is Nothing, fallback, child.InnerText)
        End Function
    End Class

End Namespace

Namespace AwnClient

    Public Class AwnInvalidIndexException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class AwnWrongStateException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>Shows the client's orders in a DataGrid: Order, Pos, Plate, State, Description.</summary>
    Public Class AwnOrderDisplayAdapter
        Implements ISupportInitialize

        Public Property ColumnHeaderOrder As String = "Order"
        Public Property ColumnHeaderPos As String = "Pos"
        Public Property ColumnHeaderPlate As String = "Plate"
        Public Property ColumnHeaderState As String = "State"
        Public Property ColumnHeaderDescription As String = "Description"
        Public Property ColumnWidths As Integer()
        Public Property Display As DataGrid
        Public Property Index As Integer
        Public Property OwnDLoc As Object
        Public Property ShowAllOrders As Boolean

        Friend Sub Show(orders As List(Of AwnCore.AwnSend))
            If Display Is Nothing Then Exit Sub
            Dim table As New DataTable("Orders")
            Dim headers() As String = {ColumnHeaderOrder, ColumnHeaderPos, ColumnHeaderPlate, ColumnHeaderState, ColumnHeaderDescription}
            For Each h In headers
                table.Columns.Add(h)
            Next
            For Each s In orders
                Dim o As AwnCore.AwnOrder = CType(s.Data, AwnCore.AwnOrder)
                table.Rows.Add(s.Reference.Order, s.Pos, s.Reference.LicensePlate, o.OrderState.ToString, (o.VehicleManufacturer & " " & o.VehicleModel).Trim)
            Next
            Dim style As New DataGridTableStyle With {.MappingName = table.TableName}
            For i = 0 To headers.Length - 1
                Dim col As New DataGridTextBoxColumn With {.MappingName = headers(i), .HeaderText = headers(i)}
                If ColumnWidths IsNot Nothing AndAlso i < ColumnWidths.Length Then col.Width = ColumnWidths(i)
                style.GridColumnStyles.Add(col)
            Next
            Display.TableStyles.Clear()
            Display.TableStyles.Add(style)
            Display.DataSource = table
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' Loads the DMS orders while Active, watches the DMS folder, and answers start, abort and finish.
    ''' </summary>
    Public Class AwnOrderClient
        Inherits Component
        Implements ISupportInitialize

        Public Event DataChangedEvent(sender As Object, e As EventArgs)

        Public Property ConfigFile As String
        Public Property License As String
        Public Property ListSaveDir As String
        Public Property Filter As Object
        Public Property DeleteOnQuery As Boolean
        Public Property QueryOnStart As Boolean
        Public Property UseMultipleOrders As Boolean
        Public Property DisplayAdapter As AwnOrderDisplayAdapter
        Public Property SynchronizingObject As ISynchronizeInvoke
        Public Property SelectedOrderIndex As Integer = -1
        Public ReadOnly Property OrderList As New List(Of AwnCore.AwnSend)

        Private activeVar As Boolean
        Private dmsFolder As String
        Private WithEvents watcher As FileSystemWatcher

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Active As Boolean
            Get
                Return activeVar
            End Get
            Set(value As Boolean)
                If value = activeVar Then Exit Property
                activeVar = value
                If watcher IsNot Nothing Then watcher.Dispose() : watcher = Nothing
                If Not value Then Exit Property
                Dim config As String = ConfigFile.Replace("\"c, Path.DirectorySeparatorChar)
                Dim doc As New XmlDocument
                doc.Load(config)
                dmsFolder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(config)), doc.DocumentElement("DmsFolder").InnerText)
                Directory.CreateDirectory(dmsFolder)
                watcher = New FileSystemWatcher(dmsFolder, "*.xml") With {.EnableRaisingEvents = True}
                If QueryOnStart Then Reload()
            End Set
        End Property

        Private Sub Watcher_Changed(sender As Object, e As FileSystemEventArgs) Handles watcher.Changed, watcher.Created, watcher.Deleted, watcher.Renamed
            Dim reloadNow As New MethodInvoker(AddressOf Reload)
            If SynchronizingObject IsNot Nothing Then SynchronizingObject.BeginInvoke(reloadNow, Nothing) Else reloadNow()
        End Sub

        ''' <summary>Reads every order file again, keeping the state of orders already known.</summary>
        Private Sub Reload()
            If Not activeVar Then Exit Sub
            Dim known As New Dictionary(Of String, AwnCore.AwnSend)
            For Each s In OrderList
                known(s.SourceFile) = s
            Next
            OrderList.Clear()
            For Each f In Directory.GetFiles(dmsFolder, "*.xml").OrderBy(Function(n) n)
                Try
                    Dim s As AwnCore.AwnSend = AwnCore.AwnSend.Load(f)
                    Dim old As AwnCore.AwnSend = Nothing
                    If known.TryGetValue(f, old) AndAlso File.GetLastWriteTimeUtc(f) <= old.Loaded Then s = old
                    OrderList.Add(s)
                Catch ex As IOException
                Catch ex As XmlException
                End Try
            Next
            Changed()
        End Sub

        Private Sub Changed()
            If DisplayAdapter IsNot Nothing Then DisplayAdapter.Show(OrderList)
            RaiseEvent DataChangedEvent(Me, EventArgs.Empty)
        End Sub

        Private Function Selected(ParamArray allowed As AwnCore.AwnOrderState()) As AwnCore.AwnSend
            If SelectedOrderIndex < 0 OrElse SelectedOrderIndex >= OrderList.Count Then
                Throw New AwnInvalidIndexException("No order at index " & SelectedOrderIndex)
            End If
            Dim s As AwnCore.AwnSend = OrderList(SelectedOrderIndex)
            Dim state As AwnCore.AwnOrderState = CType(s.Data, AwnCore.AwnOrder).OrderState
            If Array.IndexOf(allowed, state) < 0 Then
                Throw New AwnWrongStateException("Order " & s.Reference.Order & "/" & s.Pos & " is " & state.ToString)
            End If
            Return s
        End Function

        Public Sub StartOrder()
            Answer(Selected(AwnCore.AwnOrderState.New, AwnCore.AwnOrderState.Aborted), AwnCore.AwnOrderState.Start, Nothing, "", "")
        End Sub

        Public Sub AbortOrder(result As AwnCore.AwnResult, text As String, file As String)
            Answer(Selected(AwnCore.AwnOrderState.Start), AwnCore.AwnOrderState.Aborted, result, text, file)
        End Sub

        Public Sub FinishOrder(result As AwnCore.AwnResult, text As String, file As String)
            Answer(Selected(AwnCore.AwnOrderState.Start), AwnCore.AwnOrderState.Finished, result, text, file)
        End Sub

        ''' <summary>Changes the order's state and writes the answer into the DMS folder.</summary>
        Private Sub Answer(s As AwnCore.AwnSend, state As AwnCore.AwnOrderState, result As AwnCore.AwnResult?, text As String, file As String)
            CType(s.Data, AwnCore.AwnOrder).OrderState = state
            Dim answers As String = Path.Combine(dmsFolder, "Answers")
            Directory.CreateDirectory(answers)
            Dim attached As String = ""
            If Not String.IsNullOrEmpty(file) Then
                attached = Path.GetFileName(file.Replace("\"c, Path.DirectorySeparatorChar))
                IO.File.Copy(file, Path.Combine(answers, attached), True)
            End If
            Using w As XmlWriter = XmlWriter.Create(Path.Combine(answers, s.Reference.Order & "_" & s.Pos & ".xml"), New XmlWriterSettings With {.Indent = True})
                w.WriteStartElement("AwnAnswer")
                w.WriteElementString("Order", s.Reference.Order)
                w.WriteElementString("Pos", s.Pos.ToString)
                w.WriteElementString("OrderState", state.ToString)
                w.WriteElementString("Result", If(result.HasValue, result.Value.ToString, ""))
                w.WriteElementString("Text", text)
                w.WriteElementString("File", attached)
                w.WriteEndElement()
            End Using
            Changed()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
