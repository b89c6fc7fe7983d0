Namespace SAM.DAL
    ''' <summary>
    ''' User look-ups behind the user screens: True when the user exists, or exists and is approved.
    ''' </summary>
    Public Class clsDAL_UserAdministration
        Protected objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Function FuncValidUser(ByVal strUnqId As String, ByVal strUsrId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tUsr_h WHERE UsrId = @p0", strUsrId)
        End Function

        Public Function FuncApprovedUser(ByVal strUnqId As String, ByVal strUsrId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tUsr_h WHERE UsrId = @p0 AND ApprvSts = 'A'", strUsrId)
        End Function
    End Class
End Namespace
