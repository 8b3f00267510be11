Imports WELNONO

Public Class CertificateTests

    ' A certificate row: the keys, and for record validation the type, receipt number and issue date.
    Private Function Cert(ByVal strTag As String, ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strRid As String,
                          Optional ByVal strType As String = "origin", Optional ByVal strNo As String = "3104", Optional ByVal strIssDt As String = "01/03/2026") As String
        Return Req(strTag, Tbl("DEP_tDupCertDetl", "BrID=" & strBr, "PrdID=" & strPrd, "AcctID=" & strAcct, "ReceiptID=" & strRid,
                               "CertType=" & strType, "ReceiptNo=" & strNo, "CertIssDt=" & strIssDt))
    End Function

    Private Function Cancel(ByVal strTag As String, ByVal strBr As String, ByVal strNo As String, Optional ByVal strChq As String = "3201") As String
        Return Req(strTag, Tbl("DEP_tInstrCancDetl", "BrID=" & strBr, "InvType=FD3", "ReceiptNo=" & strNo), Tbl("TBLCONTROL", "AcctId=3001", "ChqNo=" & strChq))
    End Function

    <Fact>
    Sub CertCancelPassesIssuedReceipt()
        Dim r = New BL_CertCancel().FnKeyvaldtn("s1", Cancel("N", "001", "3101"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub CertStatusPassesValidKeys()
        Dim r = New BL_CertStatus().FnKeyvaldtn("s1", Cert("N", "001", "FD3", "3001", "301"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub PrematurePassesValidKeys()
        Dim r = New BL_PREmeturetitycalculation().FnKeyvaldtn("s1", Cert("N", "001", "FD3", "3001", "301"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub CertStatusPassesNewOriginal()
        Dim r = New BL_CertStatus().FnRecordValidation("s1", Cert("NC", "001", "FD3", "3003", "303"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub PrematurePassesNewOriginal()
        Dim r = New BL_PREmeturetitycalculation().FnRecordValidation("s1", Cert("NC", "001", "FD3", "3003", "303"))
        AssertAnswer("", r)
    End Sub

    ' New: the receipt form must have been issued to the branch; modify and view: the cancellation
    ' record must exist, and then it is the answer.
    <Theory>
    <InlineData("N", "001", "3199", "3201", "0", "V002")>
    <InlineData("N", "999", "3101", "3201", "0", "V002 V002")>
    <InlineData("M", "001", "3106", "3201", "1", "")>
    <InlineData("V", "001", "3106", "3201", "1", "")>
    <InlineData("M", "001", "3106", "3299", "0", "V017")>
    <InlineData("V", "001", "3105", "3201", "0", "V017")>
    Sub CancellationChecks(ByVal strTag As String, ByVal strBr As String, ByVal strNo As String, ByVal strChq As String, ByVal strStatus As String, ByVal strMsgs As String)
        Dim r = New BL_CertCancel().FnKeyvaldtn("s1", Cancel(strTag, strBr, strNo, strChq))
        Assert.Equal(strStatus, r(0))
        Assert.Equal(strMsgs, Msgs(r(1)))
        If strStatus = "1" Then Assert.Contains("<CancDt>01/02/2026</CancDt>", r(1))
    End Sub

    ' Every key check runs; outside mode N the receipt's record must exist, and in mode M it must
    ' still await authorisation. The last rows fail outside mode N, where the premature screen
    ' lost the key failures (the branch alone, with the record found).
    <Theory>
    <InlineData("N", "003", "FD3", "3001", "301", "V002 V015")>
    <InlineData("V", "001", "FD3", "3001", "301", "")>
    <InlineData("M", "001", "FD3", "3002", "302", "")>
    <InlineData("M", "001", "FD3", "3001", "301", "V194")>
    <InlineData("M", "001", "FD3", "3001", "399", "V017")>
    <InlineData("V", "999", "XX3", "3009", "301", "V002 V009 V015 V017")>
    <InlineData("V", "003", "FD3", "3005", "305", "V002")>
    Sub KeysAreCheckedTogether(ByVal strTag As String, ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strRid As String, ByVal strMsgs As String)
        For Each r In {New BL_CertStatus().FnKeyvaldtn("s1", Cert(strTag, strBr, strPrd, strAcct, strRid)),
                       New BL_PREmeturetitycalculation().FnKeyvaldtn("s1", Cert(strTag, strBr, strPrd, strAcct, strRid))}
            AssertAnswer(strMsgs, r)
        Next
    End Sub

    ' Each type's rule, good and broken, then the receipt number (issued, unused) and the account's
    ' authorisation. MC skips the checks against the record being changed.
    <Theory>
    <InlineData("NC", "origin", "3003", "303", "3104", "28/02/2026", "V005")>
    <InlineData("NC", "origin", "3001", "301", "3104", "01/03/2026", "V101")>
    <InlineData("MC", "origin", "3001", "301", "3101", "01/03/2026", "")>
    <InlineData("NC", "Dup", "3002", "302", "3104", "01/03/2026", "")>
    <InlineData("NC", "Dup", "3001", "301", "3104", "01/03/2026", "V192")>
    <InlineData("NC", "Dup", "3001", "399", "3104", "01/03/2026", "V102")>
    <InlineData("NC", "Renew", "3001", "301", "3103", "01/03/2026", "")>
    <InlineData("NC", "Renew", "3001", "301", "3104", "01/03/2026", "V102")>
    <InlineData("NC", "Can", "3001", "301", "3101", "01/03/2026", "")>
    <InlineData("NC", "Can", "3001", "301", "3104", "01/03/2026", "V193")>
    <InlineData("NC", "origin", "3003", "303", "3199", "01/03/2026", "V002")>
    <InlineData("NC", "origin", "3003", "303", "3101", "01/03/2026", "V023")>
    <InlineData("NC", "origin", "3004", "304", "3104", "01/03/2026", "V195")>
    Sub RecordRules(ByVal strTag As String, ByVal strType As String, ByVal strAcct As String, ByVal strRid As String, ByVal strNo As String, ByVal strIssDt As String, ByVal strMsgs As String)
        Dim strReq As String = Cert(strTag, "001", "FD3", strAcct, strRid, strType, strNo, strIssDt)
        For Each r In {New BL_CertStatus().FnRecordValidation("s1", strReq), New BL_PREmeturetitycalculation().FnRecordValidation("s1", strReq)}
            AssertAnswer(strMsgs, r)
        Next
    End Sub

End Class
