Namespace SAM.DAL
    ''' <summary>Look-ups behind the screen master screen.</summary>
    Public Class clsDAL_ScreenMaster
        ''' <summary>
        ''' objDA starts as Nothing and is created on first use by FuncInitComp, which FnRtnDS calls
        ''' before every query, so callers need not call FuncInitComp themselves.
        ''' </summary>
        Private objDA As TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Sub FuncInitComp()
            If objDA Is Nothing Then objDA = New TTDataAccess.FRW.TTDataAccess.DataAccess
        End Sub

        Private Function FnRtnDS(ByVal strSql As String, ByVal strScrId As String) As DataSet
            FuncInitComp()
            Return objDA.FnRtnDS(strSql, strScrId)
        End Function

        ''' <summary>
        ''' True for any row with this screen id, approved or not; FnApprovedRecords narrows the
        ''' same look-up to ApprvSts 'A'.
        ''' </summary>
        Public Function FnRecords(ByVal strUnqId As String, ByVal strScrId As String) As Boolean
            Return FnRtnDS("SELECT 1 FROM SAM_tScrMst WHERE ScrId = @p0", strScrId).Tables(0).Rows.Count > 0
        End Function

        Public Function FnApprovedRecords(ByVal strUnqId As String, ByVal strScrId As String) As Boolean
            Return FnRtnDS("SELECT 1 FROM SAM_tScrMst WHERE ScrId = @p0 AND ApprvSts = 'A'", strScrId).Tables(0).Rows.Count > 0
        End Function

        ''' <summary>{"0", ""} when the screen id is already taken, {"-1", ""} when it is free.</summary>
        Public Function Fn_schkAsset(ByVal strUnqId As String, ByVal strScrId As String) As String()
            ' Reuses FnRecords, so a screen still awaiting approval also counts as taken.
            Return New String() {If(FnRecords(strUnqId, strScrId), "0", "-1"), ""}
        End Function

        Public Function FuncSAM_sSelScrMstDet(ByVal strUnqId As String, ByVal strScrId As String) As String
            ' The column aliases are quoted so the XML element names keep their mixed case, since
            ' PostgreSQL folds unquoted names to lower case.
            Return FnRtnDS("SELECT ScrId AS ""ScrId"", ScrName AS ""ScrName"", ApprvSts AS ""ApprvSts"" FROM SAM_tScrMst WHERE ScrId = @p0", strScrId).GetXml()
        End Function
    End Class
End Namespace
