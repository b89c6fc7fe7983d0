Namespace SAM.DAL
    ''' <summary>Checks behind the screen of operation profiles per branch (Sam_tBusnsOprtnBrchProfile).</summary>
    Public Class clsDAL_BODetails_Add
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>{"1", ""} when the branch already has a profile for the operation, else {"", ""}.</summary>
        Public Function FnBrchChk(ByVal strUnqId As String, ByVal strBrId As String, ByVal strOprtnId As String, ByVal strCusBrId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM Sam_tBusnsOprtnBrchProfile WHERE OprtngBrid = @p0 AND OprtnId = @p1", strBrId, strOprtnId), "1", ""), ""}
        End Function

        ''' <summary>{"0", ""} when the branch exists and the operation is approved, else {"1", ""}.</summary>
        Public Function FnChkValidID(ByVal strUnqId As String, ByVal strBrId As String, ByVal strOprtnId As String, ByVal strCusBrId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst b, SAM_tBusnsOprtnMst o WHERE b.BrId = @p0 AND o.OprtnId = @p1 AND o.ApprvSts = 'A'", strBrId, strOprtnId), "0", "1"), ""}
        End Function

        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strSetlmntId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsSetlmntOptns WHERE SetlmntId = @p0", strSetlmntId)
        End Function
    End Class
End Namespace
