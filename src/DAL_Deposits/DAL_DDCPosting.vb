Namespace DAL_Deposits
    ''' <summary>
    ''' Lookups for the direct-debit card posting screen.
    ''' </summary>
    Public Class DAL_DDCPosting

        Private objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objCard As New DAL_DDCTxtFleGen

        ''' <summary>(0) "1" when the card is live, else (0) "0".</summary>
        Public Function FunDDCNoChk(ByVal struniqueid As String, ByVal strDDCID As String) As String()
            Return objCard.FunDDCNoChk(struniqueid, strDDCID)
        End Function

        ''' <summary>
        ''' (0) "0" and the row's XML when the upload with that branch, card and serial number was
        ''' posted on the date (day first), else (0) "-1".
        ''' </summary>
        Public Function Fn_DEP_sDDCPostExists(ByVal struniqueid As String, ByVal strBrID As String, ByVal strDDCID As String, ByVal strSLNo As String, ByVal strPostDt As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDDCUpLoad",
                "SELECT BrID, DDCID, SLNo, strftime('%d/%m/%Y', PostDt) AS PostDt FROM DEP_tDDCUpLoad " &
                "WHERE BrID = @p0 AND DDCID = @p1 AND SLNo = @p2 AND PostDt = @p3",
                strBrID, strDDCID, strSLNo, objWELNONO.FnToISODate(strPostDt)), "0", "-1")
        End Function

    End Class
End Namespace
