Namespace SAM.DAL
    ''' <summary>User look-ups behind the user role change screen.</summary>
    Public Class DAL_UserRoleChng
        Inherits clsDAL_UserAdministration

        ''' <summary>True when a role change of the user is still waiting for approval.</summary>
        Public Function FuncUserValid(ByVal strUnqId As String, ByVal strUsrId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tUsrRole WHERE UsrId = @p0 AND ApprvSts <> 'A'", strUsrId)
        End Function
    End Class
End Namespace
