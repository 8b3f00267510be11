Namespace DAL_Deposits
    ''' <summary>
    ''' Checks for the refinance interest-rate screen (BL_FRWIntRateDetail): product and slab grid
    ''' from DAL_RateChecks, and the rate stored for the key.
    ''' </summary>
    Public Class DAL_FRWIntRateDetl
        Inherits DAL_RateChecks

        ''' <summary>
        ''' The rate for the reference, borrower, claim, currency and rate type at the effective
        ''' date (see FnChkEffDate): (1) one row of msg and EffDate. Every tag asks the same.
        ''' </summary>
        Public Function FncheckKyFlds(ByVal struniqueid As String, ByVal strRefID As String, ByVal strBorrwID As String, ByVal strClaimNo As String, ByVal strCyID As String, ByVal strIRType As String, ByVal strEffDt As String, ByVal strOprTag As String) As String()
            Return FnChkEffDate("Ref_tFRWPrdIRHdr", "RefID,BorrwID,ClaimNo,CyID,IRType", strEffDt, strRefID, strBorrwID, strClaimNo, strCyID, strIRType)
        End Function

    End Class
End Namespace
