' Stand-in for the ASCOM Platform: the exceptions that a driver throws to its client.
Namespace ASCOM
    Public Class DriverException
        Inherits Exception

        Public Sub New(ByVal message As String, Optional ByVal number As Integer = &H80040500)
            MyBase.New(message)
            HResult = number
        End Sub
    End Class

    ''' <summary>
    ''' Subclasses here all keep DriverException's default HResult &amp;H80040500, unlike ASCOM,
    ''' where each has its own error number.
    ''' </summary>
    Public Class ActionNotImplementedException
        Inherits DriverException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class MethodNotImplementedException
        Inherits DriverException

        Public Sub New(ByVal method As String)
            MyBase.New(method & " is not implemented in this driver.")
        End Sub
    End Class

    Public Class PropertyNotImplementedException
        Inherits DriverException

        Public Sub New(ByVal [property] As String, ByVal accessorSet As Boolean)
            MyBase.New([property] & If(accessorSet, " Write", " Read") & " is not implemented in this driver.")
        End Sub
    End Class

    Public Class InvalidOperationException
        Inherits DriverException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
