Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

Imports ASCOM
Imports ASCOM.DeviceInterface
Imports ASCOM.Utilities

''' <summary>
''' ASCOM Focuser driver for EltaFen V2 Focuser 2 Focuser
''' The ASCOM.DorreVel.Focuser class implements the ASCOM Device interface and its
''' ASCOM.DeviceInterface.Focuser interface.
''' </summary>
<Guid("6712887B-A217-4470-9AAE-84F85D3D9FF9")>
<ClassInterface(ClassInterfaceType.None)>
Public Class Focuser
	Implements IFocuserV2

#Region "Driver ID And Descriptive String"
	''' <summary>
	''' Driver ID and descriptive string that shows in the Chooser
	''' </summary>
	''' <remarks></remarks>
	Friend Shared driverID As String = GetType(Focuser).FullName
	''' <summary>
	''' Driver Description that displays in the ASCOM Chooser
	''' </summary>
	Friend Shared driverDescription As String = "EltaFen V2 Focuser 2"
#End Region

#Region "Public interface that isn't part of the V2 Focuser specification"
#Region "New and Dispose"
	''' <summary>Initializes a new instance of the driver</summary>
	''' <remarks>Must be public for COM registration.</remarks>
	Public Sub New()
		Try
			' Read the user selected configuration from the Profile store
			GetProfile()

			' Initalise the trace logger and record configuration data to assist diagnostics should that be required
			TL = New TraceLogger("", "WelteZo2")
			' TLEnabled is applied only after GetProfile has run, and before the first message is
			' logged.
			TL.Enabled = TLEnabled
			ConfigMode = False
			' The thread ID is appended to each log identifier so that calls arriving on different
			' threads can be told apart in the log.
			TL.LogMessage("New " & Thread.CurrentThread.ManagedThreadId, "Driver Version: " & Assembly.GetExecutingAssembly.GetName.Version.ToString)		 ' Log the driver version
			TL.LogMessage("New " & Thread.CurrentThread.ManagedThreadId, "Profile values: " & "ComPort: " & comPortNumberString & ", Asynchronous Moves: " & focuserMovesAsynchronously) ' Log the configuration values
			serialPortMutex = New System.Threading.Mutex	' Define a mutual exclusion zone to prevent calls from different threads running together
			TL.LogMessage("New " & Thread.CurrentThread.ManagedThreadId, "Completed OK")
		Catch ex As Exception
			TL.LogMessage("New " & Thread.CurrentThread.ManagedThreadId, "Exception: " & ex.ToString())
		End Try

	End Sub

	''' <summary>
	''' Register this driver with the ASCOM Chooser when called by the Platform setup program
	''' </summary>
	''' <param name="T">Type of this class</param>
	''' <remarks>Must be public for COM registration.  The COM Registration process
	''' may not call the "New" constructor with no parameters, so this
	''' "chooser registration" must be independent of any instance initialisation.</remarks>
	<ComRegisterFunction()>
	Public Shared Sub RegisterASCOM(ByVal T As Type)
		' This is Shared and runs without an instance, so it must not rely on anything the
		' constructor sets up.
		RegUnregASCOM(True)	' Register the driver with the ASCOM Chooser
	End Sub

	''' <summary>
	''' Un-register this driver with the ASCOM Chooser when called by the Platform setup program
	''' </summary>
	''' <param name="T">Type of this class</param>
	<ComUnregisterFunction()>
	Public Shared Sub UnregisterASCOM(ByVal T As Type)
		RegUnregASCOM(False)	' Un-register the driver with the ASCOM Chooser
	End Sub

	''' <summary>
	''' Release resources at disposal of the class instance
	''' </summary>
	Public Sub Dispose() Implements IFocuserV2.Dispose
		' The empty Catch means a second Dispose call is absorbed once TL is already Nothing.
		Try
			TL.Dispose()	' Dispose of the TraceLogger instance
			TL = Nothing
		Catch
		End Try

	End Sub

#End Region
#End Region

