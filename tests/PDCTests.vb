Imports WELNONO.BL_DEPOSITS

Public Class PDCTests

    Private Function Run(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, Optional ByVal objBL As BL_PDC_IssueScreen = Nothing) As String()
        Return If(objBL, New BL_PDC_IssueScreen()).FnRecValdtn("s1", Req("N", Tbl("SAM_tPDC", "BrID=" & strBr, "PrdId=" & strPrd, "AcctID=" & strAcct), Tbl("TBLCONTROL", "OprBrId=001")))
    End Function

    <Fact>
    Sub PDCIssueAnswersStoredCheques()
        Dim r = Run("001", "FD9", "9001")
        Assert.Equal("1", r(0))
        Dim rows = XElement.Parse(r(1)).Elements("SAM_tPDC").Select(Function(e) e.Element("ChqNo").Value & " " & e.Element("ChqDate").Value)
        Assert.Equal({"900001 16/01/2027", "900002 16/02/2027"}, rows)
    End Sub

    ' Branch by the rights rule (001 may work on 002 for M01), its message kept when the account has
    ' cheques (9302); an unknown product skips the account check.
    <Theory>
    <InlineData("001", "FD9", "9002", "-1", "")>
    <InlineData("002", "FD9", "9201", "-1", "")>
    <InlineData("003", "FD9", "9301", "0", "V025")>
    <InlineData("003", "FD9", "9302", "0", "V025")>
    <InlineData("001", "XX9", "9002", "0", "V002")>
    <InlineData("001", "FD9", "9999", "0", "V002")>
    Sub KeysAreChecked(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strStatus As String, ByVal strMsgs As String)
        Dim r = Run(strBr, strPrd, strAcct)
        Assert.Equal(strStatus, r(0))
        Assert.Equal(strMsgs, Msgs("<R>" & r(1) & "</R>"))
    End Sub

    ' One screen instance serves call after call: an earlier failure does not stay.
    <Fact>
    Sub AnEarlierFailureDoesNotStay()
        Dim objBL As New BL_PDC_IssueScreen
        Run("003", "FD9", "9301", objBL)
        Dim r = Run("001", "FD9", "9002", objBL)
        Assert.Equal({"-1", ""}, {r(0), Msgs("<R>" & r(1) & "</R>")})
    End Sub

    ' A request without its tables is an error for the caller, not an empty answer.
    <Fact>
    Sub ABrokenRequestIsAnError()
        Assert.ThrowsAny(Of Exception)(Function() New BL_PDC_IssueScreen().FnRecValdtn("s1", Req("N")))
    End Sub

End Class
