''' <summary>
''' Holds the connection string and shared options, which InitLengowData sets before any use.
''' </summary>
Public Module defs
    Friend ConnectionString As String
    Public gOpt As New cOptions

    Public Sub InitLengowData(connection As String)
        ConnectionString = connection
        gOpt.LoadOptions()
    End Sub
End Module
