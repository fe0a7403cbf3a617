' Stand-in for the maker's library Syvoza.slTools, which cannot be had: only the members extLengowSrv calls.
' SyvozaInfoURL comes from the setting SYVOZA_INFO_URL (environment), by default a server on this machine.
Imports System.Windows.Forms

Public Class cTools
    Public Shared Function SyvozaInfoURL() As String
        Return If(Environment.GetEnvironmentVariable("SYVOZA_INFO_URL"), "http://127.0.0.1:8000")
    End Function
End Class

Public Enum SyvozaMessageBoxButtons
    Ok = MessageBoxButtons.OK
End Enum

Public Class SyvozaMessage
    Public Shared Sub Show(text As String, detail As String, caption As String)
        MessageBox.Show(text & Environment.NewLine & detail, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Sub Show(text As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon)
        MessageBox.Show(text, caption, CType(buttons, MessageBoxButtons), icon)
    End Sub
End Class
