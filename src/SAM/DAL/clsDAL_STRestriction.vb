Namespace SAM.DAL
    ''' <summary>
    ''' Checks and look-ups behind the screen time restriction screen. Each Fn_s... check answers
    ''' {"0", ""} for the case its BL caller reports and {"-1", ""} otherwise.
    ''' </summary>
    Public Class clsDAL_STRestriction
        Private objDA As TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Sub FuncInitComp()
            If objDA Is Nothing Then objDA = New TTDataAccess.FRW.TTDataAccess.DataAccess
        End Sub

        Private Function FnRtnDS(ByVal strSql As String, ByVal strMnuId As String) As DataSet
            FuncInitComp()
            Return objDA.FnRtnDS(strSql, strMnuId)
        End Function

        Private Function FnFailsWhen(ByVal blnFail As Boolean) As String()
            Return New String() {If(blnFail, "0", "-1"), ""}
        End Function

        Private Function FnRestricted(ByVal strMnuId As String) As Boolean
            Return FnRtnDS("SELECT 1 FROM SAM_tScrTimeRstrct_h WHERE Menu_Id = @p0", strMnuId).Tables(0).Rows.Count > 0
        End Function

        ''' <summary>"0" when the menu is unknown or not approved.</summary>
        Public Function Fn_sIsValidMenuID(ByVal strUnqId As String, ByVal strMnuId As String) As String()
            Return FnFailsWhen(FnRtnDS("SELECT 1 FROM SAM_tMnuMst WHERE MnuId = @p0 AND ApprvSts = 'A'", strMnuId).Tables(0).Rows.Count = 0)
        End Function

        ''' <summary>"0" when the menu already has a time restriction.</summary>
        Public Function Fn_sMenuIDExists(ByVal strUnqId As String, ByVal strMnuId As String) As String()
            Return FnFailsWhen(FnRestricted(strMnuId))
        End Function

        ''' <summary>"0" when the menu has no time restriction.</summary>
        Public Function Fn_sChkMenuIDExists(ByVal strUnqId As String, ByVal strMnuId As String) As String()
            Return FnFailsWhen(Not FnRestricted(strMnuId))
        End Function

        Public Function FuncSAM_sSelSTRest(ByVal strUnqId As String, ByVal strMnuId As String) As String
            Return FnRtnDS("SELECT Menu_Id AS ""Menu_Id"", " & clsDALUTRestriction.StrSlotCols & " FROM SAM_tScrTimeRstrct_h WHERE Menu_Id = @p0 ORDER BY SlNo", strMnuId).GetXml()
        End Function
    End Class
End Namespace
