''' <summary>
''' Keeps the Options table in memory as name-to-text pairs: LoadOptions clears and refills it, so
''' changes in the database show only after another load.
''' </summary>
Public Class cOptions
    Private ReadOnly values As New Dictionary(Of String, String)

    Public Sub LoadOptions()
        Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand("SELECT Nom, Valeur FROM Options", cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                values.Clear()
                While r.Read()
                    values(Convert.ToString(r(0), CultureInfo.InvariantCulture)) = Convert.ToString(r(1), CultureInfo.InvariantCulture)
                End While
            End Using
        End Using
    End Sub

    Public Function GetOption(name As String) As String
        ' An unknown name throws KeyNotFoundException rather than returning Nothing.
        Return values(name)
    End Function
End Class
