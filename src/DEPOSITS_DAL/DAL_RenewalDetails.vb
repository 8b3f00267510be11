Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Lookups for the deposit renewal screen (BL_RenewalDetails): whether an old account may be
    ''' renewed, and its renewal record.
    ''' </summary>
    Public Class DAL_RenewalDetails

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objBLVldn As New clsBLBusnValidation

        ''' <summary>The product's name, "" when it is not found.</summary>
        Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String
            Return objBLVldn.Fn_sSelProductName(struniqueid, strPrdID)
        End Function

        ''' <summary>"1" when the old account's renewal is already authorised, else "0".</summary>
        Public Function FnsModifyApproveChk(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return If(objWELNONO.FnGetValue("SELECT 1 FROM DEP_tRenewalDetails WHERE BrID = @p0 AND PrdID = @p1 AND OldAcctID = @p2 AND AuthStatus = 'Y'",
                strBrID, strPrdID, strAcctID) = "", "0", "1")
        End Function

        ''' <summary>The account id when the account is open, authorised and not yet renewed, else "".</summary>
        Public Function FnChkAcctidRenewed(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objWELNONO.FnGetValue("SELECT a.AcctID FROM DEP_tDepAcctMst a WHERE a.BrID = @p0 AND a.PrdID = @p1 AND a.AcctID = @p2 " &
                "AND a.AcctStatus = 'O' AND a.AuthStatus = 'Y' AND NOT EXISTS (SELECT 1 FROM DEP_tRenewalDetails r " &
                "WHERE r.BrID = a.BrID AND r.PrdID = a.PrdID AND r.OldAcctID = a.AcctID)", strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>The account id when the account has matured by the business date (dd/MM/yyyy), else "".</summary>
        Public Function Fn_AcctNotMatured(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String
            Return objWELNONO.FnGetValue("SELECT AcctID FROM DEP_tDepAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND MatDt <= @p3",
                strBrID, strPrdID, strAcctID, objWELNONO.FnToISODate(strBusnDt))
        End Function

        ''' <summary>The old account id when its renewal record exists, else "".</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strMnuID As String) As String
            Return objWELNONO.FnGetValue("SELECT OldAcctID FROM DEP_tRenewalDetails WHERE BrID = @p0 AND PrdID = @p1 AND OldAcctID = @p2",
                strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>The account id when the account may be renewed and has matured by the business date, else "".</summary>
        Public Function FnChkRenewAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String
            If FnChkAcctidRenewed(struniqueid, strBrID, strPrdID, strAcctID) = "" Then Return ""
            Return Fn_AcctNotMatured(struniqueid, strBrID, strPrdID, strAcctID, strBusnDt)
        End Function

    End Class
End Namespace
