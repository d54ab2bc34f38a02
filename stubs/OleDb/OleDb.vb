' Stand-in for the Jet OLEDB provider, which exists only on Windows. It holds just the
' System.Data.OleDb members that Form1 calls, and is compiled into the program only when not
' building on Windows. Fill hands the SELECT to mdbtools' mdb-sql, which evaluates it against
' the .mdb named by Data Source, and loads the tab-separated rows it prints; an empty field is
' DBNull. Password and Mode are left to mdbtools, which reads the file without them.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Public Property ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' The Data Source part of the connection string: the path of the .mdb file.
        ''' </summary>
        Friend ReadOnly Property DataSource As String
            Get
                For Each part As String In ConnectionString.Split(";"c)
                    Dim pair() As String = part.Split(New Char() {"="c}, 2)
                    If pair.Length = 2 AndAlso pair(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then Return pair(1).Trim()
                Next
                Return ""
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter

        Private ReadOnly selectText As String
        Private ReadOnly connection As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            selectText = selectCommandText
            connection = selectConnection
        End Sub

        ''' <summary>
        ''' Runs the SELECT through mdb-sql and fills the table srcTable of dataSet with its rows.
        ''' Returns the number of rows added.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim start As New Diagnostics.ProcessStartInfo("mdb-sql", "-P -F """ & connection.DataSource & """")
            start.UseShellExecute = False
            start.RedirectStandardInput = True
            start.RedirectStandardOutput = True
            start.RedirectStandardError = True
            start.StandardOutputEncoding = Text.Encoding.UTF8
            Dim output As String
            Dim errors As String
            Using mdbSql As Diagnostics.Process = Diagnostics.Process.Start(start)
                mdbSql.StandardInput.WriteLine(selectText)
                mdbSql.StandardInput.Close()
                Dim errorRead = mdbSql.StandardError.ReadToEndAsync()
                output = mdbSql.StandardOutput.ReadToEnd()
                errors = errorRead.Result
                mdbSql.WaitForExit()
                If mdbSql.ExitCode <> 0 Then Throw New InvalidOperationException("mdb-sql: " & errors)
            End Using

            Dim lines As New List(Of String)(output.Replace(vbCr, "").Split(New Char() {vbLf(0)}, StringSplitOptions.RemoveEmptyEntries))
            If lines.Count = 0 Then Throw New InvalidOperationException("mdb-sql: " & errors)
            Dim table As DataTable = If(dataSet.Tables.Contains(srcTable), dataSet.Tables(srcTable), dataSet.Tables.Add(srcTable))
            For Each column As String In lines(0).Split(vbTab(0))
                If Not table.Columns.Contains(column) Then table.Columns.Add(column, GetType(String))
            Next
            For Each line As String In lines.Skip(1)
                Dim fields() As String = line.Split(vbTab(0))
                Dim row As DataRow = table.NewRow()
                For i As Integer = 0 To Math.Min(fields.Length, table.Columns.Count) - 1
                    row(i) = If(fields(i) = "", CObj(DBNull.Value), fields(i))
                Next
                table.Rows.Add(row)
            Next
            Return lines.Count - 1
        End Function
    End Class

End Namespace
