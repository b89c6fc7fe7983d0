Namespace SAM.DAL
    ''' <summary>
    ''' Checks behind the report generation screen: reports scheduled under a routine (FRW_tSchldRpts),
    ''' and the operation and product-charge fields it shares with the transfer mapping and rule link screens.
    ''' </summary>
    Public Class clsDAL_ReportGeneration_Add
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objTrfMapng As New clsDAL_A_CTransferMapping_Add
        Private objRuleLnk As New clsDAL_FRWBusnsRuleLink_aspx

        ''' <summary>True when the report is already scheduled under the routine.</summary>
        Public Function IsRptCode(ByVal strUnqId As String, ByVal strRoutineRptCode As String, ByVal strRptCode As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tSchldRpts WHERE RoutineRptCode = @p0 AND RptCode = @p1", strRoutineRptCode, strRptCode)
        End Function

        ''' <summary>True when the report is a known report.</summary>
        Public Function IsValidRptCode(ByVal strUnqId As String, ByVal strRoutineRptCode As String, ByVal strRptCode As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tReportMain WHERE ReportCode = @p0", strRptCode)
        End Function

        ''' <summary>True when rules are already linked to the product charge.</summary>
        Public Function IsPrdChrgID(ByVal strUnqId As String, ByVal strCallerTypeId As String) As Boolean
            Return objRuleLnk.IsPrdChrgID(strUnqId, strCallerTypeId)
        End Function

        ''' <summary>True when the operation is in the operation master.</summary>
        Public Function Isoperation(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objTrfMapng.Isoperation(strUnqId, strOprtnId)
        End Function

        ''' <summary>True when the operation's transfer mapping is approved.</summary>
        Public Function IsoperationIDExists(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objTrfMapng.IsoperationIDExists(strUnqId, strOprtnId)
        End Function

        ''' <summary>True when the operation's transfer mapping awaits approval.</summary>
        Public Function IsOperationCheck(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objTrfMapng.IsOperationCheck(strUnqId, strOprtnId)
        End Function

        ''' <summary>True when the grid's report code is a known report.</summary>
        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strReportCode As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tReportMain WHERE ReportCode = @p0", strReportCode)
        End Function
    End Class
End Namespace
