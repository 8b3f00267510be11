''' <summary>
''' Checks shared by the screens of every module.
''' </summary>
Public Class DAL_SAMCommon

    Private objWELNONO As New DAL_WELNONO.clsWELNONO

    ''' <summary>
    ''' True when the branch exists and the operating branch may work on it for the menu: it is
    ''' the operating branch itself, or a rights row gives the operating branch that branch and menu.
    ''' </summary>
    Public Function FnIsValidBrId(ByVal struniqueid As String, ByVal strBrID As String, ByVal strOprBrID As String, ByVal strMnuID As String) As Boolean
        Return objWELNONO.FnGetValue("SELECT 1 FROM SAM_tBrMst b WHERE b.BrID = @p0 AND (b.BrID = @p1 OR EXISTS " &
            "(SELECT 1 FROM SAM_tBrRights r WHERE r.OprBrID = @p1 AND r.BrID = b.BrID AND r.MnuID = @p2))", strBrID, strOprBrID, strMnuID) <> ""
    End Function

End Class
