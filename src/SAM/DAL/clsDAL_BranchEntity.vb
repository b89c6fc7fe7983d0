Namespace SAM.DAL
    ''' <summary>
    ''' Branch checks of the branch entry screen. Fn_sSelBrName and Fn_sSelHlevelBr answer
    ''' {"-1", branch name} when the branch is known and {"0", ""} when not; Fn_schkBranch answers
    ''' {"0", ""} when the branch already exists and {"-1", ""} when it is new.
    ''' </summary>
    Public Class clsDAL_BranchEntity
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        Private Function FnBrName(ByVal strBrId As String) As String()
            Dim dtBr As DataTable = objDA.FnRtnDS("SELECT BrName FROM SAM_tBrMst WHERE BrId = @p0", strBrId).Tables(0)
            If dtBr.Rows.Count = 0 Then Return New String() {"0", ""}
            Return New String() {"-1", If(IsDBNull(dtBr.Rows(0)("BrName")), "", CStr(dtBr.Rows(0)("BrName")))}
        End Function

        Public Function Fn_sSelBrName(ByVal strUnqId As String, ByVal strBrId As String) As String()
            Return FnBrName(strBrId)
        End Function

        ''' <summary>The head level of a branch is the branch it reports to, so it must be a known branch.</summary>
        Public Function Fn_sSelHlevelBr(ByVal strUnqId As String, ByVal strHLevel As String) As String()
            Return FnBrName(strHLevel)
        End Function

        Public Function Fn_schkBranch(ByVal strUnqId As String, ByVal strBrId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst WHERE BrId = @p0", strBrId), "0", "-1"), ""}
        End Function
    End Class
End Namespace
