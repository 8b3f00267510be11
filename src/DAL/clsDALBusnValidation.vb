''' <summary>
''' Key lookups for the cheque screens: each answers the found value, or "" when it is not found.
''' </summary>
Public Class clsDALBusnValidation

    Private objBLVldn As New clsBLBusnValidation

    Public Function Fn_SAM_sSelProductName(ByVal struniqueid As String, ByVal strPrdID As String) As String
        Return objBLVldn.Fn_sSelProductName(struniqueid, strPrdID)
    End Function

    Public Function Fn_SAM_sSelAcctID(ByVal struniqueid As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
        Return objBLVldn.Fn_SAM_sSelChkACNo(struniqueid, strBrID, strPrdID, strAcctID)
    End Function

End Class
