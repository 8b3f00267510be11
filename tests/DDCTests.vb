Imports WELNONO.DEPOSITS_BL
Imports WELNONO.BL_Deposits

Public Class DDCTests

    Private Const Ctl As String = "<TBLCONTROL><OprBrId>001</OprBrId></TBLCONTROL>"

    Private Function Card(ByVal strTag As String, ByVal strBr As String, ByVal strDDC As String) As String
        Return Req(strTag, Tbl("DEP_tDDCEntity", "BrID=" & strBr, "DDCNo=" & strDDC), Ctl)
    End Function

    Private Function Entry(ByVal strTag As String, ByVal strCus As String, ByVal strVRD As String, ByVal strJoin As String, ByVal strLeft As String, ByVal strStatus As String) As String
        Return Req(strTag, Tbl("DEP_tDDCEntity", "BrID=001", "DDCNo=7010", "CusID=" & strCus, "VRDNo=" & strVRD,
            "DDCJoinDt=" & strJoin, "DDCLeftDt=" & strLeft, "Status=" & strStatus))
    End Function

    Private Function Upload(ByVal strBr As String, ByVal strDDC As String, Optional ByVal strSLNo As String = "9") As String
        Return Req("N", Tbl("Dep_tDDCUpLoad", "BrID=" & strBr, "DDCID=" & strDDC, "SLNo=" & strSLNo), Ctl)
    End Function

    <Fact>
    Sub EntryKeyPassesKnownCard()
        AssertAnswer("", New BL_DDCEnty().FnKeyFiledValdtion("s1", Card("M", "001", "7001")))
    End Sub

    <Fact>
    Sub EntryRecordPassesNewCard()
        AssertAnswer("", New BL_DDCEnty().FnRecordValdtion("s1", Entry("N", "C703", "7101", "16/12/2026", "", "L")))
    End Sub

    <Fact>
    Sub PostingKeyPasses()
        AssertAnswer("", New BL_DDCPosting().FnKeyvaldtn("s1", Upload("001", "7001")))
    End Sub

    <Fact>
    Sub PostingFindsNoPosting()
        AssertAnswer("", New BL_DDCPosting().FnChkExists("s1", Upload("001", "7001")))
    End Sub

    <Fact>
    Sub UpLoadKeyPasses()
        AssertAnswer("", New BL_DDCUpLoad().FnKeyvaldtn("s1", Upload("001", "7001")))
    End Sub

    <Fact>
    Sub UpLoadFindsNoUpload()
        AssertAnswer("", New BL_DDCUpLoad().FnChkExists("s1", Upload("001", "7001")))
    End Sub

    <Fact>
    Sub TextFileKeyPasses()
        AssertAnswer("", New BL_DDCTxtFleGen().FnKeyvaldtn("s1", Card("E", "001", "7001")))
    End Sub

    ' Modes M and V need the card at that branch; a failed branch check skips the card check.
    <Theory>
    <InlineData("V", "001", "7999", "V017")>
    <InlineData("M", "002", "7001", "V017")>
    <InlineData("M", "003", "7001", "V012")>
    <InlineData("N", "001", "7999", "")>
    Sub EntryKeyNeedsCardAtBranch(ByVal strTag As String, ByVal strBr As String, ByVal strDDC As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_DDCEnty().FnKeyFiledValdtion("s1", Card(strTag, strBr, strDDC)))
    End Sub

    ' Customer, one live card a customer (the card being modified is the customer's own), left date
    ' only once the card is no longer live and not before the join date, VRD number an account at the branch.
    <Theory>
    <InlineData("N", "C799", "7101", "16/12/2026", "", "L", "V002")>
    <InlineData("N", "C701", "7101", "16/12/2026", "", "L", "V023")>
    <InlineData("M", "C701", "7101", "05/01/2026", "", "L", "")>
    <InlineData("N", "C702", "7101", "16/12/2026", "", "L", "")>
    <InlineData("M", "C701", "7101", "05/01/2026", "20/12/2026", "L", "V158")>
    <InlineData("N", "C703", "7999", "16/12/2026", "", "L", "V002")>
    <InlineData("M", "C702", "7101", "01/03/2025", "01/02/2025", "C", "V005")>
    Sub EntryRecordRules(ByVal strTag As String, ByVal strCus As String, ByVal strVRD As String, ByVal strJoin As String, ByVal strLeft As String, ByVal strStatus As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_DDCEnty().FnRecordValdtion("s1", Entry(strTag, strCus, strVRD, strJoin, strLeft, strStatus)))
    End Sub

    ' The three screens share one card check: a card must be live. Both failures are reported.
    <Theory>
    <InlineData("003", "7999", "V025 V025")>
    <InlineData("001", "7002", "V025")>
    Sub BranchAndCardAreCheckedTogether(ByVal strBr As String, ByVal strDDC As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_DDCPosting().FnKeyvaldtn("s1", Upload(strBr, strDDC)))
        AssertAnswer(strMsgs, New BL_DDCUpLoad().FnKeyvaldtn("s1", Upload(strBr, strDDC)))
        AssertAnswer(strMsgs, New BL_DDCTxtFleGen().FnKeyvaldtn("s1", Card("E", strBr, strDDC)))
    End Sub

    ' A card stored with status Live is live, for the shared card check and for the one card a customer.
    <Fact>
    Sub CardStoredAsLiveIsLive()
        AssertAnswer("", New BL_DDCPosting().FnKeyvaldtn("s1", Upload("001", "7003")))
        AssertAnswer("V023", New BL_DDCEnty().FnRecordValdtion("s1", Entry("N", "C704", "7101", "16/12/2026", "", "L")))
    End Sub

    ' One screen instance serves call after call: a failed key check or a duplicate found does
    ' not fail the next, valid, upload.
    <Fact>
    Sub AnEarlierFailureDoesNotStay()
        Dim objPost As New BL_DDCPosting, objUp As New BL_DDCUpLoad
        AssertAnswer("V025", objPost.FnKeyvaldtn("s1", Upload("001", "7002")))
        AssertAnswer("", objPost.FnKeyvaldtn("s1", Upload("001", "7001")))
        AssertAnswer("V017", objUp.FnChkExists("s1", Upload("001", "7001", "1")))
        AssertAnswer("", objUp.FnKeyvaldtn("s1", Upload("001", "7001")))
    End Sub

    ' The text file screen checks only under tag E, and skips an empty card number.
    <Theory>
    <InlineData("E", "001", "", "")>
    <InlineData("E", "003", "", "V025")>
    <InlineData("N", "003", "7999", "")>
    Sub TextFileChecksOnlyWhatIsGiven(ByVal strTag As String, ByVal strBr As String, ByVal strDDC As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_DDCTxtFleGen().FnKeyvaldtn("s1", Card(strTag, strBr, strDDC)))
    End Sub

    ' Card 7001 at 001: serial 1 uploaded today, 2 uploaded and posted today, 3 both yesterday.
    <Theory>
    <InlineData("001", "1", "V017", "")>
    <InlineData("001", "2", "V017", "V017")>
    <InlineData("001", "3", "", "")>
    <InlineData("002", "1", "", "")>
    Sub DuplicatesAreByBranchCardSerialAndDay(ByVal strBr As String, ByVal strSLNo As String, ByVal strUpLoadMsgs As String, ByVal strPostMsgs As String)
        AssertAnswer(strUpLoadMsgs, New BL_DDCUpLoad().FnChkExists("s1", Upload(strBr, "7001", strSLNo)))
        AssertAnswer(strPostMsgs, New BL_DDCPosting().FnChkExists("s1", Upload(strBr, "7001", strSLNo)))
    End Sub

End Class
