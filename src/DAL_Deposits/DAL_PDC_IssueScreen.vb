Namespace DAL_Deposits
    ''' <summary>
    ''' Checks for the post-dated cheque screen (BL_PDC_IssueScreen).
    ''' </summary>
    Public Class DAL_PDC_IssueScreen

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objBLVldn As New clsBLBusnValidation

        ''' <summary>"-1" when the product exists, else "0".</summary>
        Public Function FnPrdIDchk(ByVal struniqueid As String, ByVal strPrdID As String) As String
            Return If(objBLVldn.Fn_sSelProductName(struniqueid, strPrdID) <> "", "-1", "0")
        End Function

        ''' <summary>"-1" when the account exists at the branch under the product, else "0".</summary>
        Public Function FnAcctIDchk(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return If(objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID) <> "", "-1", "0")
        End Function

        ''' <summary>(0) "1" and (1) the account's post-dated cheques when it has any, else (0) "0".</summary>
        Public Function FnchkFlds(ByVal struniqueid As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strPrdID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPDC", "SELECT BrID, PrdId, AcctID, ChqNo, strftime('%d/%m/%Y', ChqDate) AS ChqDate, ChqAmt FROM SAM_tPDC " &
                "WHERE BrID = @p0 AND PrdId = @p1 AND AcctID = @p2 ORDER BY SAM_tPDC.ChqDate, ChqNo", strBrID, strPrdID, strAcctID), "1", "0")
        End Function

    End Class
End Namespace
