Public Class ProductTests

    Private Function Product(ByVal strMode As String, ByVal strPrd As String, Optional ByVal strDesc As String = "NEW EIGHT", Optional ByVal strTopLvl As String = "FD1",
                             Optional ByVal strIntParam As String = "<ROOT/>", Optional ByVal strMin As String = "1", Optional ByVal strMax As String = "2") As String
        Return Req(strMode, Tbl("SAM_tProductMst", "PrdID=" & strPrd, "PrdShrtDesc=" & strDesc, "PrdTopLvl=" & strTopLvl),
                   Tbl("TBLCONTROL", "intparam=" & strIntParam), Tbl("SAM_tPrdParams", "MinIntSpread=" & strMin, "MaxIntSpread=" & strMax))
    End Function

    <Fact>
    Sub KeyValidationPassesNewProduct()
        Dim r = New BL_ProductEntity().FnKeyvaldtn("s1", Product("N", "NEW8"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub RecordValidationPassesValidProduct()
        Dim r = New BL_ProductEntity().FnRecordValidation("s1", Product("N", "NEW8"))
        AssertAnswer("", r)
    End Sub

    ' A new id must be unused; modify and view need a stored product.
    <Theory>
    <InlineData("N", "FD8", "V023")>
    <InlineData("M", "FD8", "")>
    <InlineData("V", "XX8", "V002")>
    Sub KeyValidationByMode(ByVal strMode As String, ByVal strPrd As String, ByVal strMsgs As String)
        Dim r = New BL_ProductEntity().FnKeyvaldtn("s1", Product(strMode, strPrd))
        AssertAnswer(strMsgs, r)
    End Sub

    ' The short description may not be another product's (in M the product's own is allowed).
    ' A top level must be a stored product and brings the interest parameter and spread checks;
    ' without one they are skipped. GC takes an unused id as N does.
    <Theory>
    <InlineData("N", "NEW8", "FD EIGHT", "FD1", "<ROOT/>", "1", "2", "V008")>
    <InlineData("M", "FD8", "FD EIGHT", "FD1", "<ROOT/>", "1", "2", "")>
    <InlineData("N", "NEW8", "NEW EIGHT", "ZZ8", "<ROOT/>", "1", "2", "V010")>
    <InlineData("N", "NEW8", "NEW EIGHT", "FD1", "", "1", "2", "V001")>
    <InlineData("N", "NEW8", "NEW EIGHT", "FD1", "<ROOT/>", "3", "2", "V006")>
    <InlineData("N", "NEW8", "NEW EIGHT", "", "", "3", "2", "")>
    <InlineData("GC", "FD8", "NEW EIGHT", "FD1", "<ROOT/>", "1", "2", "V023")>
    Sub RecordRules(ByVal strMode As String, ByVal strPrd As String, ByVal strDesc As String, ByVal strTopLvl As String,
                    ByVal strIntParam As String, ByVal strMin As String, ByVal strMax As String, ByVal strMsgs As String)
        Dim r = New BL_ProductEntity().FnRecordValidation("s1", Product(strMode, strPrd, strDesc, strTopLvl, strIntParam, strMin, strMax))
        AssertAnswer(strMsgs, r)
    End Sub

End Class
