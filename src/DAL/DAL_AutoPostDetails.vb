''' <summary>Purpose codes of the auto-posting screen (SAM_tAcctPayOutTypeEnt.Purpose).</summary>
Public Class DAL_AutoPostDetails
    Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

    ''' <summary>One row when the purpose exists, none when not.</summary>
    Public Function FnChkPurposeExst(ByVal strUnqId As String, ByVal strPurpose As String) As DataSet
        Return objDA.FnRtnDS("SELECT Purpose FROM SAM_tAcctPayOutTypeEnt WHERE Purpose = @p0 LIMIT 1", strPurpose)
    End Function
End Class
