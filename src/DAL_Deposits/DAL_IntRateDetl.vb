Namespace DAL_Deposits
    ''' <summary>
    ''' Checks for the product interest-rate screen (BL_IntRateDetail): product and slab grid from
    ''' DAL_RateChecks, and the rate stored for the key.
    ''' </summary>
    Public Class DAL_IntRateDetl
        Inherits DAL_RateChecks

        ''' <summary>
        ''' The product's rate for the currency and rate type at the effective date (see
        ''' FnChkEffDate): (1) one row of msg and EffDate. Every tag asks the same.
        ''' </summary>
        Public Function FncheckKyFlds(ByVal struniqueid As String, ByVal strPrdID As String, ByVal strCyID As String, ByVal strIRType As String, ByVal strEffDt As String, ByVal strOprTag As String) As String()
            Return FnChkEffDate("SAM_tPrdIRHdr", "PrdID,CyID,IRType", strEffDt, strPrdID, strCyID, strIRType)
        End Function

    End Class
End Namespace
