' The README's example, a client's part: creates the driver named by its ProgID, connects, prints
' its name, driver info, position, maximum step and temperature, moves to the position given
' (and halts at once when "halt" follows), waits while it moves, prints where it stopped and
' disconnects.
' Usage: mono FocuserClient.exe <ProgID> <position> [halt]
Module FocuserClient
    Sub Main(ByVal args As String())
        Dim focuser = CreateObject(args(0))
        focuser.Connected = True
        Console.WriteLine($"Name: {focuser.Name}")
        Console.WriteLine($"Driver info: {focuser.DriverInfo}")
        Console.WriteLine($"Position: {focuser.Position}")
        Console.WriteLine($"Maximum step: {focuser.MaxStep}")
        Try
            Console.WriteLine($"Temperature: {focuser.Temperature}")
        Catch ex As Exception
            Console.WriteLine($"Temperature: {ex.Message}")
        End Try
        focuser.Move(CInt(args(1)))
        If args.Length > 2 AndAlso args(2) = "halt" Then focuser.Halt()
        While focuser.IsMoving
            Threading.Thread.Sleep(100)
        End While
        Console.WriteLine($"Reached: {focuser.Position}")
        focuser.Connected = False
    End Sub
End Module
