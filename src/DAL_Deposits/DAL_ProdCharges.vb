Namespace DAL_Deposits
    ''' <summary>
    ''' Checks for the product charge screen (BL_ProdCharges): product and slab grid from
    ''' DAL_RateChecks, the charge, and the charge stored for the product.
    ''' </summary>
    Public Class DAL_ProdCharges
        Inherits DAL_RateChecks

        ''' <summary>1 when the charge exists, -1 when not.</summary>
        Public Function FnChkChrgID(ByVal struniqueid As String, ByVal strChrgID As String) As Integer
            Return If(objWELNONO.FnGetValue("SELECT 1 FROM SAM_tChrgMst WHERE ChrgID = @p0", strChrgID) <> "", 1, -1)
        End Function

        ''' <summary>(0) "1" and (1) the row when the charge is set for the product and currency, else (0) "-1".</summary>
        Public Function FncheckKyFlds(ByVal struniqueid As String, ByVal strPrdID As String, ByVal strCyID As String, ByVal strChrgID As String) As String()
            Return objWELNONO.FnAnswer(objWELNONO.FnGetTable("SAM_tPrdChrgHdr", "SELECT PrdID, CyID, ChrgID FROM SAM_tPrdChrgHdr WHERE PrdID = @p0 AND CyID = @p1 AND ChrgID = @p2",
                strPrdID, strCyID, strChrgID), "1", "-1")
        End Function

    End Class
End Namespace
