Namespace SAM.DAL
    ''' <summary>Menu rights of roles.</summary>
    Public Class ClsDAL_RolePrivilages
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when the role holds approved rights on the menu.</summary>
        Public Function FnApprovedRecords(ByVal strUnqId As String, ByVal strMnuId As String, ByVal strRoleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tRolePrvlg WHERE MnuId = @p0 AND RoleId = @p1 AND ApprvSts = 'A'", strMnuId, strRoleId)
        End Function
    End Class
End Namespace
