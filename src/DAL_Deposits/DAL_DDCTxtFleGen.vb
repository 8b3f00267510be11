Namespace DAL_Deposits
    ''' <summary>
    ''' Lookups for the direct-debit card text file screen; its card check also serves the posting
    ''' and upload screens, whose classes inherit it.
    ''' </summary>
    Public Class DAL_DDCTxtFleGen

        Protected objWELNONO As New DAL_WELNONO.clsWELNONO

        ''' <summary>(0) "1" and the card's XML when the card is live, else (0) "0".</summary>
        Public Function FunDDCNoChk(ByVal struniqueid As String, ByVal strDDCID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("DEP_tDDCEntity",
                "SELECT BrID, DDCNo, CusID FROM DEP_tDDCEntity WHERE DDCNo = @p0 AND Status IN ('L', 'Live')", strDDCID), "1", "0")
        End Function

    End Class
End Namespace
