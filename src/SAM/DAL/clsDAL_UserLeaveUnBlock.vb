Namespace SAM.DAL
    ''' <summary>User look-ups behind the leave unblock screen, the same as user administration's.</summary>
    Public Class clsDAL_UserLeaveUnBlock
        Inherits clsDAL_UserAdministration
    End Class
End Namespace
