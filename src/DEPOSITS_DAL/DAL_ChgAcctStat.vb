Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Checks for the account status change screen: each key check answers "-1" when valid, "0" when not.
    ''' </summary>
    Public Class DAL_ChgAcctStat

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objBLVldn As New clsBLBusnValidation

        Public Function FnBrIDchk(ByVal struniqueid As String, ByVal strBrID As String) As String
            Return If(objBLVldn.Fn_sSelBrName(struniqueid, strBrID) = "", "0", "-1")
        End Function

        Public Function FnPrdIDchk(ByVal struniqueid As String, ByVal strPrdID As String) As String
            Return If(objBLVldn.Fn_sSelProductName(struniqueid, strPrdID) = "", "0", "-1")
        End Function

        ''' <summary>"-1" when the account is at the branch under the product, in any state and for any mode and role.</summary>
        Public Function FnAcctIDchk(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String,
                                    ByVal strOprTag As String, ByVal strRole As String) As String
            Return If(objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID) = "", "0", "-1")
        End Function

        ''' <summary>
        ''' (0) "-1" and (1) the account's XML when its stored state lets the mode go ahead: view (V) takes
        ''' any account; a change needs an authorised account that is not closed. Else (0) "0".
        ''' </summary>
        Public Function FnchkFlds(ByVal struniqueid As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strPrdID As String,
                                  ByVal strOprTag As String, ByVal strRole As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst",
                "SELECT BrID, PrdID, AcctID, AcctStatus, AuthStatus FROM DEP_tDepAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 " &
                "AND (@p3 = 'V' OR (AuthStatus = 'Y' AND AcctStatus <> 'C'))", strBrID, strPrdID, strAcctID, strOprTag), "-1", "0")
        End Function

    End Class
End Namespace
