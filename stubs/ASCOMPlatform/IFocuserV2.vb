' Stand-in for the ASCOM Platform: the focuser interface that the drivers implement.
Namespace ASCOM.DeviceInterface
    ''' <summary>
    ''' Declared without the Guid and ComVisible attributes that ASCOM's own IFocuserV2 carries.
    ''' </summary>
    Public Interface IFocuserV2
        Function Action(ByVal ActionName As String, ByVal ActionParameters As String) As String
        Sub CommandBlind(ByVal Command As String, Optional Raw As Boolean = False)
        Function CommandBool(ByVal Command As String, Optional Raw As Boolean = False) As Boolean
        Function CommandString(ByVal Command As String, Optional Raw As Boolean = False) As String
        Property Connected As Boolean
        ReadOnly Property Description As String
        ReadOnly Property DriverInfo As String
        ReadOnly Property DriverVersion As String
        ReadOnly Property InterfaceVersion As Short
        ReadOnly Property Name As String
        ReadOnly Property SupportedActions As ArrayList
        Sub Dispose()
        ReadOnly Property Absolute As Boolean
        Sub Halt()
        ReadOnly Property IsMoving As Boolean
        Property Link As Boolean
        ReadOnly Property MaxIncrement As Integer
        ReadOnly Property MaxStep As Integer
        Sub Move(ByVal Position As Integer)
        ReadOnly Property Position As Integer
        Sub SetupDialog()
        ReadOnly Property StepSize As Double
        Property TempComp As Boolean
        ReadOnly Property TempCompAvailable As Boolean
        ReadOnly Property Temperature As Double
    End Interface
End Namespace
