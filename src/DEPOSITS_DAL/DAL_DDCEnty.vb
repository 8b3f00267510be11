Namespace DEPOSITS_DAL
    ''' <summary>
    ''' Lookups for the direct-debit card entry screen (BL_DDCEnty).
    ''' </summary>
    Public Class DAL_DDCEnty

        Private objWELNONO As New DAL_WELNONO.clsWELNONO

        ''' <summary>
        ''' The card's VRD number as an account at the branch: (0) "1" and the account's XML, or
        ''' (0) "0" when the branch holds no such account.
        ''' </summary>
        Public Function FnChkDDCNo(ByVal struniqueid As String, ByVal strDDCNo As String, ByVal strBrID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDepAcctMst",
                "SELECT BrID, PrdID, AcctID FROM DEP_tDepAcctMst WHERE BrID = @p0 AND AcctID = @p1", strBrID, strDDCNo), "1", "0")
        End Function

        ''' <summary>The card number when the card is held at the branch, else "".</summary>
        Public Function FnChkRecords(ByVal struniqueid As String, ByVal strBrID As String, ByVal strDDCNo As String) As String
            Return objWELNONO.FnGetValue("SELECT DDCNo FROM DEP_tDDCEntity WHERE BrID = @p0 AND DDCNo = @p1", strBrID, strDDCNo)
        End Function

        ''' <summary>"1" when the customer belongs to the branch, else "0".</summary>
        Public Function FnChkCusID(ByVal struniqueid As String, ByVal strBrID As String, ByVal strCusID As String) As String
            Return If(objWELNONO.FnGetValue("SELECT 1 FROM CUS_tCusMst WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID) = "", "0", "1")
        End Function

        ''' <summary>
        ''' For a new card (mode N): (0) "1" and the card's XML when the customer already holds a live
        ''' card at the branch, else (0) "0". In the other modes the card on the screen is the
        ''' customer's own, so the answer is "0".
        ''' </summary>
        Public Function FnchkCustomer(ByVal struniqueid As String, ByVal strBrID As String, ByVal strCusID As String, ByVal strMode As String) As String()
            If strMode <> "N" Then Return New String() {"0", ""}
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDDCEntity",
                "SELECT BrID, DDCNo, CusID FROM DEP_tDDCEntity WHERE BrID = @p0 AND CusID = @p1 AND Status IN ('L', 'Live')", strBrID, strCusID), "1", "0")
        End Function

    End Class
End Namespace
