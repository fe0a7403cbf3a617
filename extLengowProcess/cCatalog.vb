Imports System.Xml

''' <summary>
''' Column aliases become the XML element names, so renaming an alias renames that element in the
''' feed.
''' </summary>
Public Class cCatalog
    ' Writes the Lengow product feed: one <product> per article, one element per column.
    Public Shared Function Generate(ByRef msg As String) As Boolean
        Try
            Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand("SELECT Reference AS id, Designation AS title, Description AS description, Prix AS price, Stock AS quantity FROM Articles", cn)
                cn.Open()
                ' The output path comes from option Fichier, so options must be loaded first; a
                ' missing key or folder throws, and the exception is returned through msg.
                Using r = cmd.ExecuteReader(), w = XmlWriter.Create(gOpt.GetOption("Fichier"), New XmlWriterSettings With {.Indent = True})
                    w.WriteStartElement("catalog")
                    While r.Read()
                        w.WriteStartElement("product")
                        For i = 0 To r.FieldCount - 1
                            ' The invariant culture writes 12.5 with a dot on any machine, and a
                            ' DBNull value becomes an empty element.
                            w.WriteElementString(r.GetName(i), Convert.ToString(r(i), CultureInfo.InvariantCulture))
                        Next
                        w.WriteEndElement()
                    End While
                    w.WriteEndElement()
                End Using
            End Using
            Return True
        Catch ex As Exception
            msg = ex.Message
            Return False
        End Try
    End Function
End Class
