' Builds requests as a screen sends them, against a test database made fresh from TestData.sql.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Screen

    Private ReadOnly Ready As New Lazy(Of Boolean)(AddressOf FnMakeDb)

    Private Function FnMakeDb() As Boolean
        Environment.CurrentDirectory = AppContext.BaseDirectory
        IO.File.Delete("WELNONO.db")
        Using con = New WELNONO.DAL_WELNONO.clsWELNONO().FnOpenConn(), cmd = con.CreateCommand()
            cmd.CommandText = IO.File.ReadAllText("TestData.sql")
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function

    ''' <summary>A request: the entity variables (evOprtnTag set, the rest as a screen of branch 001 sends them) and the tables.</summary>
    Public Function Req(ByVal strOprTag As String, ByVal ParamArray strTables() As String) As String
        Dim unused As Boolean = Ready.Value
        Return "<ROOT><ENTITY><evScrId>SCR1</evScrId><evUsrId>USR1</evUsrId><evOprtnTag>" & strOprTag & "</evOprtnTag>" &
            "<evMnuId>M01</evMnuId><evLogDt>16/12/2026</evLogDt><evDateTime>16/12/2026 10:00:00</evDateTime><evUsrBrwLang>en-US</evUsrBrwLang>" &
            "<evBusnsDt>16/12/2026</evBusnsDt><evBrId>001</evBrId><evJobRole>CLRK</evJobRole><evTaskName/></ENTITY>" & String.Concat(strTables) & "</ROOT>"
    End Function

    ''' <summary>One table row from "Field=value" pairs.</summary>
    Public Function Tbl(ByVal strName As String, ByVal ParamArray strFields() As String) As String
        Return New XElement(strName, strFields.Select(Function(f) New XElement(f.Split("="c)(0), f.Substring(f.IndexOf("="c) + 1)))).ToString()
    End Function

    ''' <summary>A grid as the escaped text that travels in a TBLCONTROL column: rows made by Tbl("Row", ...).</summary>
    Public Function Grid(ByVal ParamArray strRows() As String) As String
        Return "<ROOT>" & String.Concat(strRows) & "</ROOT>"
    End Function

    ''' <summary>The answer's status: "-1" with no messages, else "0" with these message ids.</summary>
    Public Sub AssertAnswer(ByVal strMsgs As String, ByVal r() As String)
        Assert.Equal(strMsgs, Msgs(r(1)))
        Assert.Equal(If(strMsgs = "", "-1", "0"), r(0))
    End Sub

    ''' <summary>The ids of the reply's messages, in order.</summary>
    Public Function Msgs(ByVal strReply As String) As String
        Return String.Join(" ", XElement.Parse(strReply).Descendants("MESSAGE").Select(Function(m) CStr(m.Attribute("ID"))))
    End Function

End Module
