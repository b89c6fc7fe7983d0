' Stand-in: the framework's new name, WELNONOFRW, for the same classes as THEMEPROCBSFRW.
Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage
        Inherits THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip
        Inherits THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    End Class
End Namespace

Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
        Inherits THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
        Inherits THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTDirectoryServices
    Public Class TTDirectoryServicesComponent
        Inherits THEMEPROCBSFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
    End Class
End Namespace
