''' <summary>
''' Tests the renewal checks of BL_RenewalDetails against the fresh test database, each request from
''' branch 001 for product FD4 with the old account in TBLCONTROL; an expected "" means status "-1".
''' </summary>
Public Class RenewalTests

    ''' <summary>
    ''' Only the mode tag and old account vary, so each case picks a stored account by its state.
    ''' </summary>
    Private Function Renewal(ByVal strOpr As String, ByVal strOldAcct As String) As String
        Return Req(strOpr, Tbl("DEP_tDepAcctMst", "BrID=001", "PrdID=FD4"), Tbl("TBLCONTROL", "OldAcctID=" & strOldAcct))
    End Function

    <Fact>
    Sub MaturedAccountMayBeRenewed()
        AssertAnswer("", New BL_RenewalDetails().FnKeyvaldtn("s1", Renewal("N", "4001")))
    End Sub

    <Fact>
    Sub OldAccountNumberPasses()
        AssertAnswer("", New BL_RenewalDetails().FnKeyRenewalnovaldtn("s1", Renewal("N", "4001")))
    End Sub

    ' 4002 frozen, 4003 not matured on 16/12/2026, 4004 renewed and authorised, 4005 renewed.
    <Theory>
    <InlineData("N", "4002", "V249")>
    <InlineData("N", "4004", "V249")>
    <InlineData("N", "4003", "V260")>
    <InlineData("M", "4004", "V194")>
    <InlineData("M", "4005", "")>
    <InlineData("M", "4001", "V017")>
    <InlineData("V", "4004", "")>
    Sub RenewalIsCheckedByMode(ByVal strOpr As String, ByVal strAcct As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_RenewalDetails().FnKeyvaldtn("s1", Renewal(strOpr, strAcct)))
    End Sub

    ''' <summary>
    ''' Both accounts fail the old-number check with V002, though the key check in mode N gives them
    ''' V260 and V249.
    ''' </summary>
    <Theory>
    <InlineData("4003")>
    <InlineData("4004")>
    Sub OldAccountMustBeRenewableOnTheBusinessDate(ByVal strAcct As String)
        AssertAnswer("V002", New BL_RenewalDetails().FnKeyRenewalnovaldtn("s1", Renewal("N", strAcct)))
    End Sub

End Class
