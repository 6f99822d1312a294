' Collects the machine's serial ports into a list of w32SerialPort items, each a name and a
' description, by one of three methods chosen in the TTSerialPortList constructor. Framework and
' registry modes fill the list synchronously inside ReadSerialPortList. WMI mode starts a
' BackgroundWorker: its DoWork fills and sorts the list, and its completion handler sets
' SerialPortLoadCompleted. Sorting relies on w32SerialPort.CompareTo, which orders ports by the
' number after the first three characters of the name.
Imports System
Imports Microsoft.Win32
Imports System.Text
Imports System.Management
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace ObroLor

    Public Class w32SerialPort
        Implements IComparable

        Public Property Description() As String
            Get
                Return m_SerialPortDescription
            End Get
            Set(ByVal value As String)
                m_SerialPortDescription = value
            End Set
        End Property
        Private m_SerialPortDescription As String

        Public Property Name() As String
            Get
                Return m_SerialPortName
            End Get
            Set(ByVal value As String)
                m_SerialPortName = value
            End Set
        End Property
        Private m_SerialPortName As String

        Public Function CompareTo(ByVal obj As Object) As Integer _
        Implements System.IComparable.CompareTo
            If TypeOf obj Is w32SerialPort Then
                Dim _w32SerialPort2 As w32SerialPort = _
                CType(obj, w32SerialPort)

                Dim comPort, comPort2 As Integer

                ' Everything after the first three characters must parse as an integer, so "COM10"
                ' sorts after "COM2" (10 > 2); a name shorter than three characters, or with
                ' non-digits there, throws during Sort.
                comPort = System.Convert.ToInt32(Me.m_SerialPortName.Substring(3))
                comPort2 = System.Convert.ToInt32(_w32SerialPort2.m_SerialPortName.Substring(3))

                Return comPort.CompareTo(comPort2)
            End If
            ' Any other object, including Nothing, compares as equal.
            Return 0
        End Function
    End Class

    Public Class TTSerialPortList

#Region "Member"

        Private SerialPorts As ManagementObjectSearcher

        ''' <summary>
        ''' This list is never cleared, so each call to ReadSerialPortList appends to what earlier
        ''' calls found.
        ''' </summary>
        Private iSerialPorts As List(Of w32SerialPort) = _
        New List(Of w32SerialPort)

        ''' <summary>
        ''' Set only by the worker's completion handler, so it stays False in framework and registry
        ''' modes even after the list is filled.
        ''' </summary>
        Private isSerialPortLoadCompleted As Boolean

        Private WithEvents bkWorker As New BackgroundWorker

        Private p_SerialPortType As SERIALPORT_TYPE

#End Region

#Region "Proprietà"

        Public ReadOnly Property SerialPortLoadCompleted() As Boolean
            Get
                Return Me.isSerialPortLoadCompleted
            End Get
        End Property

        Public ReadOnly Property SerialPortEnum() As List(Of w32SerialPort)
            Get
                ' Returns the live list; in WMI mode it may still be growing on the worker thread
                ' if read before SerialPortLoadCompleted is True.
                Return iSerialPorts
            End Get
        End Property

#End Region

