Namespace DEP_DAL
    ''' <summary>
    ''' Checks for the lien-marking screen. The group id is the product group the screen works on:
    ''' only products of that group (SAM_tProductMst.GroupID) and their accounts are valid.
    ''' </summary>
    Public Class DAL_LienMarking

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBLVldn As New clsDALBusnValidation
        Private Shared ReadOnly Cinfo As New CultureInfo("hi-IN", True)

        ''' <summary>(0) "1" and (1) the product as XML when it is of the group, else (0) "0".</summary>
        Public Function FnPrdIDchk(ByVal struniqueid As String, ByVal strPrdID As String, ByVal strGroupID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tProductMst", "SELECT PrdID, PrdName FROM SAM_tProductMst " &
                "WHERE PrdID = @p0 AND GroupID = @p1", strPrdID, strGroupID), "1", "0")
        End Function

        ''' <summary>(0) "1" when the account exists under a product of the group, else (0) "0".</summary>
        Public Function FnAcctIDchk(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strGroupID As String) As String()
            If FnPrdIDchk(struniqueid, strPrdID, strGroupID)(0) = "1" AndAlso objBLVldn.Fn_SAM_sSelAcctID(struniqueid, strBrID, strPrdID, strAcctID) <> "" Then
                Return New String() {"1", strAcctID}
            End If
            Return New String() {"0", ""}
        End Function

        ''' <summary>(0) "1" and (1) the liens stored on the account as XML, or (0) "0" when there is none.</summary>
        Public Function FnChkKyFlds_DEP(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strGroupID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tLienRefDet", "SELECT l.BrID, l.PrdID, l.AcctID, l.LienRefNo, l.LienAmt, " &
                "strftime('%d/%m/%Y', l.LienDt) AS LienDt FROM SAM_tLienRefDet l JOIN SAM_tProductMst p ON p.PrdID = l.PrdID " &
                "WHERE l.BrID = @p0 AND l.PrdID = @p1 AND l.AcctID = @p2 AND p.GroupID = @p3 ORDER BY l.LienRefNo",
                strBrID, strPrdID, strAcctID, strGroupID), "1", "0")
        End Function

        ''' <summary>
        ''' Checks the lien grid row by row: a lien amount must be a number above nought and a lien date
        ''' a date (day first). (0) "1" and (1) one error row (V002, the column, the value) per bad
        ''' entry, else (0) "-1". The row checks do not depend on the group.
        ''' </summary>
        Public Function FNchkLienDetails(ByVal struniqueid As String, ByVal strGridXML As String, ByVal strGroupID As String) As String()
            Dim dtErr As DataTable = objWELNONO.FnNewErrTable()
            Dim dsGrid As DataSet = objTTDev.FnXMLToDS(strGridXML)
            For Each dtGrid As DataTable In dsGrid.Tables
                For Each row As DataRow In dtGrid.Rows
                    Dim dblAmt As Double, dtLien As Date
                    Dim strAmt As String = If(dtGrid.Columns.Contains("LienAmt"), row("LienAmt").ToString(), "")
                    Dim strDt As String = If(dtGrid.Columns.Contains("LienDt"), row("LienDt").ToString(), "")
                    If Not (Double.TryParse(strAmt, NumberStyles.Number, CultureInfo.InvariantCulture, dblAmt) AndAlso dblAmt > 0) Then dtErr.Rows.Add("V002", "LienAmt", strAmt)
                    If Not Date.TryParse(strDt, Cinfo, DateTimeStyles.None, dtLien) Then dtErr.Rows.Add("V002", "LienDt", strDt)
                Next
            Next
            Return objWELNONO.FnAnswer(dtErr, "1", "-1")
        End Function

    End Class
End Namespace
