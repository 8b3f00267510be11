Namespace DAL_WELNONO
    ''' <summary>
    ''' The DAL's one way to the database: the SQLite database My.Settings.ConnString names. The
    ''' shipped schema script is run when the database has no tables yet. Values always travel as
    ''' parameters @p0, @p1, ... in the order given.
    ''' </summary>
    Public Class clsWELNONO

        Private Shared ReadOnly Cinfo As New CultureInfo("hi-IN", True)

        ''' <summary>An open connection, with the schema created on a database that has no tables.</summary>
        Public Function FnOpenConn() As SqliteConnection
            Dim con As New SqliteConnection(My.Settings.ConnString)
            con.Open()
            If CLng(FnNewCmd(con, "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table'").ExecuteScalar()) = 0 Then
                Using rdr As New IO.StreamReader(GetType(clsWELNONO).Assembly.GetManifestResourceStream("WELNONO.Schema.sql"))
                    FnNewCmd(con, rdr.ReadToEnd()).ExecuteNonQuery()
                End Using
            End If
            Return con
        End Function

        ''' <summary>The first column of the first row as text, "" when there is no row.</summary>
        Public Function FnGetValue(ByVal strSQL As String, ByVal ParamArray arrParams() As Object) As String
            Using con As SqliteConnection = FnOpenConn()
                Dim objVal As Object = FnNewCmd(con, strSQL, arrParams).ExecuteScalar()
                If objVal Is Nothing OrElse IsDBNull(objVal) Then Return ""
                Return CStr(objVal)
            End Using
        End Function

        ''' <summary>The rows as a table named strTable, every column as text.</summary>
        Public Function FnGetTable(ByVal strTable As String, ByVal strSQL As String, ByVal ParamArray arrParams() As Object) As DataTable
            Dim dt As New DataTable(strTable)
            Using con As SqliteConnection = FnOpenConn(), rdr As SqliteDataReader = FnNewCmd(con, strSQL, arrParams).ExecuteReader()
                For intCol As Integer = 0 To rdr.FieldCount - 1
                    dt.Columns.Add(rdr.GetName(intCol))
                Next
                While rdr.Read()
                    Dim row As DataRow = dt.NewRow()
                    For intCol As Integer = 0 To rdr.FieldCount - 1
                        row(intCol) = If(rdr.IsDBNull(intCol), "", rdr.GetString(intCol))
                    Next
                    dt.Rows.Add(row)
                End While
            End Using
            Return dt
        End Function

        ''' <summary>The table's rows as XML under ROOT, one element a row.</summary>
        Public Function FnToXML(ByVal dt As DataTable) As String
            Dim ds As New DataSet("ROOT")
            ds.Tables.Add(dt)
            Return ds.GetXml()
        End Function

        ''' <summary>The answer the BL reads: (0) strFound and (1) the rows' XML when there are rows, else (0) strNone.</summary>
        Public Function FnAnswer(ByVal dt As DataTable, ByVal strFound As String, ByVal strNone As String) As String()
            If dt.Rows.Count = 0 Then Return New String() {strNone, ""}
            Return New String() {strFound, FnToXML(dt)}
        End Function

        ''' <summary>An empty table of grid errors: a row a bad entry, with its message id, field and value.</summary>
        Public Function FnNewErrTable() As DataTable
            Dim dt As New DataTable("ERROR")
            dt.Columns.Add("ERRORNO")
            dt.Columns.Add("CTRL")
            dt.Columns.Add("VALUE")
            Return dt
        End Function

        ''' <summary>A screen date (day first) as the ISO text the database stores.</summary>
        Public Function FnToISODate(ByVal strDate As String) As String
            Return Convert.ToDateTime(strDate, Cinfo).ToString("yyyy-MM-dd")
        End Function

        Private Function FnNewCmd(ByVal con As SqliteConnection, ByVal strSQL As String, ByVal ParamArray arrParams() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = strSQL
            For intCnt As Integer = 0 To arrParams.Length - 1
                cmd.Parameters.AddWithValue("@p" & intCnt, If(arrParams(intCnt), DBNull.Value))
            Next
            Return cmd
        End Function

    End Class
End Namespace
