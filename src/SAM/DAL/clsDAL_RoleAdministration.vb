Namespace SAM.DAL
    ''' <summary>Role look-ups behind the role administration screen.</summary>
    Public Class clsDAL_RoleAdministration
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>{"0", ""} when the role exists, {"-1", ""} when it does not.</summary>
        Public Function Fn_SearchRole(ByVal strUnqId As String, ByVal strRoleId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM SAM_tRoleMst WHERE RoleId = @p0", strRoleId), "0", "-1"), ""}
        End Function

        Public Function FuncApprovedRole(ByVal strUnqId As String, ByVal strRoleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tRoleMst WHERE RoleId = @p0 AND ApprvSts = 'A'", strRoleId)
        End Function
    End Class
End Namespace
