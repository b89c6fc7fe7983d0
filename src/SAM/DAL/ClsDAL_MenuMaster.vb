Namespace SAM.DAL
    ''' <summary>Menu look-ups behind the menu master screen.</summary>
    Public Class ClsDAL_MenuMaster
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>
        ''' True only when the menu exists with ApprvSts 'A'. A menu still awaiting approval gives
        ''' False, just like an unknown menu.
        ''' </summary>
        Public Function FuncApprovedMenuId(ByVal strUnqId As String, ByVal strMnuId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tMnuMst WHERE MnuId = @p0 AND ApprvSts = 'A'", strMnuId)
        End Function
    End Class
End Namespace
