Namespace SAM.DAL
    ''' <summary>
    ''' Checks behind the business-rule link screen (FRW_tBRuleLnk). A caller is a product (CallerType
    ''' "PRD"), an operation ("OPR") or a product charge ("CHG").
    ''' </summary>
    Public Class clsDAL_FRWBusnsRuleLink_aspx
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objTrfMapng As New clsDAL_A_CTransferMapping_Add

        ''' <summary>True when rules are already linked to the caller.</summary>
        Public Function IsCallerType(ByVal strUnqId As String, ByVal strCallerType As String, ByVal strCallerTypeId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBRuleLnk WHERE CallerType = @p0 AND CallerTypeId = @p1", strCallerType, strCallerTypeId)
        End Function

        ''' <summary>True when the caller exists as a record of its type.</summary>
        Public Function IsValidCallerTypeID(ByVal strUnqId As String, ByVal strCallerType As String, ByVal strCallerTypeId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdMst WHERE @p0 = 'PRD' AND PrdId = @p1 UNION ALL SELECT 1 FROM SAM_tBusnsOprtnMst WHERE @p0 = 'OPR' AND OprtnId = @p1 " &
                                        "UNION ALL SELECT 1 FROM SAM_tPrdChrgHdr WHERE @p0 = 'CHG' AND PrdChrgID = @p1", strCallerType, strCallerTypeId)
        End Function

        ''' <summary>True when rules are already linked to the product charge.</summary>
        Public Function IsPrdChrgID(ByVal strUnqId As String, ByVal strCallerTypeId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBRuleLnk WHERE CallerType = 'CHG' AND CallerTypeId = @p0", strCallerTypeId)
        End Function

        ''' <summary>True when the rule is approved.</summary>
        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strBruleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBusnsRulesEnt WHERE BRuleId = @p0 AND ApprvSts = 'A'", strBruleId)
        End Function

        Public Function FnValidPrdID(ByVal strUnqId As String, ByVal strPrdId As String) As Boolean
            Return objTrfMapng.FnValidPrdID(strUnqId, strPrdId)
        End Function

        Public Function FnValidPrdChrgID(ByVal strUnqId As String, ByVal strPrdChrgId As String) As Boolean
            Return objTrfMapng.FnValidPrdChrgID(strUnqId, strPrdChrgId)
        End Function
    End Class
End Namespace
