' Stand-in for the ASCOM Platform: where its profile, logs and COM ports are on this machine.
Namespace ASCOM.Utilities
    Friend Module Folders
        ''' <summary>The folder that the environment variable names, else ~/.ascom/defaultName.</summary>
        Friend Function FolderFromSetting(ByVal variable As String, ByVal defaultName As String) As String
            Return If(Environment.GetEnvironmentVariable(variable),
                      Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".ascom", defaultName))
        End Function
    End Module
End Namespace
