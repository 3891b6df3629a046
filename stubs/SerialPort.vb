' Stand-in for System.IO.Ports.SerialPort, compiled into the program where Mono's class cannot serve
' (see README). It holds only the members frmMain uses: it opens the device file named by PortName
' (a serial device or a pseudo-terminal such as stubs/handset-adapter's), reads it on a background
' thread and raises DataReceived, and PinChanged (CtsChanged) when the other end goes away. A
' pseudo-terminal carries no parity or framing errors and no breaks: ErrorReceived and a Break
' PinChanged are declared for frmMain's handlers but never raised.
Namespace Global.System.IO.Ports
    Public Class SerialPort
        Inherits ComponentModel.Component

        Public Event DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Public Event ErrorReceived(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs)
        Public Event PinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs)

        ''' <summary>
        ''' In this stub the line settings from here through RtsEnable are only stored and never
        ''' applied to the device, whereas the .NET class configures the port with them when it
        ''' opens.
        ''' </summary>
        Public Property BaudRate As Integer = 9600
        Public Property DataBits As Integer = 8
        Public Property StopBits As StopBits = StopBits.One
        Public Property Handshake As Handshake = Handshake.None
        Public Property Parity As Parity = Parity.None
        Public Property DtrEnable As Boolean
        Public Property RtsEnable As Boolean
        Public Property Encoding As Text.Encoding = Text.Encoding.ASCII
        Public Property ParityReplace As Byte = 63
        Public Property ReadTimeout As Integer = -1
        Public Property ReceivedBytesThreshold As Integer = 1
        Public Property WriteTimeout As Integer = -1
        Public Property PortName As String = ""

        Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
        Private Const EAGAIN As Integer = 11

        <Runtime.InteropServices.DllImport("libc", EntryPoint:="open", SetLastError:=True)>
        Private Shared Function SysOpen(ByVal path As String, ByVal flags As Integer) As Integer
        End Function
        <Runtime.InteropServices.DllImport("libc", EntryPoint:="read", SetLastError:=True)>
        Private Shared Function SysRead(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
        End Function
        <Runtime.InteropServices.DllImport("libc", EntryPoint:="close")>
        Private Shared Function SysClose(ByVal fd As Integer) As Integer
        End Function

        ' m_oLock guards the handle, the reader and the input buffer; a reader that is no longer
        ' m_thReader (the port was closed, maybe reopened) stops.
        Private ReadOnly m_oLock As New Object
        Private ReadOnly m_qInput As New Collections.Generic.Queue(Of Byte)
        Private m_nHandle As Integer = -1
        Private m_thReader As Threading.Thread
        Private m_bLineUp As Boolean

        Public Sub New(ByVal container As ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return m_nHandle >= 0
            End Get
        End Property

        ' CTS and DSR stand for the other end being there.
        Public ReadOnly Property CtsHolding As Boolean
            Get
                ' While the port is closed this gives False, where the .NET class throws
                ' InvalidOperationException; while open it reports no real pin, only whether the
                ' reader has yet met end of file or an error.
                Return m_bLineUp
            End Get
        End Property

        Public ReadOnly Property DsrHolding As Boolean
            Get
                Return m_bLineUp
            End Get
        End Property

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock m_oLock
                    Return m_qInput.Count
                End SyncLock
            End Get
        End Property

        Public Shared Function GetPortNames() As String()
            Dim names As New Collections.Generic.List(Of String)
            For Each pattern As String In New String() {"ttyS*", "ttyUSB*", "ttyACM*"}
                names.AddRange(Directory.GetFiles("/dev", pattern))
            Next
            Return names.ToArray()
        End Function

        Public Sub Open()
            SyncLock m_oLock
                If IsOpen Then Throw New InvalidOperationException("The port is already open.")
                Dim fd As Integer = SysOpen(PortName, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
                If fd < 0 Then
                    Throw New IOException(String.Format("The port '{0}' cannot be opened (error {1}).",
                            PortName, Runtime.InteropServices.Marshal.GetLastWin32Error()))
                End If
                m_nHandle = fd
                m_bLineUp = True
                m_qInput.Clear()
                m_thReader = New Threading.Thread(AddressOf ReadLoop)
                m_thReader.IsBackground = True
                m_thReader.Start()
            End SyncLock
        End Sub

        Public Sub Close()
            SyncLock m_oLock
                If Not IsOpen Then Return
                SysClose(m_nHandle)
                m_nHandle = -1
                m_thReader = Nothing
                m_bLineUp = False
            End SyncLock
        End Sub

        ''' <summary>
        ''' On a port that is not open this stub still hands out bytes left in the buffer and
        ''' otherwise waits out ReadTimeout, where the .NET class throws InvalidOperationException.
        ''' </summary>
        Public Function ReadByte() As Integer
            SyncLock m_oLock
                Do While m_qInput.Count = 0
                    If Not Threading.Monitor.Wait(m_oLock, ReadTimeout) Then
                        Throw New TimeoutException("No byte arrived within the read time-out.")
                    End If
                Loop
                Return m_qInput.Dequeue()
            End SyncLock
        End Function

        Public Sub DiscardInBuffer()
            SyncLock m_oLock
                m_qInput.Clear()
            End SyncLock
        End Sub

        Private Sub ReadLoop()
            Dim caBuffer(255) As Byte
            Do
                Dim n As Integer
                Dim bIdle As Boolean
                SyncLock m_oLock
                    If m_thReader IsNot Threading.Thread.CurrentThread Then Return
                    n = SysRead(m_nHandle, caBuffer, New IntPtr(caBuffer.Length)).ToInt32()
                    bIdle = n < 0 AndAlso Runtime.InteropServices.Marshal.GetLastWin32Error() = EAGAIN
                    ' End of file or a read error: the other end has gone.
                    If n <= 0 AndAlso Not bIdle Then m_bLineUp = False
                    For i As Integer = 0 To n - 1
                        m_qInput.Enqueue(caBuffer(i))
                    Next
                    If n > 0 Then Threading.Monitor.PulseAll(m_oLock)
                End SyncLock
                If bIdle Then
                    Threading.Thread.Sleep(20)
                ElseIf n <= 0 Then
                    RaiseEvent PinChanged(Me, New SerialPinChangedEventArgs(SerialPinChange.CtsChanged))
                    Return
                ElseIf BytesToRead >= ReceivedBytesThreshold Then
                    RaiseEvent DataReceived(Me, New SerialDataReceivedEventArgs(SerialData.Chars))
                End If
            Loop
        End Sub
    End Class

    Public Class SerialDataReceivedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal eventType As SerialData)
            Me.EventType = eventType
        End Sub
        Public ReadOnly Property EventType As SerialData
    End Class

    Public Class SerialErrorReceivedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal eventType As SerialError)
            Me.EventType = eventType
        End Sub
        Public ReadOnly Property EventType As SerialError
    End Class

    Public Class SerialPinChangedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal eventType As SerialPinChange)
            Me.EventType = eventType
        End Sub
        Public ReadOnly Property EventType As SerialPinChange
    End Class
End Namespace
