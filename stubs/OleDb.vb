' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0), which Mono does not have: its
' System.Data.OleDb is not implemented. It is compiled only when not building on Windows, and it
' hands the work on the .mdb file to Debian's mdbtools (mdb-ver, mdb-export). It holds only the members
' that frmEntrada calls; on Windows the real provider serves.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly DataSource As String

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            DataSource = CStr(builder("Data Source"))
        End Sub

        ' Like the provider, fails when the file is missing or is not a Jet database.
        Public Sub Open()
            RunMdbTool("mdb-ver", DataSource)
        End Sub

        Public Sub Close()
        End Sub

        ' Runs an mdbtools program on the quoted arguments and returns its output; throws with its
        ' messages when it fails.
        Friend Shared Function RunMdbTool(ByVal program As String, ByVal ParamArray arguments As String()) As String
            Dim info As New ProcessStartInfo(program, String.Join(" ", Array.ConvertAll(arguments, Function(a) """" & a & """")))
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            info.RedirectStandardError = True
            info.StandardOutputEncoding = Text.Encoding.UTF8
            Using tool As Process = Process.Start(info)
                Dim output As String = tool.StandardOutput.ReadToEnd()
                Dim errors As String = tool.StandardError.ReadToEnd()
                tool.WaitForExit()
                If tool.ExitCode <> 0 Then Throw New InvalidOperationException(program & ": " & errors & output)
                Return output
            End Using
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly selectCommandText As String
        Private ReadOnly connection As OleDbConnection
        Public Property MissingSchemaAction As MissingSchemaAction

        Public Sub New(ByVal selectCommandText As String, ByVal connection As OleDbConnection)
            Me.selectCommandText = selectCommandText
            Me.connection = connection
        End Sub

        ' Reads the table that "SELECT * FROM [name]" names into a new DataTable srcTable, with the
        ' file's columns in their order and DBNull for an empty field. Returns the number of rows.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim tableName As String = Text.RegularExpressions.Regex.Match(selectCommandText, "FROM\s+\[(.+)\]\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
            ' As the provider's adapter does, it opens the connection first, which tells why a file fails.
            connection.Open()
            Dim csv As String = OleDbConnection.RunMdbTool("mdb-export", connection.DataSource, tableName)

            Dim table As New DataTable(srcTable)
            Using parser As New FileIO.TextFieldParser(New IO.StringReader(csv))
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                For Each name As String In parser.ReadFields()
                    table.Columns.Add(name)
                Next
                While Not parser.EndOfData
                    Dim row As DataRow = table.NewRow()
                    Dim fields As String() = parser.ReadFields()
                    For i As Integer = 0 To fields.Length - 1
                        If fields(i) <> "" Then row(i) = fields(i)
                    Next
                    table.Rows.Add(row)
                End While
            End Using
            dataSet.Tables.Add(table)
            Return table.Rows.Count
        End Function
    End Class

    ' frmEntrada only reads, so the builder has no commands to make.
    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class
End Namespace
