Imports WELNONO.BL_DEPOSITS

Public Class RateTests

    Private Const Caption As String = "<CAPTIONS><SAM_tPrdChrgDetl><DurSlabID>Duration slab</DurSlabID><AmtSlabID>Amount slab</AmtSlabID></SAM_tPrdChrgDetl></CAPTIONS>"

    ' Runs a rate or charge screen (IR, FRW, SPL, CHG) on its header: strOther replaces its second
    ' key (rate type, borrower, special rate, charge); strTypes the Dur,Amt,Perc slab types; each
    ' grid row "Dur,Amt,Perc" slab ids.
    Private Function Run(ByVal strScreen As String, ByVal strTag As String, Optional ByVal strPrd As String = "FD9", Optional ByVal strOther As String = "",
                         Optional ByVal strEffDt As String = "20/01/2027", Optional ByVal strTypes As String = "Duration,Amount,", Optional ByVal strRows As String = "D91,A91,0") As String()
        Dim t() As String = strTypes.Split(","c)
        Dim strGrid As String = Grid(strRows.Split(";"c).Select(Function(r) Tbl("Row", "DurSlabID=" & r.Split(","c)(0), "AmtSlabID=" & r.Split(","c)(1), "PercSlabID=" & r.Split(","c)(2))).ToArray())
        Dim Oth = Function(s As String) If(strOther = "", s, strOther)
        Select Case strScreen
            Case "IR"
                Return New BL_IntRateDetail With {.ScrXmlCaption = Caption}.FnRecValdtn("s1", Req(strTag, Tbl("SAM_tPrdIRHdr", "PrdID=" & strPrd, "CyID=INR", "IRType=" & Oth("F"), "EffDate=" & strEffDt,
                    "DurSlabType=" & t(0), "AmtSlabType=" & t(1), "PerSlabType=" & t(2)), Tbl("TBLCONTROL", "GrdIRDET_GrdXml=" & strGrid)))
            Case "FRW"
                Return New BL_FRWIntRateDetail().FnRecValdtn("s1", Req(strTag, Tbl("Ref_tFRWPrdIRHdr", "RefID=" & strPrd, "BorrwID=" & Oth("B91"), "ClaimNo=CL91", "CyID=INR", "IRType=F", "EffDate=" & strEffDt,
                    "DurSlabType=" & t(0), "AmtSlabType=" & t(1), "PerSlabType=" & t(2)), Tbl("TBLCONTROL", "GrdIRDET_GrdXml=" & strGrid)))
            Case "SPL"
                Return New BL_SplRateDetl().FnRecValdtn("s1", Req(strTag, Tbl("SAM_tPrdSPLRates", "SplRateID=" & Oth("SR91"), "PrdID=" & strPrd, "EffDate=" & strEffDt)))
            Case Else
                Return New BL_ProdCharges With {.ScrXmlCaption = Caption}.FnRecValdtn("s1", Req(strTag, Tbl("SAM_tPrdChrgHdr", "PrdID=" & strPrd, "CyID=INR", "ChrgID=" & Oth("CH91"),
                    "DurSlabType=" & t(0), "AmtSlabType=" & t(1), "PercSlabType=" & t(2)), Tbl("TBLCONTROL", "ChargeDetails_GrdXml=" & strGrid)))
        End Select
    End Function

    ' These screens answer bare MESSAGE elements, so they are wrapped before reading.
    Private Function Ids(ByVal r() As String) As String
        Return Msgs("<R>" & r(1) & "</R>")
    End Function

    <Fact>
    Sub IntRatePassesNewRate()
        Dim r = Run("IR", "NC")
        Assert.Equal("-1", r(0))
        Assert.Equal("", Ids(r))
    End Sub

    <Fact>
    Sub FRWIntRatePassesChangedRate()
        Dim r = Run("FRW", "MC")
        Assert.Equal("1", r(0))
        Assert.Equal("", Ids(r))
    End Sub

    <Fact>
    Sub SplRateFindsStoredRate()
        Dim r = Run("SPL", "V")
        Assert.Equal("1", r(0))
        Assert.Equal("V023", Ids(r))
    End Sub

    <Fact>
    Sub SplRateRecordValidationGivesTheRequestBack()
        Dim r = New BL_SplRateDetl().FnRecordValidation("s1", Req("NC", Tbl("SAM_tPrdSPLRates", "SplRateID=SR91", "PrdID=FD9")))
        Assert.Equal("-1", r(0))
        Assert.Contains("<SplRateID>SR91</SplRateID>", r(1))
    End Sub

    <Fact>
    Sub ProdChargesPassesNewCharge()
        Dim r = Run("CHG", "NC")
        Assert.Equal("-1", r(0))
        Assert.Equal("", Ids(r))
    End Sub

    ' The grid must agree with the header's slab types, then every slab id must be a stored slab of
    ' its column's type, one message an unknown id (FRW fails without messages).
    <Theory>
    <InlineData("MC", "Duration,Amount,", "D91,A91,0;D91,A91,", "1", "", "")>
    <InlineData("NC", "Duration,,", "D91,A91,", "0", "V108", "")>
    <InlineData("NC", ",,Percentage", "D91,A91,P91", "0", "V108", "")>
    <InlineData("NC", "Duration,Amount,", "D99,A91,;D99,A91,", "0", "V025", "Invalid Duration slab D99")>
    <InlineData("NC", "Duration,Amount,", "A91,D91,", "0", "V025 V025", "Invalid Amount slab D91")>
    Sub SlabGridIsChecked(ByVal strTag As String, ByVal strTypes As String, ByVal strRows As String, ByVal strStatus As String, ByVal strMsgs As String, ByVal strText As String)
        For Each strScreen In {"IR", "FRW", "CHG"}
            Dim r = Run(strScreen, strTag, strTypes:=strTypes, strRows:=strRows)
            Assert.Equal(strStatus, r(0))
            Assert.Equal(If(strScreen = "FRW", strMsgs.Replace("V025", "").Trim(), strMsgs), Ids(r))
            If strScreen <> "FRW" Then Assert.Contains(strText, r(1) & "")
        Next
    End Sub

    ' Other tags look for the rate stored at the effective date (20/01/2027 under the stored key):
    ' none from that date on, only a later one, or that one.
    <Theory>
    <InlineData("25/01/2027", "", "-1", "V017")>
    <InlineData("10/01/2027", "", "0", "V004")>
    <InlineData("20/01/2027", "", "1", "V023")>
    <InlineData("10/01/2027", "OTHER", "-1", "V017")>
    Sub StoredRateIsFoundByEffectiveDate(ByVal strEffDt As String, ByVal strOther As String, ByVal strStatus As String, ByVal strMsgs As String)
        For Each strScreen In {"IR", "FRW", "SPL"}
            Dim r = Run(strScreen, "N", strOther:=If(strScreen = "SPL" And strOther <> "", "SR92", strOther), strEffDt:=strEffDt)
            Assert.Equal(strStatus, r(0))
            Assert.Equal(strMsgs, Ids(r))
            If strStatus = "0" Then Assert.Contains(": 20/01/2027", r(1))
        Next
    End Sub

    ' Unknown product, special rate or charge; and the charge stored for product and currency.
    <Theory>
    <InlineData("IR", "N", "XX9", "", "0", "V025 V017")>
    <InlineData("IR", "NC", "XX9", "", "0", "V025")>
    <InlineData("FRW", "MC", "XX9", "", "0", "V025")>
    <InlineData("SPL", "N", "XX9", "", "0", "V025 V017")>
    <InlineData("SPL", "N", "FD9", "SR99", "0", "V025 V017")>
    <InlineData("CHG", "NC", "XX9", "CH99", "0", "V025 V025")>
    <InlineData("CHG", "N", "FD9", "", "1", "V023")>
    <InlineData("CHG", "N", "FD9", "CH92", "-1", "V017")>
    Sub KeysAreChecked(ByVal strScreen As String, ByVal strTag As String, ByVal strPrd As String, ByVal strOther As String, ByVal strStatus As String, ByVal strMsgs As String)
        Dim r = Run(strScreen, strTag, strPrd, strOther)
        Assert.Equal(strStatus, r(0))
        Assert.Equal(strMsgs, Ids(r))
    End Sub

    ' A request the screen can't be checked on is an error for the caller, not an empty answer.
    <Fact>
    Sub ABrokenRequestIsAnError()
        Assert.ThrowsAny(Of Exception)(Function() New BL_IntRateDetail().FnRecValdtn("s1", Req("NC")))
        Assert.ThrowsAny(Of Exception)(Function() New BL_FRWIntRateDetail().FnRecValdtn("s1", Req("NC")))
        Assert.ThrowsAny(Of Exception)(Function() New BL_SplRateDetl().FnRecValdtn("s1", Req("N")))
        Assert.ThrowsAny(Of Exception)(Function() New BL_ProdCharges().FnRecValdtn("s1", Req("NC")))
    End Sub

End Class
