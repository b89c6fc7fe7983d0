Namespace SAM.DAL
    ''' <summary>Menu rights of users.</summary>
    Public Class ClsDAL_UserPrivilages
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when the user holds approved rights on the menu.</summary>
        Public Function FnApprovedRecords(ByVal strUnqId As String, ByVal strMnuId As String, ByVal strUsrId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tUsrPrvlg WHERE MnuId = @p0 AND UsrId = @p1 AND ApprvSts = 'A'", strMnuId, strUsrId)
        End Function
    End Class
End Namespace
