Namespace SAM.DAL
    ''' <summary>
    ''' Checks and look-ups behind the user time restriction screen. Each Fn_s... check answers
    ''' {"0", ""} for the case its BL caller reports and {"-1", ""} otherwise.
    ''' </summary>
    Public Class clsDALUTRestriction
        ''' <summary>A restriction row's slot columns, the times as HH24:MI.</summary>
        Friend Const StrSlotCols As String = "SlNo AS ""SlNo"", " &
            "to_char(MonFrmTm, 'HH24:MI') AS ""MonFrmTm"", to_char(MonToTm, 'HH24:MI') AS ""MonToTm"", " &
            "to_char(TueFrmTm, 'HH24:MI') AS ""TueFrmTm"", to_char(TueToTm, 'HH24:MI') AS ""TueToTm"", " &
            "to_char(WedFrmTm, 'HH24:MI') AS ""WedFrmTm"", to_char(WedToTm, 'HH24:MI') AS ""WedToTm"", " &
            "to_char(ThuFrmTm, 'HH24:MI') AS ""ThuFrmTm"", to_char(ThuToTm, 'HH24:MI') AS ""ThuToTm"", " &
            "to_char(FriFrmTm, 'HH24:MI') AS ""FriFrmTm"", to_char(FriToTm, 'HH24:MI') AS ""FriToTm"", " &
            "to_char(SatFrmTm, 'HH24:MI') AS ""SatFrmTm"", to_char(SatToTm, 'HH24:MI') AS ""SatToTm"", " &
            "to_char(SunFrmTm, 'HH24:MI') AS ""SunFrmTm"", to_char(SunToTm, 'HH24:MI') AS ""SunToTm"", ApprvSts AS ""ApprvSts"""

        Private objDA As TTDataAccess.FRW.TTDataAccess.DataAccess

        Public Sub FuncInitComp()
            If objDA Is Nothing Then objDA = New TTDataAccess.FRW.TTDataAccess.DataAccess
        End Sub

        Private Function FnRtnDS(ByVal strSql As String, ByVal strUsrId As String) As DataSet
            FuncInitComp()
            Return objDA.FnRtnDS(strSql, strUsrId)
        End Function

        Private Function FnFailsWhen(ByVal blnFail As Boolean) As String()
            Return New String() {If(blnFail, "0", "-1"), ""}
        End Function

        Private Function FnRestricted(ByVal strUsrId As String) As Boolean
            Return FnRtnDS("SELECT 1 FROM SAM_tUsrTimeRstrct_h WHERE UsrId = @p0", strUsrId).Tables(0).Rows.Count > 0
        End Function

        ''' <summary>"0" when the user is unknown or not approved.</summary>
        Public Function Fn_sIsValidUsrId(ByVal strUnqId As String, ByVal strUsrId As String) As String()
            Return FnFailsWhen(FnRtnDS("SELECT 1 FROM SAM_tUsr_h WHERE UsrId = @p0 AND ApprvSts = 'A'", strUsrId).Tables(0).Rows.Count = 0)
        End Function

        ''' <summary>"0" when the user already has a time restriction.</summary>
        Public Function Fn_sUsrIdExists(ByVal strUnqId As String, ByVal strUsrId As String) As String()
            Return FnFailsWhen(FnRestricted(strUsrId))
        End Function

        ''' <summary>"0" when the user has no time restriction.</summary>
        Public Function Fn_sChkUSRIDExists(ByVal strUnqId As String, ByVal strUsrId As String) As String()
            Return FnFailsWhen(Not FnRestricted(strUsrId))
        End Function

        Public Function FuncSAM_sSelUTRest(ByVal strUnqId As String, ByVal strUsrId As String) As String
            Return FnRtnDS("SELECT UsrId AS ""UsrId"", " & StrSlotCols & " FROM SAM_tUsrTimeRstrct_h WHERE UsrId = @p0 ORDER BY SlNo", strUsrId).GetXml()
        End Function

        ''' <summary>The user's restriction rows still awaiting authorisation.</summary>
        Public Function FuncSAM_sSelUTRestAHA(ByVal strUnqId As String, ByVal strUsrId As String) As String
            Return FnRtnDS("SELECT UsrId AS ""UsrId"", " & StrSlotCols & " FROM SAM_tUsrTimeRstrct_h WHERE UsrId = @p0 AND ApprvSts <> 'A' ORDER BY SlNo", strUsrId).GetXml()
        End Function
    End Class
End Namespace
