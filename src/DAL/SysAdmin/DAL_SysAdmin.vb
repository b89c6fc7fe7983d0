Namespace DAL_SysAdmin
    ''' <summary>
    ''' These classes declare no members of their own, so each supplies only its type name and what
    ''' every object inherits from Object.
    ''' </summary>
    Public Class DAL_DataUpload
    End Class

    Public Class DAL_ECSUpload
    End Class

    Public Class DAL_CoroacctUp
    End Class

    Public Class DAL_CloseacctUp
    End Class

    Public Class DAL_SweepInOut
    End Class

    Public Class DAL_FutureMarkingUpld
    End Class

    Public Class DAL_Micrupload
    End Class
End Namespace

Namespace SysAdmin_NACH
    Public Class DAL_NACHReversal
    End Class
End Namespace

Public Class DAL_BankSetting
End Class
