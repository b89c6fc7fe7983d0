''' <summary>Branch, product and account look-ups (future marking and receipt number modification screens); True = found.</summary>
Public Class DAL_FMarking
    Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

    Public Function IsARCAcctID(ByVal strUnqId As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strAcctId As String, ByVal strOprtn As String) As Boolean
        Return objDA.FnRecordExists("SELECT 1 FROM DEP_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrId, strPrdId, strAcctId)
    End Function

    ''' <summary>intIDCode 1/11 looks strID up as a branch, 2/22 as a product, 3/33 as an account of the branch and product.</summary>
    Public Function IsBrPrdAcctID(ByVal strUnqId As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strID As String, ByVal intIDCode As Integer) As Boolean
        Select Case intIDCode
            Case 1, 11
                Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst WHERE BrId = @p0", strID)
            Case 2, 22
                Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdMst WHERE PrdId = @p0", strID)
            Case 3, 33
                Return IsARCAcctID(strUnqId, strBrId, strPrdId, strID, "")
            Case Else
                Return False
        End Select
    End Function
End Class
