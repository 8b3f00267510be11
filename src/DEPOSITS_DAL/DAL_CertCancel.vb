Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Lookups for the certificate cancellation screen: the branch, the receipt forms issued to it
    ''' and the instrument cancellations recorded.
    ''' </summary>
    Public Class DAL_CertCancel

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objBLVldn As New clsBLBusnValidation

        ''' <summary>The branch name, "" when the branch is not found.</summary>
        Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String
            Return objBLVldn.Fn_sSelBrName(struniqueid, strBrID)
        End Function

        ''' <summary>(0) "1" when the receipt form was issued to the branch for the instrument type, else "0".</summary>
        Public Function FnChkRecptno(ByVal struniqueid As String, ByVal strBrID As String, ByVal strInvType As String, ByVal strReceiptNo As String) As String()
            Dim strFound As String = objWELNONO.FnGetValue("SELECT 1 FROM DEP_tInstrIssDetl WHERE BrID = @p0 AND InvType = @p1 AND ReceiptNo = @p2",
                strBrID, strInvType, strReceiptNo)
            Return New String() {If(strFound = "", "0", "1"), ""}
        End Function

        ''' <summary>(0) "1" and (1) the cancellation record's XML when it is recorded, else (0) "0".</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strReceiptNo As String, ByVal strChqNo As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tInstrCancDetl",
                "SELECT BrID, InvType, AcctId, ReceiptNo, ChqNo, strftime('%d/%m/%Y', CancDt) AS CancDt FROM DEP_tInstrCancDetl " &
                "WHERE BrID = @p0 AND AcctId = @p1 AND ReceiptNo = @p2 AND ChqNo = @p3", strBrID, strAcctID, strReceiptNo, strChqNo), "1", "0")
        End Function

        ''' <summary>The same check for view mode.</summary>
        Public Function FnChkRecordss(ByVal struniqueid As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strReceiptNo As String, ByVal strChqNo As String) As String()
            Return FnChkRecords(struniqueid, strBrID, strAcctID, strReceiptNo, strChqNo)
        End Function

    End Class
End Namespace
