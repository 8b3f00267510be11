' Stand-ins for outside types that the business layer creates or declares and never calls:
' the framework's configuration and error handler, its data-access classes, and
' System.Data.OleDb (whose package throws PlatformNotSupportedException on Linux).
' They hold no members, since no caller uses any.

Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DAComCon
    End Class

    Public Class DataAccess
    End Class
End Namespace

Namespace System.Data.OleDb
    Public Class OleDbConnection
    End Class

    Public Class OleDbDataReader
    End Class
End Namespace
