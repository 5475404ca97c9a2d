Imports System.Threading
Imports ASCOM.Utilities

Module CommonModule
    Public comPortNumberString As String ' The COM port number as a string e.g. 1
    Public strAppPath As String 'Hold the application path as we will use this quite often
    Public ConfigMode As Boolean ' Used to indicate whether the Setup dialog has been clicked.

    'constants that hold the profile strings
    Const COM_PORT_1 As String = "COM Port 1"
    Const COM_PORT_1_DEFAULT As String = "1"
    Const TRACE_ENABLED As String = "Trace Enabled"
    Const TRACE_ENABLED_DEFAULT As String = "False"
    Const ASYNCHRONOUS_MOVES As String = "Asynchronous Moves"
    Const ASYNCHRONOUS_MOVES_DEFAULT As String = "True"

    Friend Const SYNCHRONOUS_MOVE_LIMIT As Integer = 130 ' Size limit to be enforced on moves for synchronous operation
    Friend Const ASYNCHRONOUS_MOVE_DELAY As Integer = 200 ' Milliseconds between checks for a move to complete

    ''' <summary>
    ''' Total attempts are one more than this count, so 2 gives 3 tries.
    ''' </summary>
    Friend Const WAIT_FOR_FOCUSER_RETRY_COUNT As Integer = 2 ' Extra lives over and above first attempt
    ''' <summary>
    ''' Six attempts with GETTEMPVAL_RETRY_INTERVAL between them wait about 5 x 200 = 1000 ms in
    ''' all.
    ''' </summary>
    Friend Const GETTEMPVAL_RETRY_COUNT As Integer = 5 ' Extra lives over and above first attempt
    Friend Const GETTEMPVAL_RETRY_INTERVAL As Integer = 200 ' Milliseconds between attempts to get the temperature value

    Friend TL As TraceLogger
    Friend TLEnabled As Boolean ' Trace enabled flag
    ''' <summary>
    ''' NaN means no temperature has been read yet.
    ''' </summary>
    Friend lastTemperatureValue As Double = Double.NaN ' Variable to hold last temperature value - used where multiple instances need to see the same value
    Friend temperatureSensorIsPresent As Boolean = False ' Check for the presence of a temperature sensor
    Friend focuserMovesAsynchronously As Boolean ' Determines whether focuser moves are synchronous or asynchronous
    Friend asynchronousMoveThread As Thread ' Thread to support asynchronous moves
    Friend isSynchronousMove As Boolean ' Flag to indicate whether the current move is a synchronous move
    Friend serialPortMutex As Mutex ' Mutex used to prevent multiple serial port accesses at the same time as these are not supported by the device


    Public Sub GetProfile()
        Dim F As New Profile

        ' DeviceType must be set before any GetValue call so the values are read from the Focuser
        ' device type.
        F.DeviceType = "Focuser"
        comPortNumberString = F.GetValue(Focuser.driverID, COM_PORT_1, "", COM_PORT_1_DEFAULT)
        ' Boolean.Parse accepts only "True" or "False" (any case). WriteProfile stores
        ' Boolean.ToString output, which is exactly one of these, so saved flags read back.
        TLEnabled = Boolean.Parse(F.GetValue(Focuser.driverID, TRACE_ENABLED, "", TRACE_ENABLED_DEFAULT))
        focuserMovesAsynchronously = Boolean.Parse(F.GetValue(Focuser.driverID, ASYNCHRONOUS_MOVES, "", ASYNCHRONOUS_MOVES_DEFAULT))
        F.Dispose()
    End Sub

    Public Sub WriteProfile()
        Dim F As New Profile

        F.DeviceType = "Focuser"
        F.WriteValue(Focuser.driverID, COM_PORT_1, comPortNumberString)
        F.WriteValue(Focuser.driverID, TRACE_ENABLED, TLEnabled.ToString())
        F.WriteValue(Focuser.driverID, ASYNCHRONOUS_MOVES, focuserMovesAsynchronously.ToString())
        F.Dispose()
    End Sub
End Module
