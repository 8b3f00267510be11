Imports WELNONO.BRS_BL

Public Class ChequeTests

    Private Function Cheque(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, Optional ByVal strMnu As String = "M01") As String
        Return Req("N", Tbl("Sam_tStopChqDetls", "BrID=" & strBr, "PrID=" & strPrd, "AcctId=" & strAcct)).Replace(">M01<", ">" & strMnu & "<")
    End Function

    ' Both screens on valid keys, then each key wrong in turn; the branch by the rights rule:
    ' another branch needs a rights row for the menu, and an unknown branch never passes.
    <Theory>
    <InlineData("001", "FD1", "1001", "M01", "")>
    <InlineData("002", "FD1", "2001", "M01", "")>
    <InlineData("002", "FD1", "2001", "M02", "V012")>
    <InlineData("003", "FD1", "1001", "M01", "V012 V015")>
    <InlineData("999", "FD1", "1001", "M01", "V012 V015")>
    <InlineData("001", "XX9", "1001", "M01", "V009 V015")>
    <InlineData("001", "FD1", "", "M01", "V015")>
    Sub KeysAreCheckedTogether(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strMnu As String, ByVal strMsgs As String)
        For Each r In {New BL_IssuePaymentChqDetls().FnKeyFiledValdtion("s1", Cheque(strBr, strPrd, strAcct, strMnu)),
                       New BL_StopPaymentChqDetls().FnKeyFiledValdtion("s1", Cheque(strBr, strPrd, strAcct, strMnu))}
            AssertAnswer(strMsgs, r)
        Next
    End Sub

End Class
