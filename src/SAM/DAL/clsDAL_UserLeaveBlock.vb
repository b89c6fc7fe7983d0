Namespace SAM.DAL
    ''' <summary>User look-ups behind the leave block screen, the same as user administration's.</summary>
    Public Class clsDAL_UserLeaveBlock
        Inherits clsDAL_UserAdministration
    End Class
End Namespace
