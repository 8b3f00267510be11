Namespace DAL_Deposits
    ''' <summary>
    ''' Lookups for the direct-debit card posting screen, which posts the uploads of DEP_tDDCUpLoad.
    ''' </summary>
    Public Class DAL_DDCPosting
        Inherits DAL_DDCUpLoad

        ''' <summary>
        ''' (0) "0" and the row's XML when the upload with that branch, card and serial number was
        ''' posted on the date (day first), else (0) "-1".
        ''' </summary>
        Public Function Fn_DEP_sDDCPostExists(ByVal struniqueid As String, ByVal strBrID As String, ByVal strDDCID As String, ByVal strSLNo As String, ByVal strPostDt As String) As String()
            Return FnChkUpLoad("PostDt", strBrID, strDDCID, strSLNo, strPostDt)
        End Function

    End Class
End Namespace