#Region "IFocuser Implementation"
	''' <summary>Return the list of supported actions from the drive</summary>
	''' <remarks>
	''' Must be implemented because the <c>ActionNotImplementedException</c> triggers an additional call to <c>Action</c>
	''' with the function name as the supplied parameter.
	''' </remarks>
	Public Function Action(ByVal ActionName As String, ByVal ActionParameters As String) As String Implements IFocuserV2.Action
		' Every action name throws, which is consistent with SupportedActions returning an empty
		' list. Nothing is logged for this call.
		Throw New ASCOM.ActionNotImplementedException("Action " & ActionName & " is not supported by this driver")
	End Function

	''' <summary>Not implemented in this driver.</summary>
	Public Sub CommandBlind(ByVal Command As String, Optional Raw As Boolean = False) Implements IFocuserV2.CommandBlind
		TL.LogMessage("CommandBlind " & Thread.CurrentThread.ManagedThreadId, "Throwing ASCOM.MethodNotImplementedException")
		' Command and Raw are not examined, and this always throws.
		Throw New MethodNotImplementedException("CommandBlind")
	End Sub

	''' <summary>Not implemented in this driver.</summary>
	Public Function CommandBool(ByVal Command As String, Optional Raw As Boolean = False) As Boolean Implements IFocuserV2.CommandBool
		TL.LogMessage("CommandBlind " & Thread.CurrentThread.ManagedThreadId, "Throwing ASCOM.MethodNotImplementedException")
		Throw New MethodNotImplementedException("CommandBool")
	End Function

	''' <summary>Not implemented in this driver.</summary>
	Public Function CommandString(ByVal Command As String, Optional Raw As Boolean = False) As String Implements IFocuserV2.CommandString
		TL.LogMessage("CommandBlind " & Thread.CurrentThread.ManagedThreadId, "Throwing ASCOM.MethodNotImplementedException")
		Throw New MethodNotImplementedException("CommandString")
	End Function

	''' <summary>Set True to connect to the device hardware. Set False to disconnect from the device hardware.</summary>
	''' <value>Connected state</value>
	Public Property Connected() As Boolean Implements IFocuserV2.Connected
		Get
			TL.LogMessage("Connected Get " & Thread.CurrentThread.ManagedThreadId, focuserIsConnected.ToString())
			Return focuserIsConnected
		End Get
		Set(ByVal value As Boolean)
			TL.LogMessage("Connected Set " & Thread.CurrentThread.ManagedThreadId, value.ToString())
			' Connect and disconnect run only on a real state change. Repeating the current value
			' is logged and otherwise ignored.
			If value Then
				If Not focuserIsConnected Then
					TL.LogMessage("Connected Set " & Thread.CurrentThread.ManagedThreadId, "Focuser not connected, attempting to connect...")
					ConnectFocuser()
				Else
					TL.LogMessage("Connected Set " & Thread.CurrentThread.ManagedThreadId, "Focuser already connected, no action taken")
				End If
			Else
				If focuserIsConnected Then
					TL.LogMessage("Connected Set " & Thread.CurrentThread.ManagedThreadId, "Focuser is connected, attempting to disconnect...")
					DisConnectFocuser()
				Else
					TL.LogMessage("Connected Set " & Thread.CurrentThread.ManagedThreadId, "Focuser already disconnected, no action taken")
				End If
			End If
		End Set
	End Property

	''' <summary>Returns a description of the device, such as manufacturer and model number. Any ASCII characters may be used.</summary>
	''' <value>The description is "EltaFen Focuser 2".</value>
	Public ReadOnly Property Description() As String Implements IFocuserV2.Description
		Get
			' Description and Name return the same text.
			Dim focuserDescription As String = "EltaFen Focuser 2"
			TL.LogMessage("Description Get " & Thread.CurrentThread.ManagedThreadId, focuserDescription)
			Return focuserDescription
		End Get
	End Property

	''' <summary>Descriptive and version information about this ASCOM driver.</summary>
	''' <value>The descriptive string is "EltaFen Driver2 Version" followed by the driver version.</value>
	Public ReadOnly Property DriverInfo() As String Implements IFocuserV2.DriverInfo
		Get
			Dim driverInfoString As String = "EltaFen Driver2 Version " & Assembly.GetExecutingAssembly.GetName.Version.ToString()
			TL.LogMessage("DriverInfo Get " & Thread.CurrentThread.ManagedThreadId, driverInfoString)
			Return driverInfoString
		End Get
	End Property

	''' <summary>A string containing only the major and minor version of the driver formatted as 'm.n' where
	''' m is the major version and n is the minor version.</summary>
	''' <value>String containing the major and minor version of the driver formatted as 'm.n'.</value>
	Public ReadOnly Property DriverVersion() As String Implements IFocuserV2.DriverVersion
		Get
			' Get the driver version, build number and revision number
			Dim driverVersionInfo As Version = Assembly.GetExecutingAssembly.GetName.Version

			Dim driverVersionString As String = driverVersionInfo.Major & "." & driverVersionInfo.Minor

			TL.LogMessage("DriverVersion Get " & Thread.CurrentThread.ManagedThreadId, driverVersionString)
			Return driverVersionString
		End Get
	End Property

	''' <summary>The interface version number that this device supports. Should return 2 for this interface version.</summary>
	''' <value>2</value>
	Public ReadOnly Property InterfaceVersion() As Short Implements IFocuserV2.InterfaceVersion
		Get
			' 2S is a Short literal, matching the interface version of IFocuserV2.
			Dim interfaceVersionNumber As Short = 2S
			TL.LogMessage("InterfaceVersion Get " & Thread.CurrentThread.ManagedThreadId, interfaceVersionNumber.ToString())
			Return interfaceVersionNumber
		End Get
	End Property

	''' <summary>The short name of the driver, for display purposes</summary>
	''' <value>The name is "EltaFen Focuser 2".</value>
	Public ReadOnly Property Name() As String Implements IFocuserV2.Name
		Get
			Dim focuserName As String = "EltaFen Focuser 2"
			TL.LogMessage("Name Get " & Thread.CurrentThread.ManagedThreadId, focuserName)
			Return focuserName
		End Get
	End Property

	''' <summary>Returns the list of custom action names supported by this driver.</summary>
	''' <value>An <c>ArrayList</c> of strings (SafeArray collection) containing the names of supported actions.</value>
	Public ReadOnly Property SupportedActions() As ArrayList Implements IFocuserV2.SupportedActions
		Get
			' The list is always empty, so the count logs 0 and the loop logs nothing.
			Dim actions As ArrayList = New ArrayList()	' Create an empty array list
			' No code required here because this driver does not support any Actions

			TL.LogMessage("SupportedActions Get " & Thread.CurrentThread.ManagedThreadId, "Number of SupportedActions: " & actions.Count)
			For Each actionName As String In actions
				TL.LogMessage("SupportedActions Get " & Thread.CurrentThread.ManagedThreadId, "Action: " & actionName)
			Next
			Return actions
		End Get
	End Property
#End Region

#Region "IFocuser Implementation"
	''' <summary>True if the focuser is capable of absolute position; False if it is only capable of relative moves.</summary>
	''' <value>Shows whether it is an Absolute Focuser.</value>
	Public ReadOnly Property Absolute() As Boolean Implements IFocuserV2.Absolute
		Get
			TL.LogMessage("Absolute Get " & Thread.CurrentThread.ManagedThreadId, focuserIsAbsolute.ToString())
			Return focuserIsAbsolute
		End Get
	End Property

	''' <summary>Immediately stop any focuser motion due to a previous Move method call.</summary>
	Public Sub Halt() Implements IFocuserV2.Halt
		TL.LogMessage("Halt " & Thread.CurrentThread.ManagedThreadId, "Focuser move halting")
		AbortMove()
		TL.LogMessage("Halt " & Thread.CurrentThread.ManagedThreadId, "Focuser move halted")
	End Sub

	''' <summary>True if the focuser is currently moving to a new position. False if the focuser is stationary.</summary>
	''' <value>Shows whether the focuser is currently moving to a new position or not</value>
	Public ReadOnly Property IsMoving() As Boolean Implements IFocuserV2.IsMoving
		Get
			TL.LogMessage("IsMoving Get " & Thread.CurrentThread.ManagedThreadId, focuserIsMoving.ToString())
			Return focuserIsMoving
		End Get
	End Property

	''' <summary>Alias for the Connected property.</summary>
	''' <value>Shows whether the driver is connected to the focuser or not</value>
	Public Property Link() As Boolean Implements IFocuserV2.Link
		Get
			' Link goes through Connected, so each Link call also produces a Connected log entry.
			TL.LogMessage("Link Get " & Thread.CurrentThread.ManagedThreadId, [Connected].ToString)
			Return [Connected]
		End Get
		Set(value As Boolean)
			TL.LogMessage("Link Set " & Thread.CurrentThread.ManagedThreadId, value.ToString())
			[Connected] = value
		End Set
	End Property

	''' <summary>Maximum increment size allowed by the focuser; i.e. the maximum number of steps allowed in one move operation.</summary>
	''' <value>Returns the max increment</value>
	Public ReadOnly Property MaxIncrement() As Integer Implements IFocuserV2.MaxIncrement
		Get
			TL.LogMessage("MaxIncrement Get " & Thread.CurrentThread.ManagedThreadId, focuserMaximumIncrement.ToString())
			Return focuserMaximumIncrement
		End Get
	End Property

	''' <summary>Maximum step position permitted.</summary>
	''' <value>Maximum focuser position (or full motrix travel).</value>
	Public ReadOnly Property MaxStep() As Integer Implements IFocuserV2.MaxStep
		Get
			TL.LogMessage("MaxStep Get " & Thread.CurrentThread.ManagedThreadId, focuserMaximumValue.ToString())
			Return focuserMaximumValue
		End Get
	End Property

	''' <summary>Move the focser to its new position.</summary>
	''' <param name="val">Step to which the focuser will move (De)Increment.</param>
	Public Sub Move(ByVal val As Integer) Implements IFocuserV2.Move
		' The temperature compensation check comes first, so Move throws while compensation is on
		' even if the focuser is already moving. It reads through the TempComp property, which
		' also writes a TempComp Get log entry.
		If Not TempComp Then
			If Not focuserIsMoving Then
				TL.BlankLine()
				TL.LogMessage("MOVE " & Thread.CurrentThread.ManagedThreadId, "MOVE TO: " & val.ToString())
				' Make sure that the values are legal
				If val < 0 Then val = 0
				' val is clamped as an absolute position between 0 and focuserMaximumValue. For
				' example, with a maximum of 10000, a request for -50 moves to 0 and a request for
				' 12000 moves to 10000. MaxIncrement is not applied here.
				If val > focuserMaximumValue Then val = focuserMaximumValue
				MoveFocuser(val)	' Start the move process running 
			Else
				' A second move request during a move is dropped with only a log entry, and the
				' client gets no exception.
				TL.LogMessage("Move " & Thread.CurrentThread.ManagedThreadId, "*** Focuser is already moving, ignoring this new request.")
			End If
		Else
			TL.LogMessage("Move " & Thread.CurrentThread.ManagedThreadId, "Temperature compensation is active, throwing an ASCOM.InvalidOperationException")
			Throw New InvalidOperationException("Cannot move focuser because temperature compensation is active.")
		End If
	End Sub

	''' <summary>Current focuser position, in steps.</summary>
	''' <value> Returns the current focuser position</value>
	Public ReadOnly Property Position() As Integer Implements IFocuserV2.Position
		Get
            ' The device is queried only while the focuser is stationary. During a move, the last
            ' stored focuserPosition is returned.
            If Not focuserIsMoving Then
                TL.LogMessage("Position Get " & Thread.CurrentThread.ManagedThreadId, "Focuser is not moving so querying focuser for current position.")
                GetCurrentFocuserPosition() ' Update focuserPosition property
            Else
                TL.LogMessage("Position Get " & Thread.CurrentThread.ManagedThreadId, "Focuser is moving returning last known position.")	' Don't update because of the impact on motor drive current
            End If
            TL.LogMessage("Position Get " & Thread.CurrentThread.ManagedThreadId, focuserPosition.ToString())
            Return focuserPosition
        End Get
	End Property

	''' <summary>Shows the Driver Setup Dialogue</summary>
	Public Sub SetupDialog() Implements IFocuserV2.SetupDialog
		' A new setup form is created on each call and shown modally.
		Dim F As New frmSetup
		TL.LogMessage("SetupDialog " & Thread.CurrentThread.ManagedThreadId, "Showing setup dialogue")
		F.ShowDialog()	' Blocks here forever or until the form is closed
		TL.LogMessage("SetupDialog " & Thread.CurrentThread.ManagedThreadId, "Completed setup dialogue")
	End Sub

	''' <summary>Step size (microns) for the focuser.</summary>
	''' <value> Returns the step size</value>
	Public ReadOnly Property StepSize() As Double Implements IFocuserV2.StepSize
		Get
			TL.LogMessage("StepSize Get " & Thread.CurrentThread.ManagedThreadId, focuserStepSize.ToString())
			Return focuserStepSize
		End Get
	End Property

	''' <summary>Gets the state of temperature compensation mode (if available), else always False.</summary>
	''' <value>Shows whether the focuser has been set to temperature compensation mode</value>
	Public Property TempComp() As Boolean Implements IFocuserV2.TempComp
		Get
			TL.LogMessage("TempComp Get " & Thread.CurrentThread.ManagedThreadId, temperatureCompensationEnabled.ToString)
			Return temperatureCompensationEnabled
		End Get
		Set(value As Boolean)
			TL.LogMessage("TempComp Set " & Thread.CurrentThread.ManagedThreadId, value.ToString)
			' Setting the current value again is ignored before the moving check, so it never
			' throws, even during a move.
			If value <> temperatureCompensationEnabled Then
				If Not focuserIsMoving Then
					TL.LogMessage("TempComp Set " & Thread.CurrentThread.ManagedThreadId, "Focuser is not moving, setting temperature compensation")
					' The local flag changes before the device is told, and only when the focuser
					' is stationary.
					temperatureCompensationEnabled = value	' Update the local variable holding temperature compensation status
					SetTempTracking()	' Set the temperature tracking status in the focuser
				Else
					TL.LogMessage("TempComp Set " & Thread.CurrentThread.ManagedThreadId, "Focuser is moving, throwing an ASCOM.InvalidOperationException")
					Throw New InvalidOperationException("Focuser is moving, unable to enable/disable temperature compensation until the move is complete.")
				End If
			Else
				TL.LogMessage("TempComp Set " & Thread.CurrentThread.ManagedThreadId, "Temperature tracking is already set to """ & value & """, ignoring this request.")
			End If
		End Set
	End Property

	''' <summary>True if the focuser has temperature compensation available.</summary>
	''' <value>Always returns 'True'.</value>
	Public ReadOnly Property TempCompAvailable() As Boolean Implements IFocuserV2.TempCompAvailable
		Get
			' This is reported True whatever temperatureSensorIsPresent holds, so Temperature can
			' still throw while this says compensation is available.
			Dim tempCompAvailableState As Boolean = True
			TL.LogMessage("TempCompAvailable Get " & Thread.CurrentThread.ManagedThreadId, tempCompAvailableState.ToString())
			Return tempCompAvailableState
		End Get
	End Property

	''' <summary>Current ambient temperature as measured by the focuser.</summary>
	''' <exception cref="ASCOM.PropertyNotImplementedException">Temperature not available without temperature sensor.</exception>
	Public ReadOnly Property Temperature() As Double Implements IFocuserV2.Temperature
		Get
			TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "Received a request to return the temperature, sensor present: " & temperatureSensorIsPresent)
			If temperatureSensorIsPresent Then ' A sensor is present so see if the focuser is moving
				TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "Temperature sensor is present, checking if focuser is moving")
				' While moving, the device is not queried and the cached value is returned
				' instead.
				If focuserIsMoving Then ' If it is moving return the last known temperature value
					TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "Focuser is moving, returning last valid value: " & lastTemperatureValue.ToString())
					Return lastTemperatureValue
				Else
					TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "Attempting to retrieve temperature...")
					GetTempVal() ' Get the latest temperature value
					' temperatureIsAvailable and focuserTemperature are read only after GetTempVal
					' has run for this request.
					If temperatureIsAvailable Then	' A temperature value has been retrieved from the focuser
						TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, focuserTemperature.ToString())
						Return focuserTemperature
					Else	' No temperature value available so return the last known value instead
						TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "Temperature reading not available, returning last valid value: " & lastTemperatureValue.ToString())
						' lastTemperatureValue is not written in this property, so this returns
						' whatever value was last stored there.
						Return lastTemperatureValue
					End If
				End If
			Else
				TL.LogMessage("Temperature Get " & Thread.CurrentThread.ManagedThreadId, "No temperature sensor so returning a PropertyNotImplementedException")
				' The False argument marks the Get accessor as the unimplemented one.
				Throw New PropertyNotImplementedException("Temperature", False)
			End If
		End Get
	End Property
#End Region

End Class
