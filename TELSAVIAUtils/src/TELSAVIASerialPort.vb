Imports System.ComponentModel
Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

''' <summary>
''' SerialPort that holds on to its BaseStream while open and releases it in Dispose.
''' </summary>
Public NotInheritable Class TELSAVIASerialPort
    Inherits SerialPort

    Private _SerialStream As Stream
    Private _disposedValue As Boolean
    Private _openCount As Integer

    ''' <summary>
    ''' Raised from a background thread while the port is open and data is waiting, since Mono
    ''' never raises SerialPort.DataReceived itself.
    ''' </summary>
    Public Shadows Event DataReceived As SerialDataReceivedEventHandler

    ''' <summary>
    ''' Raised, as a change of the carrier detect line, when the device behind the open port is gone.
    ''' </summary>
    Public Shadows Event PinChanged As SerialPinChangedEventHandler

    Public Sub New(container As IContainer)
        MyBase.New(container)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(portName As String, baudRate As Integer)
        MyBase.New(portName, baudRate)
    End Sub

    Public Sub New(portName As String, baudRate As Integer, parity As Parity)
        MyBase.New(portName, baudRate, parity)
    End Sub

    Public Sub New(portName As String, baudRate As Integer, parity As Parity, dataBits As Integer)
        MyBase.New(portName, baudRate, parity, dataBits)
    End Sub

    Public Sub New(portName As String, baudRate As Integer, parity As Parity, dataBits As Integer, stopBits As StopBits)
        MyBase.New(portName, baudRate, parity, dataBits, stopBits)
    End Sub

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Shared Shadows Function GetPortNames() As String()
        Return SerialPort.GetPortNames
    End Function

    ''' <summary>
    ''' This hides the base Open instead of overriding it, so calls through a SerialPort reference
    ''' skip the stream capture below.
    ''' </summary>
    Public Overloads Sub Open()
        MyBase.Open()
        _SerialStream = BaseStream
        ' Keeps the stream's finalizer from running while it is held; Dispose re-registers it.
        GC.SuppressFinalize(_SerialStream)
        _openCount += 1
        Dim watcher As New Thread(AddressOf WatchForData) With {.IsBackground = True}
        watcher.Start(_openCount)
    End Sub

    ''' <summary>
    ''' Ends when the port closes or is opened again, which starts a watcher of its own.
    ''' </summary>
    Private Sub WatchForData(openCount As Object)
        Try
            While IsOpen AndAlso CInt(openCount) = _openCount
                If BytesToRead > 0 Then RaiseEvent DataReceived(Me, CType(NewEventArgs(GetType(SerialDataReceivedEventArgs), SerialData.Chars), SerialDataReceivedEventArgs))
                Thread.Sleep(10)
            End While
        Catch ex As IOException
            RaiseEvent PinChanged(Me, CType(NewEventArgs(GetType(SerialPinChangedEventArgs), SerialPinChange.CDChanged), SerialPinChangedEventArgs))
        Catch ex As InvalidOperationException
            ' The port closed between the check and the read.
        End Try
    End Sub

    ''' <summary>
    ''' The constructors of the serial port's event arguments are not public.
    ''' </summary>
    Private Shared Function NewEventArgs(type As Type, value As Object) As Object
        Return Activator.CreateInstance(type, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {value}, Nothing)
    End Function

    ''' <summary>
    ''' Each step has its own Try so one failure never stops the later cleanup. Repeat calls do
    ''' nothing.
    ''' </summary>
    Public Overloads Sub Dispose()
        If _disposedValue = False Then

            'do no call virtual method
            Try
                Close()
            Catch ex As Exception
            End Try

            'clean managed resources
            Try
                MyBase.Dispose()
            Catch ex As Exception
            End Try

            'clean unmanaged resources
            Try
                ' Acts on the stream captured at Open, even after the base dispose.
                If _SerialStream IsNot Nothing Then
                    _SerialStream.Close()
                End If
            Catch ex As Exception
            End Try

            Try
                If _SerialStream IsNot Nothing Then
                    _SerialStream.Dispose()
                End If
            Catch ex As Exception
            End Try

            Try
                If _SerialStream IsNot Nothing Then
                    ' Restores the finalizer suppressed in Open.
                    GC.ReRegisterForFinalize(_SerialStream)
                End If
            Catch ex As Exception
            End Try

            _disposedValue = True
        End If
    End Sub

End Class
