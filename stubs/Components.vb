' Stand-ins for framework classes the BL only constructs (the maker's framework can't be had).
Namespace THEMEPROCBSFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace

Namespace THEMEPROCBSFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
    End Class
End Namespace

Namespace THEMEPROCBSFRW.FRW.TTDirectoryServices
    Public Class TTDirectoryServicesComponent
    End Class
End Namespace
