''' <summary>
''' Look-ups shared by the SysAdmin and branch screens.
''' </summary>
Public Class DAL_SAMCommon
    Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

    ''' <summary>
    ''' True when the branch exists and is the user's own branch, or is opened to the user's
    ''' branch for the menu.
    ''' </summary>
    Public Function FnIsValidBrId(ByVal strUnqId As String, ByVal strBrId As String, ByVal strUsrBrId As String, ByVal strMnuId As String) As Boolean
        Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst b WHERE b.BrId = @p0 AND (b.BrId = @p1 OR EXISTS (SELECT 1 FROM SAM_tBrMnuAcs a WHERE a.UsrBrId = @p1 AND a.BrId = @p0 AND a.MnuId = @p2))", strBrId, strUsrBrId, strMnuId)
    End Function
End Class
