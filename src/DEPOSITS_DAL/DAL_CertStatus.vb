Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Lookups for the certificate screens. A deposit receipt (ReceiptID) has its certificates in
    ''' DEP_tDupCertDetl, one row a certificate: the original, its cancellation, a duplicate, a renewal.
    ''' </summary>
    Public Class DAL_CertStatus

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objBLVldn As New clsBLBusnValidation
        Private objCertCancel As New DAL_CertCancel

        ''' <summary>The product name, "" when the product is not found.</summary>
        Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String
            Return objBLVldn.Fn_sSelProductName(struniqueid, strPrdID)
        End Function

        ''' <summary>The account id when the account is at the branch under the product, else "".</summary>
        Public Function FnChkAcctid(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>(0) "1" and (1) the receipt's certificates as XML when it has any, else (0) "0".</summary>
        Public Function FnChkCertRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strReceiptID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDupCertDetl",
                "SELECT BrID, PrdID, AcctID, ReceiptID, CertType, ReceiptNo, strftime('%d/%m/%Y', CertIssDt) AS CertIssDt, AuthStatus " &
                "FROM DEP_tDupCertDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND ReceiptID = @p3",
                strBrID, strPrdID, strAcctID, strReceiptID), "1", "0")
        End Function

        ''' <summary>(0) "1" when the receipt's certificates are all authorised, else "0" (also when it has none).</summary>
        Public Function FnChkCertApprove(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strReceiptID As String) As String()
            ' AuthStatus is Y or N, so the least is Y only when no certificate awaits authorisation.
            Dim strLeast As String = objWELNONO.FnGetValue("SELECT MIN(AuthStatus) FROM DEP_tDupCertDetl " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND ReceiptID = @p3", strBrID, strPrdID, strAcctID, strReceiptID)
            Return New String() {If(strLeast = "Y", "1", "0"), ""}
        End Function

        ''' <summary>"1" when the account has an original certificate, else "".</summary>
        Public Function FnChkRecptorigin(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return If(FnGetOriginReceiptno(struniqueid, strBrID, strPrdID, strAcctID)(0) = "-1", "1", "")
        End Function

        ''' <summary>(0) "-1" and (1) XML with the account's opening date DepEffDt, else (0) "0".</summary>
        Public Function FnSelopeningdate(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst",
                "SELECT strftime('%d/%m/%Y', DepEffDt) AS DepEffDt FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND DepEffDt IS NOT NULL", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>The receipt id when the receipt's original certificate is on record, else "".</summary>
        Public Function FnChkRecptoriginCancel(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strReceiptID As String) As String
            Return objWELNONO.FnGetValue("SELECT ReceiptID FROM DEP_tDupCertDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 " &
                "AND ReceiptID = @p3 AND CertType = 'origin'", strBrID, strPrdID, strAcctID, strReceiptID)
        End Function

        ''' <summary>The receipt id when the account's original certificate is cancelled, else "".</summary>
        Public Function FnChkOriginCancell(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objWELNONO.FnGetValue("SELECT ReceiptID FROM DEP_tDupCertDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 " &
                "AND CertType = 'Can'", strBrID, strPrdID, strAcctID)
        End Function

        ''' <summary>(0) "-1" and (1) XML with Receiptno, the receipt number allotted when the deposit was renewed, else (0) "0".</summary>
        Public Function FnChkRecptnoRenewal(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst",
                "SELECT RenewReceiptNo AS Receiptno FROM DEP_tDepAcctMst " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND RenewReceiptNo IS NOT NULL", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>(0) "-1" and (1) XML with Receiptno, the original certificate's receipt number, else (0) "0".</summary>
        Public Function FnGetOriginReceiptno(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDupCertDetl",
                "SELECT ReceiptNo AS Receiptno FROM DEP_tDupCertDetl " &
                "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND CertType = 'origin'", strBrID, strPrdID, strAcctID), "-1", "0")
        End Function

        ''' <summary>(0) "1" when the receipt form was issued to the branch for the product, else "0".</summary>
        Public Function FnChkRecptno(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strReceiptNo As String) As String()
            ' A deposit receipt form's instrument type is the product it is printed for.
            Return objCertCancel.FnChkRecptno(struniqueid, strBrID, strPrdID, strReceiptNo)
        End Function

        ''' <summary>"1" when a certificate of the branch and product already carries the receipt number, else "".</summary>
        Public Function FnChkRecptNoDup(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strReceiptNo As String) As String
            Return objWELNONO.FnGetValue("SELECT '1' FROM DEP_tDupCertDetl WHERE BrID = @p0 AND PrdID = @p1 AND ReceiptNo = @p2",
                strBrID, strPrdID, strReceiptNo)
        End Function

        ''' <summary>(0) "1" when the account is authorised, else "0".</summary>
        Public Function FnRecordApproval(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Dim strAuth As String = objWELNONO.FnGetValue("SELECT AuthStatus FROM DEP_tDepAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2",
                strBrID, strPrdID, strAcctID)
            Return New String() {If(strAuth = "Y", "1", "0"), ""}
        End Function

    End Class
End Namespace
