''' <summary>
''' Name lookups for the business layer: each answers the name, or "" when the key is not found.
''' </summary>
Public Class clsBLBusnValidation

    Private objWELNONO As New DAL_WELNONO.clsWELNONO

    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String
        Return objWELNONO.FnGetValue("SELECT BrName FROM SAM_tBrMst WHERE BrID = @p0", strBrID)
    End Function

    Public Function Fn_sSelProductName(ByVal struniqueid As String, ByVal strPrdID As String) As String
        Return objWELNONO.FnGetValue("SELECT PrdName FROM SAM_tProductMst WHERE PrdID = @p0", strPrdID)
    End Function

    ''' <summary>The account id when the account, in any status, is at the branch under the product, else "".</summary>
    Public Function Fn_SAM_sSelChkACNo(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
        Return objWELNONO.FnGetValue("SELECT AcctID FROM DEP_tDepAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
    End Function

End Class
