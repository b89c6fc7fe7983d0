Namespace SAM.DAL
    ''' <summary>
    ''' Checks behind the force-logout screen; each answers {"-1", ""} when found, {"0", ""} when not.
    ''' </summary>
    Public Class clsDAL_ForceLogout
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        Private Function FnFound(ByVal strSql As String, ByVal ParamArray values() As Object) As String()
            Return New String() {If(objDA.FnRecordExists(strSql, values), "-1", "0"), ""}
        End Function

        Public Function FnIsValidBranch(ByVal strUnqId As String, ByVal strBrId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tBrMst WHERE BrId = @p0", strBrId)
        End Function

        Public Function FnIsValidUser(ByVal strUnqId As String, ByVal strUsrId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tUsr_h WHERE UsrId = @p0", strUsrId)
        End Function

        ''' <summary>Found when the branch is the user's own or the user is given it for the menu.</summary>
        Public Function FnIsValidBranchUser(ByVal strUnqId As String, ByVal strBrId As String, ByVal strUsrId As String, ByVal strMnuId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tUsr_h WHERE UsrId = @p1 AND BrId = @p0 UNION ALL SELECT 1 FROM SAM_tUsrBrMnu WHERE BrId = @p0 AND UsrId = @p1 AND MnuId = @p2", strBrId, strUsrId, strMnuId)
        End Function
    End Class
End Namespace
