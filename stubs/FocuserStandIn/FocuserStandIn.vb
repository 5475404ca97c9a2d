' Stand-in for the focuser hardware (a device, not rebuilt): it answers the drivers' serial
' commands on standard input and output, each ending in '#', so that socat can put it on a
' pseudo-terminal COM port. The first argument is its temperature in degrees; "none", or no
' argument, means it has no sensor; a second argument "relative" makes it report itself as a
' relative focuser. It starts at position 1000 of 10000, moves 100 steps every 20 ms, and writes
' each command it receives to standard error.

Module FocuserStandIn
    Const MAXIMUM_POSITION As Integer = 10000
    Const STEPS_PER_TICK As Integer = 100
    Const TICK_MILLISECONDS As Integer = 20

    ReadOnly output As Stream = Console.OpenStandardOutput()
    ReadOnly deviceLock As New Object
    Dim position As Integer = 1000
    Dim target As Integer = 1000
    Dim moving As Boolean
    Dim temperature As String = "N/A"
    Dim absolute As String = "A1"

    Sub Main(ByVal args As String())
        If args.Length > 0 AndAlso args(0) <> "none" Then
            ' Half degrees, as 16-bit two's complement below zero.
            temperature = (CInt(Math.Round(Double.Parse(args(0), CultureInfo.InvariantCulture) * 2)) And &HFFFF).ToString()
        End If
        If args.Length > 1 AndAlso args(1) = "relative" Then absolute = "A0"
        Dim input = Console.OpenStandardInput()
        Dim command As New StringBuilder
        Do
            Dim received = input.ReadByte()
            If received < 0 Then Exit Do
            If received = AscW("#"c) Then
                Console.Error.WriteLine(command.ToString())
                SyncLock deviceLock
                    Answer(command.ToString())
                End SyncLock
                command.Clear()
            ElseIf received > 32 Then
                command.Append(ChrW(received))
            End If
        Loop
    End Sub

    Private Sub Answer(ByVal command As String)
        Select Case command
            Case "??" : Reply("OK")
            Case "?P" : Reply("P" & position)
            Case "?V" : Reply("V" & MAXIMUM_POSITION)
            Case "?I" : Reply("I" & MAXIMUM_POSITION)
            Case "?S" : Reply("S5")
            Case "?B" : Reply("B0")
            Case "?D" : Reply("D0")
            Case "?A" : Reply(absolute)
            Case "?T" : Reply("T" & temperature)
            Case "?1", "?2", "?a", "?b", "?c", "?d", "?e", "?f", "?g" : Reply(command.Substring(1) & "0")
            Case "CH" : target = position
            Case "CTN", "CTF" ' Temperature tracking on and off: no reply
            Case Else
                Dim steps As Integer
                If (command.StartsWith("CI") OrElse command.StartsWith("CO")) AndAlso Integer.TryParse(command.Substring(2), steps) AndAlso Not moving Then
                    target = Math.Min(MAXIMUM_POSITION, Math.Max(0, If(command(1) = "I"c, position - steps, position + steps)))
                    moving = True
                    Call New Thread(AddressOf MoveToTarget) With {.IsBackground = True}.Start()
                End If
        End Select
    End Sub

    ''' <summary>Steps towards the target, reporting each position, then says DONE.</summary>
    Private Sub MoveToTarget()
        Do
            Thread.Sleep(TICK_MILLISECONDS)
            SyncLock deviceLock
                If position = target Then
                    moving = False
                    Reply("DONE")
                    Exit Do
                End If
                position += Math.Max(-STEPS_PER_TICK, Math.Min(STEPS_PER_TICK, target - position))
                Reply("P" & position)
            End SyncLock
        Loop
    End Sub

    Private Sub Reply(ByVal text As String)
        Dim bytes = Encoding.ASCII.GetBytes(text & "#")
        output.Write(bytes, 0, bytes.Length)
        output.Flush()
    End Sub
End Module
