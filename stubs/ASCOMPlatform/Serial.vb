' Stand-in for the ASCOM Platform's Serial port. Port N is the device file COM<N> in the folder
' that ASCOM_SERIAL_DIR names, else ~/.ascom/Serial (a pseudo-terminal that socat links there,
' say). It is opened as a file because Mono's SerialPort cannot open a pseudo-terminal, so the
' line speed is only kept; replies are read through poll(2) so that ReceiveTimeout holds.

Namespace ASCOM.Utilities
    Public Enum SerialSpeed
        ps9600 = 9600
    End Enum

    Public Class Serial
        Private device As FileStream

        Public Property Port As Integer
        Public Property Speed As SerialSpeed = SerialSpeed.ps9600
        ''' <summary>Seconds that ReceiveTerminated waits for its terminator.</summary>
        Public Property ReceiveTimeout As Integer = 5

        Public Property Connected As Boolean
            Get
                Return device IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso device Is Nothing Then
                    Dim folder = FolderFromSetting("ASCOM_SERIAL_DIR", "Serial")
                    device = New FileStream(Path.Combine(folder, "COM" & Me.Port), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                ElseIf Not value AndAlso device IsNot Nothing Then
                    device.Dispose()
                    device = Nothing
                End If
            End Set
        End Property

        ''' <summary>Throws away whatever has arrived and not been read.</summary>
        Public Sub ClearBuffers()
            While ByteWaiting(0)
                ReadByte()
            End While
        End Sub

        Public Sub Transmit(ByVal Data As String)
            Dim bytes = Encoding.ASCII.GetBytes(Data)
            device.Write(bytes, 0, bytes.Length)
            device.Flush()
        End Sub

        Public Function ReceiveTerminated(ByVal Terminator As String) As String
            Dim received As New StringBuilder
            Dim deadline = DateTime.UtcNow.AddSeconds(ReceiveTimeout)
            Do Until received.ToString().EndsWith(Terminator)
                Dim remaining = CInt(Math.Max(0, (deadline - DateTime.UtcNow).TotalMilliseconds))
                If Not ByteWaiting(remaining) Then
                    Throw New TimeoutException($"Serial port COM{Me.Port}: no ""{Terminator}"" within {ReceiveTimeout} seconds, received ""{received}""")
                End If
                received.Append(ChrW(ReadByte()))
            Loop
            Return received.ToString()
        End Function

        Private Function ReadByte() As Byte
            Dim one(0) As Byte
            If read(Descriptor(), one, New IntPtr(1)).ToInt64() <> 1 Then Throw New IOException($"Serial port COM{Me.Port} could not be read")
            Return one(0)
        End Function

        ''' <summary>A poll that a signal interrupts (Mono stops threads with them for garbage
        ''' collection) polls again for the time that is left.</summary>
        Private Function ByteWaiting(ByVal milliseconds As Integer) As Boolean
            Dim fd As New PollFd With {.fd = Descriptor(), .events = POLLIN}
            Dim deadline = DateTime.UtcNow.AddMilliseconds(milliseconds)
            Dim ready = poll(fd, 1, milliseconds)
            Do While ready < 0 AndAlso Marshal.GetLastWin32Error() = EINTR
                ready = poll(fd, 1, CInt(Math.Max(0, (deadline - DateTime.UtcNow).TotalMilliseconds)))
            Loop
            Return ready > 0
        End Function

        Private Function Descriptor() As Integer
            If device Is Nothing Then Throw New InvalidOperationException($"Serial port COM{Me.Port} is not connected")
            Return device.SafeFileHandle.DangerousGetHandle().ToInt32()
        End Function

        Private Const POLLIN As Short = 1
        Private Const EINTR As Integer = 4

        <StructLayout(LayoutKind.Sequential)>
        Private Structure PollFd
            Public fd As Integer
            Public events As Short
            Public revents As Short
        End Structure

        <DllImport("libc", SetLastError:=True)>
        Private Shared Function poll(ByRef fds As PollFd, ByVal nfds As UInteger, ByVal timeout As Integer) As Integer
        End Function

        <DllImport("libc")>
        Private Shared Function read(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
        End Function
    End Class
End Namespace
