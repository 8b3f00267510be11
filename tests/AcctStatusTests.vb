Imports WELNONO.DEPOSITS_BL

Public Class AcctStatusTests

    Private Const Captions As String = "<CAPTIONS><DEP_tDepAcctMst><BrID>Branch</BrID><PrdID>Product</PrdID><AcctID>Account</AcctID></DEP_tDepAcctMst></CAPTIONS>"

    Private Function ChgStat(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, Optional ByVal strTag As String = "N", Optional ByVal strRole As String = "CLRK",
                             Optional ByVal objBL As BL_ChgAcctStat = Nothing) As String()
        If objBL Is Nothing Then objBL = New BL_ChgAcctStat With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        Dim strReq As String = Req(strTag, Tbl("DEP_tDepAcctMst", "BrID=" & strBr, "PrdID=" & strPrd, "AcctID=" & strAcct, "AcctStatus=F"))
        Return objBL.FnRecValdtn("s1", strReq.Replace(">CLRK<", ">" & strRole & "<"), "CLRK")
    End Function

    ' The business XML travels escaped in TBLCONTROL.BOXML; the header keys come from it.
    Private Function Ledger(ByVal strBsnsFields As String()) As String()
        Dim strReq As String = Req("N", Tbl("DEP_tInstLdgrHdr", "BrID=001"), Tbl("TBLCONTROL", "HdrCnt=1", "BOXML=" & Grid(Tbl("DEP_tInstLdgrHdr", strBsnsFields))))
        Return New BL_DepInstLdgr().FnKeyFieldValdtion("s1", strReq, "001")
    End Function

    Private Function Maturity(ByVal strMatDt As String, ByVal strMnu As String) As String()
        Return New BL_DepInstLdgr().FnRecordValdtion(Req("N", Tbl("DEP_tInstLdgrHdr", "AcctID=6001", "MatDt=" & strMatDt)).Replace(">M01<", ">" & strMnu & "<"))
    End Function

    Private Function Ddc(ByVal strTag As String, ByVal strBr As String, ByVal strAcct As String, ByVal strGrp As String, ByVal strDDCID As String, Optional ByVal strMnu As String = "M01") As String
        Return Req(strTag, Tbl("DEP_tInstLdgrHdr", "BrID=" & strBr, "PrdID=RD6", "AcctID=" & strAcct, "BusnDt=16/12/2026", "InsGrpId=" & strGrp, "DDCID=" & strDDCID)).Replace(">M01<", ">" & strMnu & "<")
    End Function

    <Fact>
    Sub StatusChangeGoesAhead()
        Assert.Equal("-1", ChgStat("001", "RD6", "6001")(0))
    End Sub

    ' The first unknown key is named; EDPCLRK skips the branch, so its account check fails instead.
    <Theory>
    <InlineData("999", "RD6", "6001", "CLRK", "Branch is not valid")>
    <InlineData("999", "RD6", "6001", "EDPCLRK", "Account is not valid")>
    <InlineData("001", "XX6", "6001", "CLRK", "Product is not valid")>
    <InlineData("001", "RD6", "6999", "CLRK", "Account is not valid")>
    Sub StatusChangeNamesUnknownKey(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strRole As String, ByVal strText As String)
        Dim r = ChgStat(strBr, strPrd, strAcct, "N", strRole)
        Assert.Equal("0", r(0))
        Assert.Equal("<MESSAGE ID=""V002"" TYPE=""VALIDATION"">" & strText & "</MESSAGE>", r(1))
    End Sub

    ' One screen instance serves call after call: a pass after a failure carries no old message.
    <Fact>
    Sub StatusChangeAfterAFailureCarriesNoOldMessage()
        Dim objBL As New BL_ChgAcctStat With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ChgStat("999", "RD6", "6001", objBL:=objBL)
        Dim r = ChgStat("001", "RD6", "6001", objBL:=objBL)
        Assert.Equal({"-1", ""}, {r(0), Msgs("<R>" & r(1) & "</R>")})
    End Sub

    ' A request without the account table is an error for the caller, not an empty answer.
    <Fact>
    Sub StatusChangeOfABrokenRequestIsAnError()
        Assert.ThrowsAny(Of Exception)(Function() New BL_ChgAcctStat().FnRecValdtn("s1", Req("N"), "CLRK"))
    End Sub

    ' A change needs an authorised account that is not closed; viewing takes any account.
    <Theory>
    <InlineData("6002", "N", "0")>
    <InlineData("6003", "M", "0")>
    <InlineData("6002", "V", "-1")>
    Sub StatusChangeFollowsStoredState(ByVal strAcct As String, ByVal strTag As String, ByVal strStatus As String)
        Dim r = ChgStat("001", "RD6", strAcct, strTag)
        Assert.Equal(strStatus, r(0))
        If strStatus = "0" Then Assert.Equal("V017", Msgs("<R>" & r(1) & "</R>"))
    End Sub

    <Fact>
    Sub LedgerKeysPass()
        Dim r = Ledger({"BrID=001", "PrdID=RD6", "AcctID=6001", "InsGrpID=61"})
        AssertAnswer("", r)
    End Sub

    ' Each message once, for its own key (the account is then not found either); a business XML
    ' without a branch takes the operating branch.
    <Theory>
    <InlineData("BrID=999", "PrdID=RD6", "AcctID=6001", "V012 V015")>
    <InlineData("BrID=001", "PrdID=XX6", "AcctID=6001", "V009 V015")>
    <InlineData("BrID=001", "PrdID=RD6", "AcctID=6999", "V015")>
    <InlineData("PrdID=RD6", "AcctID=6001", "InsGrpID=61", "")>
    Sub LedgerKeysAreChecked(ByVal strF1 As String, ByVal strF2 As String, ByVal strF3 As String, ByVal strMsgs As String)
        Dim r = Ledger({strF1, strF2, strF3})
        AssertAnswer(strMsgs, r)
    End Sub

    ' Dates are day first, so a day above 12 is read too.
    <Fact>
    Sub MaturedDepositFails()
        Assert.Equal("0", Maturity("20/11/2026", "")(0))
    End Sub

    ' Only a request with no menu id is checked for maturity.
    <Theory>
    <InlineData("31/03/2099", "")>
    <InlineData("01/01/2020", "M01")>
    Sub MaturityPasses(ByVal strMatDt As String, ByVal strMnu As String)
        Assert.Equal("-1", Maturity(strMatDt, strMnu)(0))
    End Sub

    <Fact>
    Sub DdcKeysPass()
        Dim r = New BL_ChangeDDCID().FnKeyFiledValdtion("s1", Ddc("M", "001", "6001", "61", "6501"))
        AssertAnswer("", r)
    End Sub

    ' Branch rights first (a failed branch skips the record check); in V and M a ledger of the
    ' branch must hold the DDC id.
    <Theory>
    <InlineData("M", "003", "6501", "M01", "V012")>
    <InlineData("V", "002", "6502", "M01", "")>
    <InlineData("V", "002", "6502", "M02", "V012")>
    <InlineData("V", "001", "6502", "M01", "V017")>
    <InlineData("N", "001", "6999", "M01", "")>
    Sub DdcKeysAreChecked(ByVal strTag As String, ByVal strBr As String, ByVal strDDCID As String, ByVal strMnu As String, ByVal strMsgs As String)
        Dim r = New BL_ChangeDDCID().FnKeyFiledValdtion("s1", Ddc(strTag, strBr, "6001", "61", strDDCID, strMnu))
        AssertAnswer(strMsgs, r)
    End Sub

    ' The ledger is found by branch, product, account and group together.
    <Theory>
    <InlineData("6001", "61", "")>
    <InlineData("6001", "69", "V002")>
    <InlineData("6201", "61", "V002")>
    Sub DdcLedgerMustExist(ByVal strAcct As String, ByVal strGrp As String, ByVal strMsgs As String)
        Dim r = New BL_ChangeDDCID().FnRecordValdtion("s1", Ddc("M", "001", strAcct, strGrp, "6501"))
        AssertAnswer(strMsgs, r)
    End Sub

End Class
