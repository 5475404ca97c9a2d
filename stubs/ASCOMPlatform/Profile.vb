' Stand-in for the ASCOM Platform's Profile store. Each driver's values are kept in a file of
' their own, <folder>/<DeviceType>/<DriverID>.txt, one "name=value" a line; the folder is the
' one that ASCOM_PROFILE_DIR names, else ~/.ascom/Profile.

Namespace ASCOM.Utilities
    Public Class Profile
        Implements IDisposable

        Public Property DeviceType As String = "Telescope"

        Public Function GetValue(ByVal DriverID As String, ByVal Name As String, ByVal SubKey As String, ByVal DefaultValue As String) As String
            Dim value As String = Nothing
            Return If(ReadValues(DriverID).TryGetValue(Name, value), value, DefaultValue)
        End Function

        Public Sub WriteValue(ByVal DriverID As String, ByVal Name As String, ByVal Value As String)
            Dim values = ReadValues(DriverID)
            values(Name) = Value
            Directory.CreateDirectory(Path.GetDirectoryName(FileOf(DriverID)))
            File.WriteAllLines(FileOf(DriverID), values.Select(Function(v) v.Key & "=" & v.Value))
        End Sub

        ''' <summary>The description is the driver's value without a name, which the Chooser shows.</summary>
        Public Sub Register(ByVal DriverID As String, ByVal Description As String)
            WriteValue(DriverID, "", Description)
        End Sub

        ''' <summary>Removes the driver, with all its values.</summary>
        Public Sub Unregister(ByVal DriverID As String)
            If File.Exists(FileOf(DriverID)) Then File.Delete(FileOf(DriverID))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function FileOf(ByVal DriverID As String) As String
            Dim folder = FolderFromSetting("ASCOM_PROFILE_DIR", "Profile")
            Return Path.Combine(folder, DeviceType, DriverID & ".txt")
        End Function

        Private Function ReadValues(ByVal DriverID As String) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            If File.Exists(FileOf(DriverID)) Then
                For Each line In File.ReadAllLines(FileOf(DriverID))
                    Dim parts = line.Split({"="c}, 2)
                    If parts.Length = 2 Then values(parts(0)) = parts(1)
                Next
            End If
            Return values
        End Function
    End Class
End Namespace
