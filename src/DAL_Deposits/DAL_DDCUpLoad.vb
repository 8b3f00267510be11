Namespace DAL_Deposits
    ''' <summary>
    ''' Lookups for the direct-debit card upload screen: the card check, and the uploads of
    ''' DEP_tDDCUpLoad, which the posting screen reads too.
    ''' </summary>
    Public Class DAL_DDCUpLoad
        Inherits DAL_DDCTxtFleGen

        ''' <summary>
        ''' (0) "0" and the row's XML when an upload with that branch, card and serial number was
        ''' made on the date (day first), else (0) "-1".
        ''' </summary>
        Public Function Fn_schkExists(ByVal struniqueid As String, ByVal strBrID As String, ByVal strDDCID As String, ByVal strSLNo As String, ByVal strUpLoadDt As String) As String()
            Return FnChkUpLoad("UpLoadDt", strBrID, strDDCID, strSLNo, strUpLoadDt)
        End Function

        ''' <summary>The same answer for the upload whose date in strDtCol (UpLoadDt or PostDt) is the date.</summary>
        Protected Function FnChkUpLoad(ByVal strDtCol As String, ByVal strBrID As String, ByVal strDDCID As String, ByVal strSLNo As String, ByVal strDate As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDDCUpLoad",
                "SELECT BrID, DDCID, SLNo, strftime('%d/%m/%Y', " & strDtCol & ") AS " & strDtCol & " FROM DEP_tDDCUpLoad " &
                "WHERE BrID = @p0 AND DDCID = @p1 AND SLNo = @p2 AND " & strDtCol & " = @p3",
                strBrID, strDDCID, strSLNo, objWELNONO.FnToISODate(strDate)), "0", "-1")
        End Function

    End Class
End Namespace
