' Stand-in for one member of Visual Basic's runtime, built only where the OS is not Windows: Mono's
' My.Computer.Network.DownloadFile fails when showUI is True (its progress dialog never makes its controls)
' and does not create the missing target folder. This one creates the folder, then downloads without the dialog.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network As New MonoNetwork
    End Class

    Friend Class MonoNetwork
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(address As String, destinationFileName As String, userName As String, password As String, showUI As Boolean, connectionTimeout As Integer, overwrite As Boolean)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(destinationFileName))
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite)
        End Sub
    End Class
End Namespace