#Region "Metodi"

        Public Sub New(ByVal SerialPortOpenType As SERIALPORT_TYPE)
            Me.p_SerialPortType = SerialPortOpenType
            Me.isSerialPortLoadCompleted = False
        End Sub


        Public Sub ReadSerialPortList()
            Select Case Me.p_SerialPortType
                Case SERIALPORT_TYPE.FRAMEWORK
                    'Metodo classico di Microsoft utilizzando
                    'l'oggetto di FrameWork

                    For Each sp As String In My.Computer.Ports.SerialPortNames
                        Dim sFoundPort As New w32SerialPort
                        sFoundPort.Name = sp.ToString
                        sFoundPort.Description = sFoundPort.Name
                        iSerialPorts.Add(sFoundPort)
                    Next

                Case SERIALPORT_TYPE.REGISTRY 'Registro di Sistema
                    'Metodo Legacy con lettura dei valori dagli hive 
                    'del Registro di Sistema

                    Dim currentControl As Integer

                    ' --- This gets the actual com ports
                    Dim serialCommKey As RegistryKey = _
                    Registry.LocalMachine.OpenSubKey( _
                    "HARDWARE\\DEVICEMAP\\SERIALCOMM\\", False)

                    Dim actualCOMPorts() As String = New String() {}
                    If serialCommKey IsNot Nothing Then
                        ' A missing key leaves the array empty, so the loop below does nothing and
                        ' no port is added.
                        actualCOMPorts = serialCommKey.GetValueNames()
                    End If

                    ' --- Cycle through each port
                    For currentControl = 0 To actualCOMPorts.Length - 1

                        Dim w32_comPort As New w32SerialPort

                        Dim displayCom1() As Char = _
                        serialCommKey.GetValue( _
                        actualCOMPorts(currentControl)).ToString.ToCharArray

                        ' Cuts the value data at the first non-digit from index 3 on, e.g. "COM4x"
                        ' becomes "COM4", leaving a name whose tail CompareTo can parse.
                        For i As Integer = 3 To displayCom1.Length - 1
                            If (Char.IsDigit(displayCom1(i)) = False) Then
                                System.Array.Resize(displayCom1, i)
                                Exit For
                            End If
                        Next

                        w32_comPort.Name = Convert.ToString _
                        (New String(displayCom1))

                        w32_comPort.Description = w32_comPort.Name

                        iSerialPorts.Add(w32_comPort)
                    Next

                    If serialCommKey IsNot Nothing Then
                        serialCommKey.Close()
                    End If

                ' Returns at once; the ports arrive later on the worker thread. BackgroundWorker
                ' throws InvalidOperationException if this runs again while the worker is still
                ' busy.
                Case SERIALPORT_TYPE.WMI
                    'Metodo asincrono con WMI ed il Windows Management Console

                    Me.bkWorker.RunWorkerAsync()
            End Select
        End Sub

        Private Sub bkWorker_DoWork(ByVal sender As Object, _
        ByVal e As DoWorkEventArgs) Handles bkWorker.DoWork
            Select Case Me.p_SerialPortType
                Case SERIALPORT_TYPE.WMI
                    'Metodo asincrono con WMI ed il Windows Management Console
                    Me.SerialPorts = New ManagementObjectSearcher _
                    ("SELECT DeviceID, Caption From Win32_SerialPort")

                    Dim managementObject As ManagementObject
                    For Each managementObject In Me.SerialPorts.Get()

                        ' --- This declares a w32 com port object.
                        Dim w32_comPort As New w32SerialPort

                        ' --- Add the COM port to the final array list.
                        w32_comPort.Name = CStr(managementObject("DeviceID"))

                        ' --- Add the COM port Description in case we want to use it later...
                        w32_comPort.Description = _
                        CStr(managementObject("Caption"))

                        Me.iSerialPorts.Add(w32_comPort)
                    Next
            End Select

            ' Only the WMI path reaches this sort; the synchronous modes keep the order their
            ' source gave.
            Me.iSerialPorts.Sort()
        End Sub

        Private Sub bkWorker_RunWorkerCompleted(ByVal sender As Object _
        , ByVal e As RunWorkerCompletedEventArgs) _
        Handles bkWorker.RunWorkerCompleted
            ' BackgroundWorker raises this even when DoWork ended with an exception, so True means
            ' the worker finished, not that ports were found.
            Me.isSerialPortLoadCompleted = True
        End Sub

#End Region

#Region "Enum"

        Public Enum SERIALPORT_TYPE As Integer
            FRAMEWORK = 0
            REGISTRY = 1
            WMI = 2
        End Enum

#End Region

    End Class

End Namespace
