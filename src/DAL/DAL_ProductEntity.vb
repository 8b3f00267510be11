''' <summary>
''' Lookups for the product master screen.
''' </summary>
Public Class DAL_ProductEntity

    Private objWELNONO As New DAL_WELNONO.clsWELNONO
    Private objBLVldn As New clsBLBusnValidation

    ''' <summary>"1" when the product is stored, "" when not.</summary>
    Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String
        Return If(objBLVldn.Fn_sSelProductName(struniqueid, strPrdID) = "", "", "1")
    End Function

    ''' <summary>
    ''' "1" when another product has the short description, else "". In mode M the product under
    ''' change holds its own description, so only a second holder counts; in the other modes
    ''' (N, GC) the product is not stored yet and any holder counts.
    ''' </summary>
    Public Function FnChkShortDesc(ByVal struniqueid As String, ByVal strShrtDesc As String, ByVal strMode As String) As String
        Dim intOwn As Integer = If(strMode = "M", 1, 0)
        Return If(CInt(objWELNONO.FnGetValue("SELECT COUNT(*) FROM SAM_tProductMst WHERE PrdShrtDesc = @p0", strShrtDesc)) > intOwn, "1", "")
    End Function

    ''' <summary>The top level product's name, "" when no product has that id.</summary>
    Public Function FnChkToplvl(ByVal struniqueid As String, ByVal strTopLvl As String) As String
        Return objBLVldn.Fn_sSelProductName(struniqueid, strTopLvl)
    End Function

End Class
