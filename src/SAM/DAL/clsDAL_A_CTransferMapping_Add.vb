Namespace SAM.DAL
    ''' <summary>
    ''' Checks behind the account transfer mapping screen: the operations allowed after an operation
    ''' (SAM_tBusnsAcctTrfMapng) and its charge grid.
    ''' </summary>
    Public Class clsDAL_A_CTransferMapping_Add
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when a mapping is defined for the operation, approved or not.</summary>
        Public Function IsoperationID(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsAcctTrfMapng WHERE OprtnID = @p0", strOprtnId)
        End Function

        ''' <summary>True when the operation is allowed in another operation's mapping.</summary>
        Public Function IsOpCOm(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsAcctTrfMapng WHERE AllowedOprtnID = @p0", strOprtnId)
        End Function

        ''' <summary>True when the operation is in the operation master.</summary>
        Public Function Isoperation(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsOprtnMst WHERE OprtnId = @p0", strOprtnId)
        End Function

        ''' <summary>True when the operation's mapping is approved.</summary>
        Public Function IsoperationIDExists(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsAcctTrfMapng WHERE OprtnID = @p0 AND ApprvSts = 'A'", strOprtnId)
        End Function

        ''' <summary>True when the operation's mapping awaits approval.</summary>
        Public Function IsOperationCheck(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsAcctTrfMapng WHERE OprtnID = @p0 AND ApprvSts <> 'A'", strOprtnId)
        End Function

        ''' <summary>True when the operation is approved in the operation master.</summary>
        Public Function IsoperationIDValid(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsOprtnMst WHERE OprtnId = @p0 AND ApprvSts = 'A'", strOprtnId)
        End Function

        ''' <summary>True when the allowed operation is approved in the operation master.</summary>
        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strAllowedOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsOprtnMst WHERE OprtnId = @p0 AND ApprvSts = 'A'", strAllowedOprtnId)
        End Function

        ''' <summary>True when the allowed operation is another operation that does not itself allow the operation.</summary>
        Public Function FnValidOption(ByVal strUnqId As String, ByVal strOprtnId As String, ByVal strAllowedOprtnId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 WHERE @p0 <> @p1 AND NOT EXISTS (SELECT 1 FROM SAM_tBusnsAcctTrfMapng WHERE OprtnID = @p1 AND AllowedOprtnID = @p0)", strOprtnId, strAllowedOprtnId)
        End Function

        Public Function FnValidPrdID(ByVal strUnqId As String, ByVal strPrdId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdMst WHERE PrdId = @p0", strPrdId)
        End Function

        Public Function FnValidPrdChrgID(ByVal strUnqId As String, ByVal strPrdChrgId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdChrgHdr WHERE PrdChrgID = @p0", strPrdChrgId)
        End Function
    End Class
End Namespace
