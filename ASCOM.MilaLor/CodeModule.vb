Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading
Imports ASCOM.Utilities

''' <summary>
''' All focuser state lives in module-level fields shared by every caller in the process, so one
''' device is driven at a time.
''' </summary>
Module CodeModule
    Public serialPort As New Serial

    Const SERIAL_PORT_SPEED As SerialSpeed = SerialSpeed.ps9600
    ''' <summary>
    ''' The receive timeout is in seconds, while the mutex wait below is in milliseconds.
    ''' </summary>
    Const SERIAL_PORT_RECEIVE_TIMEOUT As Integer = 10      ' Seconds
    Const SERIAL_MUTEX_WAIT_TIMEOUT As Integer = 15000 ' Milliseconds

    Public comPortNumber As Short
    Public focuserIsConnected As Boolean
    Public focuserIsMoving As Boolean
    Public focuserIsAbsolute As Boolean

    Public focuserPosition As Integer
    Public focuserMaximumIncrement As Integer
    Public focuserMaximumValue As Integer
    Public focuserStepSize As Integer
    Public Backlash As Integer
    Public Direction As Integer

    Public temperatureIsAvailable As Boolean
    Public focuserTemperature As Double

    Public connectionIsGood As Boolean

    Public TempKelvin As Integer
    Public TempSlope1 As Integer
    Public TempSlope2 As Integer
    Public TempSlope1Dir As Integer
    Public TempSlope2Dir As Integer
    Public TempSlope1Deadband As Integer
    Public TempSlope2Deadband As Integer
    Public TempPeriod1 As Integer
    Public TempPeriod2 As Integer
    Public TempSlopeSelected As Integer

    Public temperatureCompensationEnabled As Boolean

    Private ReadOnly moveLock As New Object() ' Used to block focuser movement operations from competing with one another

    Friend Sub RegUnregASCOM(ByVal bRegister As Boolean)
        Dim P As Profile
        P = New Profile
        P.DeviceType = "Focuser"
        If bRegister Then
            P.Register(Focuser.driverID, Focuser.driverDescription)
        Else
            P.Unregister(Focuser.driverID)
        End If
        Try

            ' Failures while releasing the COM object are ignored.
            Marshal.ReleaseComObject(P)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Receives the target focuser position and calculates steps to be made and commands to be sent. 
    ''' </summary>
    ''' <param name="newPosition">Target focus position for the focuser</param>
    ''' <remarks>Compares current and new focuser positions and issues the required command
    ''' Starts the appropriate move thread and WaitForMoveToComplete() manages focuser movement to completion
    ''' This also waits for the serial port mutex and releases it when the focuser arrives at the target position</remarks>
    Public Sub MoveFocuser(ByVal newPosition As Integer)
        Dim difference As Integer
        Dim moveCommand As String

        Dim sw As Stopwatch = Stopwatch.StartNew()

        ' Test whether the focuser is not moving and if not issue the move command and wait for the move to complete
        TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, "Waiting for focuser movement lock")
        ' The lock is held only while this method runs. For a background move it is released as
        ' soon as the thread starts, while that thread keeps the serial mutex until DONE arrives.
        SyncLock moveLock
            ' This is set before the position query, so IsMoving already reads True while the
            ' current position is fetched.
            focuserIsMoving = True
            TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, "Got focuser movement lock")

            ' Only carry out a move if the current and requested positions are different
            If focuserIsAbsolute Then
                ' Make sure we are using the proper hardware, not just the last position
                GetCurrentFocuserPosition()
                If Not (newPosition = focuserPosition) Then ' Move the focuser
                    If focuserPosition > newPosition Then
                        ' Move focuser in
                        difference = focuserPosition - newPosition
                        ' For example, position 1000 and target 800 give "CI200". Position 800 and
                        ' target 1000 give "CO200".
                        moveCommand = String.Format("CI{0}", difference)
                    Else
                        ' Move focuser out
                        difference = newPosition - focuserPosition
                        moveCommand = String.Format("CO{0}", difference)
                    End If

                    ' Start moveFocuser on its own thread and allow it to run asynchronously or not based on SynchronousMoves in the configuration
                    ' Small movements are forced to be carried out synchronously because the hand controller
                    ' sometimes returns the DONE response early. This is an easy work-around rather thanh trying to sort out the HC firmware!
                    ' SynchronousMoves parameter now ignored but kept in the codebase in case it is required in future

                    If (Math.Abs(difference) > SYNCHRONOUS_MOVE_LIMIT) And focuserMovesAsynchronously Then
                        TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, $"Initiating asynchronous move with command {moveCommand}")
                        ' A False value makes a second read failure be logged and swallowed
                        ' instead of thrown.
                        isSynchronousMove = False

                        asynchronousMoveThread = Nothing 'Dispose of any previous thread
                        ' WaitForMoveToComplete takes an Object so it can run as a parameterised
                        ' thread start and receive the command string through Start.
                        asynchronousMoveThread = New Thread(AddressOf WaitForMoveToComplete) 'Create a new thread

                        ' A background thread does not keep the process alive if the client exits
                        ' in the middle of a move.
                        asynchronousMoveThread.IsBackground = True 'Set it to a background thread
                        asynchronousMoveThread.Name = "Async" 'Give it a name for debugging

                        ' Pass the move command to the new thread and start it
                        asynchronousMoveThread.Start(moveCommand)
                    Else
                        ' Move is within synchronous threshold
                        TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, $"Initiating synchronous move with command {moveCommand}")
                        ' A True value makes a second read failure in WaitForMoveToComplete be
                        ' thrown back to this caller.
                        isSynchronousMove = True
                        WaitForMoveToComplete(moveCommand)
                    End If
                Else
                    ' No move thread was started, so the Finally in WaitForMoveToComplete will not
                    ' clear this flag. It has to be cleared here.
                    focuserIsMoving = False
                    TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, "Ignoring move to current position because we are already there! IsMoving: " & focuserIsMoving)
                End If
            Else
                ' A relative focuser is not moved, so nothing else clears this flag.
                focuserIsMoving = False
            End If
            sw.Stop()
            TL.LogMessage("MoveFocuser " & Thread.CurrentThread.ManagedThreadId, "  Completed, Elapsed time: " & sw.Elapsed.TotalMilliseconds.ToString("0.0") & "ms")
        End SyncLock
    End Sub

    ''' <summary>
    ''' Issues the focuser movement command and waits for the move to complete, or the mutex wait to time out
    ''' </summary>
    ''' <param name="movementCommand"></param>
    Public Sub WaitForMoveToComplete(ByVal movementCommand As Object) 'Object allows to to be called on a new thread
        Dim response As String
        Dim moveCheck As Boolean
        Dim retryCount As Integer = 0
        Dim swOverall As Stopwatch = Stopwatch.StartNew() 'Initialise and start a stopwatch to time the entire method call

        Try
            Dim command As String = CStr(movementCommand)
            TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, $"Waiting for serial port mutex for command {command}")
            ' The wait is 15000 ms, while each later read can block for up to 10 seconds.
            Dim gotMutex As Boolean = serialPortMutex.WaitOne(SERIAL_MUTEX_WAIT_TIMEOUT)
            If gotMutex Then 'Look for a mutex timeout
                TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Got serial port mutex")
                ' The move command is sent only once. Retries below only read replies again and
                ' never resend the command.
                moveCheck = False ' Reset the move complete flag
                SendCommand(command) ' Issue the move command
                Do While Not moveCheck
                    Try 'Handle thread abort            
                        ' Each read can block for up to the 10 second receive timeout.
                        response = GetResponse()
                        ' Any reply other than DONE is read as a position report: the first
                        ' character is dropped and the rest is parsed as the new position.
                        If response.Contains("DONE") Then
                            moveCheck = True
                            TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Move completed: " & moveCheck)
                        Else
                            ' An empty or non-numeric reply makes Convert throw, and that counts
                            ' as one failed read below.
                            focuserPosition = Convert.ToInt32(Strings.Right(response, Len(response) - 1))
                        End If

                    Catch exThreadAbort As ThreadAbortException
                        TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "The serial port was waiting for a response but its thread has been aborted, most likely by a focuser Halt() command.")
                        TL.LogMessageCrLf("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Thread abort detail: " & exThreadAbort.ToString)
                        ' In the .NET Framework the abort exception is raised again at the end of
                        ' this Catch unless it is reset, but the Finally below still runs, so the
                        ' mutex is released and focuserIsMoving is cleared.
                        moveCheck = True 'Don't retry the move
                    Catch ex As Exception
                        TL.LogMessageCrLf("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Exception: " & ex.ToString)
                        ' This count is never reset, so two failed reads anywhere in one move end
                        ' the wait, whether or not they come one after the other.
                        retryCount += 1
                        If retryCount = WAIT_FOR_FOCUSER_RETRY_COUNT Then
                            ' Second attempt failed so it is time to give up!
                            moveCheck = True 'Give up trying to get the focuser to move
                            ' A synchronous move passes the exception up to the caller. A
                            ' background move logs it, because no caller is waiting to catch it.
                            If isSynchronousMove Then 'Only throw an exception on a synchronous move, this will be returned to the calling client
                                Throw
                            Else
                                TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Swallowing exception and continuing...")
                            End If
                        Else
                            'Have another go!
                        End If
                    End Try
                Loop
                TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Wait completed")
            Else
                TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, $"***** Failed to get mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds, giving up the move")
                ' Only a synchronous move has a caller to catch this; on the background thread it
                ' would end the whole process.
                If isSynchronousMove Then Throw New DriverException($"WaitForFocuser - Brightwater driver on thread {Thread.CurrentThread.ManagedThreadId} could not get the serial mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds.", &H80040500)
            End If

        Finally
            TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Start of Finally block")
            Try
                ' This runs whether or not WaitOne succeeded. When the mutex was not obtained,
                ' ReleaseMutex throws and the exception is only logged.
                serialPortMutex.ReleaseMutex() ' Release the mutex to indicate that the serial port is free for another client
                TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "Released Mutex")
            Catch ex As Exception
                TL.LogMessageCrLf("WaitForFocuserReleaseMutex", "Exception: " & ex.ToString)
            End Try
            swOverall.Stop()
            TL.LogMessage("WaitForFocuser " & Thread.CurrentThread.ManagedThreadId, "  Completed, Elapsed time: " & swOverall.Elapsed.TotalMilliseconds.ToString("0.0") & "ms")
            ' This is cleared only after the mutex has been released, so a reader that sees the
            ' focuser as stopped can take the port straight away.
            focuserIsMoving = False
        End Try
    End Sub

    ''' <summary>
    ''' Connects the hardware, sometimes the first transmission wakes it up and gets lost
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ConnectFocuser()
        TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Start")
        ' Check serial port state and log
        TL.LogMessage("ConnectFocuser", $"Serial port state - Port: {serialPort.Port}, Speed: {serialPort.Speed}, Connected: {serialPort.Connected}, Receive timeout: {serialPort.ReceiveTimeout} seconds")

        ' Only connect if the port is not already conenected
        If Not focuserIsConnected Then
            ' Retrieve the comport number from the profile store
            GetProfile()
            ' Val returns 0 for text that is not a number. CShort throws for values above 32767.
            comPortNumber = CShort(Val(comPortNumberString))
            TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, $"Connecting to serial port: {comPortNumber} at {SERIAL_PORT_SPEED} with receive timeout {SERIAL_PORT_RECEIVE_TIMEOUT}")

            ' Connect the serial port
            If serialPort.Connected Then serialPort.Connected = False

            ' The port settings are applied while the port is disconnected, then the port is
            ' opened with them.
            serialPort.Port = comPortNumber
            serialPort.Speed = SERIAL_PORT_SPEED
            serialPort.ReceiveTimeout = SERIAL_PORT_RECEIVE_TIMEOUT
            serialPort.Connected = True

            TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Serial port connected OK")
        Else
            TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Focuser already connected, no action taken")
        End If

        ' The handshake runs even when already connected. The device data below is loaded only
        ' after an "OK" reply.
        Dim response As String = SendCommandAndReturnResponse("??", False) ' Get the response but don't bypass the command mutex
        If response = "OK" Then
            TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Focuser communicating OK")
            focuserIsConnected = True
            GetAllData()
        Else
            TL.LogMessage("ConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "***** Did not receive OK in response to ?? command, received: " & response)
            focuserIsConnected = False
        End If
    End Sub

    ''' <summary>
    ''' Disconnects the serial port
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisConnectFocuser()
        TL.LogMessage("DisConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Start")
        Try
            If focuserIsConnected Then
                ' The move is halted before the port closes, so the halt command can still be
                ' sent.
                If focuserIsMoving Then AbortMove()
                serialPort.Connected = False ' Disconnect the serial port
                TL.LogMessage("DisConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Serial port disconnected OK")
            Else
                TL.LogMessage("DisConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Focuser is not connected, no action taken")
            End If
        Catch ex As Exception
            TL.LogMessageCrLf("DisConnectFocuser " & Thread.CurrentThread.ManagedThreadId, "Exception: " & ex.ToString)
        Finally
            ' The state flags are cleared even if the disconnect threw.
            focuserIsConnected = False
            focuserIsMoving = False
        End Try
    End Sub

    ' Not sure this method is necessary since it is used only in connect()
    Private Sub GetAllData()
        Dim retries As Integer = 0
        Do
            ' There are up to five attempts. The first runs at once and the rest come after 200 ms
            ' pauses, adding at most 800 ms of sleep.
            If (retries > 0) Then Threading.Thread.Sleep(GETTEMPVAL_RETRY_INTERVAL)
            GetTempVal()
            retries += 1
        Loop Until (retries = GETTEMPVAL_RETRY_COUNT) Or temperatureIsAvailable
        TL.LogMessage("GetAllData", "Number of retries: " & retries & ", Temperature Available: " & temperatureIsAvailable.ToString)
        ' Sensor presence is decided once, from these attempts at connect time.
        temperatureSensorIsPresent = temperatureIsAvailable
        GetCurrentFocuserPosition()
        GetMaxVal()
        GetMaxInc()
        GetStepVal()
        GetFocuserType()
        GetBacklashVal()
        GetDirectionVal()
        GetTempTracking()
    End Sub

    Public Sub SetTempTracking()
        Dim getMutexOK As Boolean
        ' In configuration mode nothing is sent to the device.
        If Not ConfigMode Then
            Try
                ' SendCommand takes no mutex, so it is taken here around the CTN or CTF command.
                ' No reply is read.
                getMutexOK = serialPortMutex.WaitOne(SERIAL_MUTEX_WAIT_TIMEOUT)
                If getMutexOK Then
                    TL.LogMessage("SetTempTracking", "ConfigMode is False, setting temperature tracking mode")
                    If temperatureCompensationEnabled Then
                        TL.LogMessage("SetTempTracking", "TempTrack is True, sending CTN command")
                        SendCommand("CTN")
                    Else
                        TL.LogMessage("SetTempTracking", "TempTrack is False, sending CTF command")
                        SendCommand("CTF")
                    End If
                Else
                    TL.LogMessage("SetTempTracking " & Thread.CurrentThread.ManagedThreadId, $"***** Failed to get mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds, throwing exception")
                    Throw New DriverException($"SetTempTracking - Brightwater driver on thread {Thread.CurrentThread.ManagedThreadId} could not get the serial mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds.", &H80040500)
                End If
            Finally
                TL.LogMessageCrLf("SetTempTracking " & Thread.CurrentThread.ManagedThreadId, "Start of Finally block")
                If getMutexOK Then
                    Try
                        serialPortMutex.ReleaseMutex() ' Release the mutex to indicate that the serial port is free for another client
                        TL.LogMessageCrLf("SetTempTracking " & Thread.CurrentThread.ManagedThreadId, "Released Mutex")
                    Catch ex As Exception
                        TL.LogMessageCrLf("SetTempTrackingReleaseMutex", "Exception: " & ex.ToString)
                    End Try
                Else
                    TL.LogMessageCrLf("SetTempTracking " & Thread.CurrentThread.ManagedThreadId, "Did not get mutex so cannot release it.")
                End If
            End Try
            Threading.Thread.Sleep(50)
        Else
            TL.LogMessage("SetTempTracking", "ConfigMode is True, no changes made")
        End If
    End Sub

    Public Sub GetTempTracking()
        Dim localresponse As String = SendCommandAndReturnResponse("?1", False)
        ' Each value is updated only when the reply echoes the query letter. Otherwise the field
        ' keeps its previous value.
        If Strings.Left(localresponse, 1) = "1" Then TempSlope1 = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?2", False)
        If Strings.Left(localresponse, 1) = "2" Then TempSlope2 = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?a", False)
        If Strings.Left(localresponse, 1) = "a" Then TempSlope1Dir = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?b", False)
        If Strings.Left(localresponse, 1) = "b" Then TempSlope2Dir = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?c", False)
        If Strings.Left(localresponse, 1) = "c" Then TempSlope1Deadband = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?d", False)
        If Strings.Left(localresponse, 1) = "d" Then TempSlope2Deadband = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?e", False)
        If Strings.Left(localresponse, 1) = "e" Then TempPeriod1 = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?f", False)
        If Strings.Left(localresponse, 1) = "f" Then TempPeriod2 = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))

        localresponse = SendCommandAndReturnResponse("?g", False)
        If Strings.Left(localresponse, 1) = "g" Then TempSlopeSelected = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    ''' <summary>
    ''' This version querys the hardare for the current position (?p) and is optimised for asynchronous use
    ''' </summary>
    ''' <param name="bypassMutex"></param>
    ''' <remarks></remarks>
    Public Sub GetCurrentFocuserPosition(ByVal bypassMutex As Boolean)
        Dim value As String
        TL.LogMessage("GetCurrentFocuserPosition " & Thread.CurrentThread.ManagedThreadId, "Querying focuser for current position.")
        ' Pass True only when the serial mutex must not be waited for here.
        value = SendCommandAndReturnResponse("?P", bypassMutex)

        TL.LogMessage("GetCurrentFocuserPosition " & Thread.CurrentThread.ManagedThreadId, $"Focuser response: {value}")
        ' A reply without the P prefix leaves the last known position unchanged.
        If Strings.Left(value, 1) = "P" Then
            TL.LogMessage("GetCurrentFocuserPosition " & Thread.CurrentThread.ManagedThreadId, "Got a valid P response, updating position")
            focuserPosition = Convert.ToInt32(Strings.Right(value, Len(value) - 1))
        Else
            TL.LogMessage("GetCurrentFocuserPosition " & Thread.CurrentThread.ManagedThreadId, "Got a INVALID P response, NOT updating position")
        End If
    End Sub

    ''' <summary>
    ''' This version is the origina GetCurrenFocuserPosition() and calls GetCurrentFocuserPosition(bypassMutex), setting bypassMutex False
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetCurrentFocuserPosition()
        GetCurrentFocuserPosition(False) ' Call the main method with bypassMutex = False
    End Sub

    Public Sub GetMaxVal()
        Dim localresponse As String = SendCommandAndReturnResponse("?V", False)
        If Strings.Left(localresponse, 1) = "V" Then focuserMaximumValue = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    Public Sub GetMaxInc()
        Dim localresponse As String = SendCommandAndReturnResponse("?I", False)
        If Strings.Left(localresponse, 1) = "I" Then focuserMaximumIncrement = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    Public Sub GetStepVal()
        Dim localresponse As String = SendCommandAndReturnResponse("?S", False)
        If Strings.Left(localresponse, 1) = "S" Then focuserStepSize = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    Public Sub GetBacklashVal()
        Dim localresponse As String = SendCommandAndReturnResponse("?B", False)
        If Strings.Left(localresponse, 1) = "B" Then Backlash = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    Public Sub GetDirectionVal()
        Dim localresponse As String = SendCommandAndReturnResponse("?D", False)
        If Strings.Left(localresponse, 1) = "D" Then Direction = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1))
    End Sub

    Public Sub GetFocuserType()
        Dim localresponse As String = SendCommandAndReturnResponse("?A", False)
        If Strings.Left(localresponse, 1) = "A" Then
            ' The focuser counts as absolute only when the reported value is exactly 1.
            If Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1)) = 1 Then
                focuserIsAbsolute = True
            Else
                focuserIsAbsolute = False
            End If
        End If
    End Sub

    Public Sub GetTempVal()
        Dim localresponse As String
        Dim ipart As Integer
        Dim fpart As Integer
        Dim signed As Boolean
        TL.LogMessage("GetTempVal", "Start")
        If Not ConfigMode Then
            TL.LogMessage("GetTempVal", "Configuration mode is False")
            localresponse = SendCommandAndReturnResponse("?T", False)
            If Strings.Left(localresponse, 1) = "T" Then
                ' The reply is "T" followed by either "N/A" or a number.
                If Strings.Mid(localresponse, 2, 3) = "N/A" Then
                    temperatureIsAvailable = False
                Else
                    ' Hardware IS reporting temperature
                    temperatureIsAvailable = True
                    ' The raw value counts half degrees, and values above 255 are treated as
                    ' 16-bit two's complement. For example, "T51" gives 51, so the fraction bit is
                    ' 1 and the whole part is 25, giving 25.5. "T65526" gives 65526 Xor 65535 = 9,
                    ' plus 1 = 10, which is 5.0 and then -5.0.
                    ipart = Convert.ToInt32(Strings.Right(localresponse, Len(localresponse) - 1)) ' Convert the response value to an integer

                    If ipart > 255 Then ' It is a negative value, reverse the twos complement
                        ipart = ipart Xor 65535 ' XOR the value with 65535 to reverse all the bits
                        ipart += 1 ' Increment the value by 1
                        signed = True ' Indicate that the value is negative
                    Else
                        signed = False ' Indicate that the value is positive
                    End If

                    ' The fraction bit must be taken before the shift below discards it.
                    fpart = ipart And 1 ' Extract the temperature decimal fraction value
                    ipart >>= 1 ' Shift the value so that we just have the integer value, the decimal fraction is not thrown away

                    focuserTemperature = ipart 'Start the temperature with the integer value
                    If fpart = 1 Then focuserTemperature += 0.5 ' Add the ,5 component if required
                    If signed Then focuserTemperature *= -1 ' Coerce the value negative if required
                    lastTemperatureValue = focuserTemperature ' Set the system temperature value
                End If
            End If
        Else
            TL.LogMessage("GetTempVal", "Configuration mode is True")
        End If
    End Sub

    Public Sub SetFocuserConfiguration(ByVal remoteset As String)
        Dim localresponse As String
        localresponse = SendCommandAndReturnResponse(remoteset, False)
        ' Any reply other than "OK" flushes the buffers, so leftover bytes do not reach the next
        ' exchange.
        If localresponse = "OK" Then
            connectionIsGood = True
        Else
            connectionIsGood = False
            serialPort.ClearBuffers()
        End If
    End Sub

    Public Sub GetAdjustStepsize()
        GetCurrentFocuserPosition()
        GetMaxVal()
        GetMaxInc()
        GetStepVal()
        GetBacklashVal()
        GetDirectionVal()
    End Sub

    ''' <summary>
    ''' Sends a (standard) command to the focuser
    ''' </summary>
    ''' <param name="command"></param>
    ''' <remarks></remarks>
    Private Sub SendCommand(ByVal command As String)
        ' SendCommand neither takes the serial mutex nor reads a reply, so callers must already
        ' hold the mutex.
        command &= "#"

        TL.LogMessage("SendCommand " & Thread.CurrentThread.ManagedThreadId, command)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' Unread bytes left over from earlier exchanges are discarded so they are not taken as the
        ' reply to this command.
        serialPort.ClearBuffers() ' Clear the serial port buffers to ensure that no stray characters don't throw out the next conversation
        serialPort.Transmit(command)
        sw.Stop()
        TL.LogMessage("SendCommand", "  Completed, Elapsed time: " & sw.Elapsed.TotalMilliseconds.ToString("0.0") & "ms")
    End Sub

    ''' <summary>
    ''' Sends a command and waits for a response
    ''' </summary>
    ''' <param name="Command"></param>
    ''' <param name="bypassMutex">True: Don't check the serial port mutex</param>
    ''' <returns>Command response</returns>
    ''' <remarks></remarks>
    Private Function SendCommandAndReturnResponse(ByVal Command As String, ByVal bypassMutex As Boolean) As String
        Dim retString As String = ""
        Dim sw As Stopwatch
        Dim gotMutex As Boolean
        Try
            sw = Stopwatch.StartNew()
            ' gotMutex stays False when the mutex is bypassed, so the Finally does not release a
            ' mutex this call never took.
            If Not bypassMutex Then gotMutex = serialPortMutex.WaitOne(SERIAL_MUTEX_WAIT_TIMEOUT) ' Wait for the serial port mutex unless we are bypassing it
            If gotMutex Or bypassMutex Then
                Command &= "#" 'Add the command termination character

                TL.LogMessage("SendCommandGetResponse " & Thread.CurrentThread.ManagedThreadId, $"Command: {Command}, Bypass mutex: {bypassMutex}, Elapsed time: {sw.ElapsedMilliseconds}ms")
                serialPort.ClearBuffers() ' Clear the serial port buffers to ensure that no stray characters don't throw out the next conversation
                serialPort.Transmit(Command) ' Send the command
                ' This blocks until "#" arrives or the receive timeout (10 seconds) expires.
                retString = serialPort.ReceiveTerminated("#") ' Get the response
                sw.Stop()
                TL.LogMessage("SendCommandGetResponse " & Thread.CurrentThread.ManagedThreadId, "  Response: " & retString & ", Elapsed time: " & sw.Elapsed.TotalMilliseconds.ToString("0.0") & "ms")
                ' For example, "P1234#" becomes "P1234".
                retString = retString.TrimEnd("#".ToCharArray) ' Remove the termination character from the returned stringretString
            Else
                TL.LogMessage("SendCommandGetResponse " & Thread.CurrentThread.ManagedThreadId, $"***** Failed to get mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds, throwing exception")
                Throw New DriverException($"SendCommandGetResponse {Command} - Brightwater driver on thread {Thread.CurrentThread.ManagedThreadId} could not get the serial mutex within {SERIAL_MUTEX_WAIT_TIMEOUT} seconds.", &H80040500)
            End If
        Finally
            TL.LogMessageCrLf("SendCommand " & Thread.CurrentThread.ManagedThreadId, "Start of Finally block")
            If gotMutex Then
                Try
                    serialPortMutex.ReleaseMutex() ' Release the mutex to indicate that the serial port is free for another client
                    TL.LogMessageCrLf("SendCommand " & Thread.CurrentThread.ManagedThreadId, "Released Mutex")
                Catch ex As Exception
                    TL.LogMessageCrLf("SendCommandReleaseMutex", "Exception: " & ex.ToString)
                End Try
            Else
                TL.LogMessageCrLf("SendCommand " & Thread.CurrentThread.ManagedThreadId, "Did not get mutex so cannot release it.")
            End If
        End Try

        Return retString
    End Function

    ''' <summary>
    ''' Receives serial port movement feedback others
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetResponse() As String
        Dim response As String
        TL.LogMessage("GetResponse " & Thread.CurrentThread.ManagedThreadId, "Waiting for response...")
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' No mutex is taken here. The only caller, WaitForMoveToComplete, already holds it.
        response = serialPort.ReceiveTerminated("#") ' read response
        sw.Stop()
        TL.LogMessage("GetResponse " & Thread.CurrentThread.ManagedThreadId, $"  Response: {response},  Elapsed time: {sw.Elapsed.TotalMilliseconds.ToString("0.0")}ms")
        response = response.TrimEnd("#".ToCharArray) 'Strip termination character and return as required
        Return response
    End Function

    ''' <summary>
    ''' Issues the HALT command to tell the focuser to halt movement. 
    ''' </summary>
    ''' <remarks>Monitor Thread.ThreadState and wait for the move thread to return before releasing the serial mutex (hence the HALT command),
    ''' moveFocuser returns the serial port mutex on completion of a successful move and AbortMove() returns the serial mutex and resets the state variables after receiving the "DONE" response</remarks>
    Public Sub AbortMove()
        ' Abort the move thread if it has not already completed due to the parameter change 
        If focuserIsMoving Then
            If isSynchronousMove Then
                TL.LogMessage("AbortMove " & Thread.CurrentThread.ManagedThreadId, "Aborting synchronous focuser move")
            Else
                TL.LogMessage("AbortMove " & Thread.CurrentThread.ManagedThreadId, "Aborting asynchronous focuser move")
                ' Abort raises ThreadAbortException in the move thread. That thread's Finally then
                ' releases the serial mutex and clears the moving flag.
                asynchronousMoveThread.Abort()
            End If
        Else
            TL.LogMessage("AbortMove " & Thread.CurrentThread.ManagedThreadId, "Focuser not moving")
        End If

        ' The halt goes out without the serial mutex, because SendCommand never takes it, so it
        ' can reach the device while a move thread still holds the mutex.
        serialPort.ClearBuffers()
        SendCommand("CH") 'Command the focuser to stop
        ' This pause gives the device time to settle after the halt before the position is read
        ' back.
        Thread.Sleep(100) ' Pause to allow any characters to arrive at the serial port
        focuserIsMoving = False
        ' This query waits for the serial mutex, so it runs only after an aborted move thread has
        ' released it.
        GetCurrentFocuserPosition() 'Make sure that we update the focuser position
    End Sub

End Module
