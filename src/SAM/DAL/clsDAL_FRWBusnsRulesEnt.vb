Namespace SAM.DAL
    ''' <summary>Checks behind the business-rule entry screen (FRW_tBusnsRulesEnt) and its sub-rules.</summary>
    Public Class clsDAL_FRWBusnsRulesEnt
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when the rule is linked to a product.</summary>
        Public Function Isproduct(ByVal strUnqId As String, ByVal strBRuleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBRuleLnk WHERE CallerType = 'PRD' AND BruleId = @p0", strBRuleId)
        End Function

        ''' <summary>True when the rule is defined, approved or not.</summary>
        Public Function IsBruleID(ByVal strUnqId As String, ByVal strBRuleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBusnsRulesEnt WHERE BRuleId = @p0", strBRuleId)
        End Function

        ''' <summary>True when the sub-rule is a defined rule.</summary>
        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strSubRuleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBusnsRulesEnt WHERE BRuleId = @p0", strSubRuleId)
        End Function

        ''' <summary>True when the sub-rule's option type is a known option type.</summary>
        Public Function FnValidOption(ByVal strUnqId As String, ByVal strSubRuleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBusnsRulesEnt r JOIN SAM_tOptnTypeMst t ON t.OptnTypeId = r.OptnType WHERE r.BRuleId = @p0", strSubRuleId)
        End Function

        ''' <summary>True when the rule is approved.</summary>
        Public Function FnValidPrdID(ByVal strUnqId As String, ByVal strBRuleId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM FRW_tBusnsRulesEnt WHERE BRuleId = @p0 AND ApprvSts = 'A'", strBRuleId)
        End Function
    End Class
End Namespace
