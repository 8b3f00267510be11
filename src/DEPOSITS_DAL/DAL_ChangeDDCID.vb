Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Checks for the DDC id change on an instalment ledger header (DEP_tInstLdgrHdr).
    ''' </summary>
    Public Class DAL_ChangeDDCID

        Private objWELNONO As New DAL_WELNONO.clsWELNONO

        ''' <summary>The DDC id when a ledger of the branch has it, else "".</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strDDCID As String) As String
            Return objWELNONO.FnGetValue("SELECT DDCID FROM DEP_tInstLdgrHdr WHERE BrID = @p0 AND DDCID = @p1", strBrID, strDDCID)
        End Function

        ''' <summary>"1" when the ledger of the branch, product, account and instalment group exists, "0" when not.</summary>
        Public Function FnChkDDCID(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strInsGrpID As String) As String
            Return objWELNONO.FnGetValue("SELECT COUNT(*) FROM DEP_tInstLdgrHdr WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND InsGrpID = @p3",
                strBrID, strPrdID, strAcctID, strInsGrpID)
        End Function

    End Class
End Namespace
