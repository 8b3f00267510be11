Namespace DAL_Deposits
    ''' <summary>
    ''' Created by BL_ChangeROI and never called, so it holds no members.
    ''' </summary>
    Public Class DAL_ChangeROI
    End Class
End Namespace
