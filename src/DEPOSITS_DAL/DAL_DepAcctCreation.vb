Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Lookups for the deposit account opening screen (BL_FDAcctCreation): keys, the customer, the
    ''' guardian, nominees, the DDC number and the product's parameters.
    ''' </summary>
    Public Class DAL_DepAcctCreation

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBLVldn As New clsBLBusnValidation

        ''' <summary>The product's name, "" when it is not found.</summary>
        Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String
            Return objBLVldn.Fn_sSelProductName(struniqueid, strPrdID)
        End Function

        ''' <summary>The branch's name, "" when it is not found.</summary>
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String
            Return objBLVldn.Fn_sSelBrName(struniqueid, strBrID)
        End Function

        ''' <summary>The account id when the account exists at the branch under the product, else "".</summary>
        Public Function FnChkAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>The account id when the account exists and is not frozen, "" when it is frozen or missing.</summary>
        Public Function FnChkFreezeAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objWELNONO.FnGetValue("SELECT AcctID FROM DEP_tDepAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND AcctStatus <> 'F'",
                strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>The account id when the account's record exists (to view or modify), else "".</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strMnuID As String) As String
            Return FnChkAcctid(struniqueid, strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>(0) "-1" and (1) XML with the GroupID (SB, NOSB, RD, FD) of the products the screen opens, else (0) "0".</summary>
        Public Function FnGetGroupID(ByVal struniqueid As String, ByVal strScrID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tScrGroup", "SELECT GroupID FROM DEP_tScrGroup WHERE ScrID = @p0", strScrID), "-1", "0")
        End Function

        ''' <summary>(0) "-1" and (1) the accounts' XML when the customer already holds an account not closed under the product at the branch, else (0) "0".</summary>
        Public Function FnchkCustomer(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strCusID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst", "SELECT AcctID FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND CusID = @p2 AND AcctStatus <> 'C'", strBrID, strPrdID, strCusID), "-1", "0")
        End Function

        ''' <summary>The guardian's customer id when the guardian is a customer of the branch, else "".</summary>
        Public Function FnChkGuardCusID(ByVal struniqueid As String, ByVal strGuardBrID As String, ByVal strGuardID As String) As String
            Return objWELNONO.FnGetValue("SELECT CusID FROM CUS_tCusMst WHERE BrID = @p0 AND CusID = @p1", strGuardBrID, strGuardID)
        End Function

        ''' <summary>The relation's name, "" when the relation id is not known.</summary>
        Public Function FnChkRelnID(ByVal struniqueid As String, ByVal strRelnID As String) As String
            Return objWELNONO.FnGetValue("SELECT RelnName FROM SAM_tRelnMst WHERE RelnID = @p0", strRelnID)
        End Function

        ''' <summary>
        ''' The customer id when the customer belongs to the branch, else "". A minor account
        ''' (MINACCT) takes only a customer under 18 today.
        ''' </summary>
        Public Function FnChkCusID(ByVal struniqueid As String, ByVal strBrID As String, ByVal strCusID As String, ByVal strAccType As String) As String
            Return objWELNONO.FnGetValue("SELECT CusID FROM CUS_tCusMst WHERE BrID = @p0 AND CusID = @p1 " &
                "AND (UPPER(@p2) <> 'MINACCT' OR DOB > date('now', '-18 years'))", strBrID, strCusID, strAccType)
        End Function

        ''' <summary>The card number when the DDC card is live, else "".</summary>
        Public Function FnChkDDCNo(ByVal struniqueid As String, ByVal strDDCNo As String) As String
            Return objWELNONO.FnGetValue("SELECT DDCNo FROM DEP_tDDCEntity WHERE DDCNo = @p0 AND Status = 'L'", strDDCNo)
        End Function

        ''' <summary>The customer id when the nominee is a known customer, else "".</summary>
        Public Function FnChkNominID(ByVal struniqueid As String, ByVal strNominID As String) As String
            Return objWELNONO.FnGetValue("SELECT CusID FROM CUS_tCusMst WHERE CusID = @p0", strNominID)
        End Function

        ''' <summary>(0) "-1" when the product's accounts need a DDC number, else (0) "0".</summary>
        Public Function FnGetDDCNo(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPrdParams", "SELECT IsDDCReqd FROM SAM_tPrdParams WHERE PrdID = @p0 AND IsDDCReqd = 'Y'", strPrdID), "-1", "0")
        End Function

        ''' <summary>(0) "-1" and (1) XML of one row with IsODAllowed: Y when the product allows overdraft, else N.</summary>
        Public Function Fn_sSelOdAllowed(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPrdParams", "SELECT COALESCE((SELECT IsODAllowed FROM SAM_tPrdParams WHERE PrdID = @p0), 'N') AS IsODAllowed", strPrdID), "-1", "0")
        End Function

        ''' <summary>
        ''' Checks the relation of each nominee row of the grid XML: (0) "0" and (1) one error row
        ''' (V002, NomReln, the value) per unknown relation, else (0) "-1".
        ''' </summary>
        Public Function FnChkReln(ByVal struniqueid As String, ByVal strGrdXML As String) As String()
            Dim dsGrd As DataSet = objTTDev.FnXMLToDS(strGrdXML)
            Dim dtErr As DataTable = objWELNONO.FnNewErrTable()
            If dsGrd.Tables.Count > 0 Then
                For Each row As DataRow In dsGrd.Tables(0).Rows
                    Dim strReln As String = If(dsGrd.Tables(0).Columns.Contains("NomReln"), row("NomReln").ToString(), "")
                    If FnChkRelnID(struniqueid, strReln) = "" Then dtErr.Rows.Add("V002", "NomReln", strReln)
                Next
            End If
            Return objWELNONO.FnAnswer(dtErr, "0", "-1")
        End Function

        ''' <summary>(0) "-1" when the product allows an interest deviation, else (0) "0".</summary>
        Public Function FnGetIntdev(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPrdParams", "SELECT IsIntDevAllowed FROM SAM_tPrdParams WHERE PrdID = @p0 AND IsIntDevAllowed = 'Y'", strPrdID), "-1", "0")
        End Function

        ''' <summary>(0) "-1" and (1) XML with the product's MinIntSpread and MaxIntSpread, else (0) "0".</summary>
        Public Function FnIntDivVal(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPrdParams", "SELECT MinIntSpread, MaxIntSpread FROM SAM_tPrdParams " &
                "WHERE PrdID = @p0 AND MinIntSpread IS NOT NULL AND MaxIntSpread IS NOT NULL", strPrdID), "-1", "0")
        End Function

    End Class
End Namespace
