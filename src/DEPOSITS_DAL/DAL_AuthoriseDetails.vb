Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Checks for the authorised-signatory screen: the account's keys, the number of signatories the
    ''' account takes, the signatories stored for it and the customers the screen names.
    ''' </summary>
    Public Class DAL_AuthoriseDetails

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBLVldn As New clsBLBusnValidation

        ' The grid columns that hold a customer id: a signatory's (AuthID) or a joint holder's (JntHldrID).
        Private Shared ReadOnly arrCusCols() As String = {"AuthID", "JntHldrID"}

        ''' <summary>(0) "1" and (1) the branch name, or (0) "0" when the branch is missing.</summary>
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
            Return FnFound(objBLVldn.Fn_sSelBrName(struniqueid, strBrID))
        End Function

        ''' <summary>(0) "1" and (1) the product name, or (0) "0" when the product is missing.</summary>
        Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return FnFound(objBLVldn.Fn_sSelProductName(struniqueid, strPrdID))
        End Function

        ''' <summary>(0) "1" and (1) the account id, or (0) "0" when the account is missing.</summary>
        Public Function FnChkAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return FnFound(objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID))
        End Function

        ''' <summary>(0) "-1" and (1) XML with NoofAllowpersn when the account takes signatories, else (0) "0".</summary>
        Public Function FuncSelNoofAuthperson(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst", "SELECT NoofAllowpersn FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND NoofAllowpersn > 0", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>(0) "1" and (1) the account's stored signatories as XML, or (0) "0" when none is stored.</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tAuthoriseDetl", "SELECT BrID, PrdID, AcctID, AuthID, AuthAddress FROM DEP_tAuthoriseDetl " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 ORDER BY AuthID", strBrID, strPrdID, strAcctID), "1", "0")
        End Function

        ''' <summary>The customer's name when the id is a customer, else "".</summary>
        Public Function FnChkAuthID(ByVal struniqueid As String, ByVal strAuthID As String) As String
            Return objWELNONO.FnGetValue("SELECT CusName FROM CUS_tCusMst WHERE CusID = @p0", strAuthID)
        End Function

        ''' <summary>
        ''' Checks a grid's customer ids (signatories or joint holders) row by row: (0) "0" and (1) one
        ''' error row (V002, the column, the id) for each id that is not a customer, else (0) "-1".
        ''' </summary>
        Public Function FnChkCusID(ByVal struniqueid As String, ByVal strGridXML As String) As String()
            Dim dtErr As DataTable = objWELNONO.FnNewErrTable()
            Dim dsGrid As DataSet = objTTDev.FnXMLToDS(strGridXML)
            For Each dtGrid As DataTable In dsGrid.Tables
                For Each strCol As String In arrCusCols.Where(Function(c) dtGrid.Columns.Contains(c))
                    For Each row As DataRow In dtGrid.Rows
                        If FnChkAuthID(struniqueid, row(strCol).ToString()) = "" Then dtErr.Rows.Add("V002", strCol, row(strCol).ToString())
                    Next
                Next
            Next
            Return objWELNONO.FnAnswer(dtErr, "0", "-1")
        End Function

        Private Function FnFound(ByVal strValue As String) As String()
            Return If(strValue = "", New String() {"0", ""}, New String() {"1", strValue})
        End Function

    End Class
End Namespace
