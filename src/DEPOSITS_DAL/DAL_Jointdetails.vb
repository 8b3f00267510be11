Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Checks for the joint-holder screen: the account's keys and type, the joint holders stored for
    ''' it and the customers the screen names. The key and customer checks are the signatory screen's.
    ''' </summary>
    Public Class DAL_Jointdetails

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objAuthDAL As New DAL_AuthoriseDetails

        ''' <summary>(0) "1" and (1) the branch name, or (0) "0" when the branch is missing.</summary>
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
            Return objAuthDAL.Fn_sSelBrName(struniqueid, strBrID)
        End Function

        ''' <summary>(0) "1" and (1) the product name, or (0) "0" when the product is missing.</summary>
        Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return objAuthDAL.Fn_sSelPrID(struniqueid, strPrdID)
        End Function

        ''' <summary>(0) "1" and (1) the account id, or (0) "0" when the account is missing.</summary>
        Public Function FnChkAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objAuthDAL.FnChkAcctid(struniqueid, strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>
        ''' (0) "-1" and (1) XML with Acctype when the account takes joint holders; (0) "0" when it is
        ''' missing or single (AccType SIN or none).
        ''' </summary>
        Public Function FuncSelAcctype(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst", "SELECT AccType AS Acctype FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND COALESCE(AccType, '') NOT IN ('', 'SIN')", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>(0) "-1" and (1) XML with the account's CusID and Acctype, or (0) "0" when the account is missing.</summary>
        Public Function FuncSelCusID(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst", "SELECT CusID, AccType AS Acctype FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>(0) "1" and (1) the account's stored joint holders as XML, or (0) "0" when none is stored.</summary>
        Public Function FnChkJointRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepJointHldrDetl", "SELECT BrID, PrdID, AcctID, JntHldrID, JNADD FROM DEP_tDepJointHldrDetl " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 ORDER BY JntHldrID", strBrID, strPrdID, strAcctID), "1", "0")
        End Function

        ''' <summary>The customer's name when the joint holder id is a customer, else "".</summary>
        Public Function FnChkJointID(ByVal struniqueid As String, ByVal strJntHldrID As String) As String
            Return objAuthDAL.FnChkAuthID(struniqueid, strJntHldrID)
        End Function

        ''' <summary>The grid's customer ids checked row by row, as the signatory screen checks them.</summary>
        Public Function FnChkCusID(ByVal struniqueid As String, ByVal strGridXML As String) As String()
            Return objAuthDAL.FnChkCusID(struniqueid, strGridXML)
        End Function

    End Class
End Namespace
