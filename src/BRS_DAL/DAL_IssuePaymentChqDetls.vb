Namespace BRS_DAL
    ''' <summary>
    ''' Created by the cheque screens and never called, so it holds no members.
    ''' </summary>
    Public Class DAL_IssuePaymentChqDetls
    End Class
End Namespace
