Namespace DAL_Deposits
    ''' <summary>
    ''' Checks for the special-rate screen (BL_SplRateDetl): product from DAL_RateChecks, the
    ''' special rate, and the special rate stored for the product.
    ''' </summary>
    Public Class DAL_SplRateDetl
        Inherits DAL_RateChecks

        ''' <summary>(0) "1" when the special rate exists, else "0".</summary>
        Public Function FnChkSplrate(ByVal struniqueid As String, ByVal strSplRateID As String) As String()
            Return New String() {If(objWELNONO.FnGetValue("SELECT 1 FROM SAM_tSplRateMst WHERE SplRateID = @p0", strSplRateID) <> "", "1", "0"), ""}
        End Function

        ''' <summary>
        ''' The product's special rate at the effective date (see FnChkEffDate): (1) one row of msg
        ''' and EffDate. Every tag asks the same.
        ''' </summary>
        Public Function FnChkPrdDetl(ByVal struniqueid As String, ByVal strPrdID As String, ByVal strEffDt As String, ByVal strSplRateID As String, ByVal strOprTag As String) As String()
            Return FnChkEffDate("SAM_tPrdSPLRates", "PrdID,SplRateID", strEffDt, strPrdID, strSplRateID)
        End Function

    End Class
End Namespace
