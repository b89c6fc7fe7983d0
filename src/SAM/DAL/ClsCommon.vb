Namespace SAM.DAL
    ''' <summary>
    ''' Look-ups shared by the SAM screens. The Fn_s... checks answer {"-1", ""} when the id is
    ''' found and {"0", ""} when it is not.
    ''' </summary>
    Public Class ClsCommon
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>
        ''' Turns the existence test into the class's status pair: found gives {"-1", ""} and not
        ''' found gives {"0", ""}, and the second element is always empty. For example,
        ''' Fn_sChkValidMenuId("x", "MNU01") with MNU01 in SAM_tMnuMst returns {"-1", ""}.
        ''' </summary>
        Private Function FnFound(ByVal strSql As String, ByVal strId As String) As String()
            Return New String() {If(objDA.FnRecordExists(strSql, strId), "-1", "0"), ""}
        End Function

        ''' <summary>
        ''' Returns the user's header row as DataSet XML. strUnqId takes no part in the query, and
        ''' an unknown user yields the XML of a DataSet with no rows.
        ''' </summary>
        Public Function FuncUserInfo(ByVal strUnqId As String, ByVal strUsrId As String) As String
            Return objDA.FnRtnDS("SELECT UsrId, UsrName, BrId, EmpId, DefRoleId, ApprvSts FROM SAM_tUsr_h WHERE UsrId = @p0", strUsrId).GetXml()
        End Function

        ''' <summary>
        ''' Uses the same columns as FuncUserInfo, but the row appears only when ApprvSts is 'A', so
        ''' a user awaiting approval looks the same as an unknown one.
        ''' </summary>
        Public Function FuncApprovedUserInfo(ByVal strUnqId As String, ByVal strUsrId As String) As String
            Return objDA.FnRtnDS("SELECT UsrId, UsrName, BrId, EmpId, DefRoleId, ApprvSts FROM SAM_tUsr_h WHERE UsrId = @p0 AND ApprvSts = 'A'", strUsrId).GetXml()
        End Function

        ''' <summary>
        ''' Answers True or False directly instead of the {"-1"/"0", ""} pair used by the Fn_s
        ''' checks, so callers must not mix the two conventions.
        ''' </summary>
        Public Function FuncChkValidBranch(ByVal strUnqId As String, ByVal strBrId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst WHERE BrId = @p0", strBrId)
        End Function

        Public Function FuncChkValidEmpId(ByVal strUnqId As String, ByVal strEmpId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tEmpMst WHERE EmpId = @p0", strEmpId)
        End Function

        Public Function Fn_sChkValidMenuId(ByVal strUnqId As String, ByVal strMnuId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tMnuMst WHERE MnuId = @p0", strMnuId)
        End Function

        Public Function Fn_sChkValidScrId(ByVal strUnqId As String, ByVal strScrId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tScrMst WHERE ScrId = @p0", strScrId)
        End Function

        ''' <summary>
        ''' Stricter than Fn_sChkValidScrId: a screen that exists but is not yet approved answers
        ''' {"0", ""}.
        ''' </summary>
        Public Function Fn_sChkApprovedScrId(ByVal strUnqId As String, ByVal strScrId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tScrMst WHERE ScrId = @p0 AND ApprvSts = 'A'", strScrId)
        End Function

        Public Function Fn_sChkvalidProduct(ByVal strUnqId As String, ByVal strPrdId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tPrdMst WHERE PrdId = @p0", strPrdId)
        End Function

        ''' <summary>
        ''' Checks SAM_tBOPrdMst rather than SAM_tPrdMst, which Fn_sChkvalidProduct uses, so a
        ''' product listed in only one master passes only one of the two checks.
        ''' </summary>
        Public Function Fn_sChkvalidBOProduct(ByVal strUnqId As String, ByVal strPrdId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tBOPrdMst WHERE PrdId = @p0", strPrdId)
        End Function

        Public Function Fn_sChkValidOperationId(ByVal strUnqId As String, ByVal strOprtnId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tBusnsOprtnMst WHERE OprtnId = @p0", strOprtnId)
        End Function

        Public Function Fn_sChkValidOperationType(ByVal strUnqId As String, ByVal strOprtnTypeId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tOprtnTypeMst WHERE OprtnTypeId = @p0", strOprtnTypeId)
        End Function

        Public Function Fn_sChkValidGLHead(ByVal strUnqId As String, ByVal strGLHeadId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tGLHeadMst WHERE GLHeadId = @p0", strGLHeadId)
        End Function

        Public Function Fn_sChkValidOptnTy(ByVal strUnqId As String, ByVal strOptnTypeId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tOptnTypeMst WHERE OptnTypeId = @p0", strOptnTypeId)
        End Function

        Public Function Fn_sChkValidOptn(ByVal strUnqId As String, ByVal strOptnId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tOptnMst WHERE OptnId = @p0", strOptnId)
        End Function

        Public Function Fn_sChkValidSetlmntId(ByVal strUnqId As String, ByVal strSetlmntId As String) As String()
            Return FnFound("SELECT 1 FROM SAM_tBusnsSetlmntOptns WHERE SetlmntId = @p0", strSetlmntId)
        End Function

        ''' <summary>
        ''' Despite the Fn_s prefix, this returns a Boolean rather than the status pair: True only
        ''' for a role that exists with ApprvSts 'A'.
        ''' </summary>
        Public Function Fn_sIsValidApprovedRoleId(ByVal strUnqId As String, ByVal strRoleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tRoleMst WHERE RoleId = @p0 AND ApprvSts = 'A'", strRoleId)
        End Function
    End Class
End Namespace
