Namespace SAM.DAL
    ''' <summary>
    ''' Checks behind the sequence creator screen: sequences per purpose and location (SAM_tSeqInitial),
    ''' and the operation, product and product-charge fields it shares with the neighbouring screens.
    ''' </summary>
    Public Class DAL_SAMSequenceCreator
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objTrfMapng As New clsDAL_A_CTransferMapping_Add
        Private objRuleLnk As New clsDAL_FRWBusnsRuleLink_aspx

        ''' <summary>True when a sequence is defined for the purpose, approved or not.</summary>
        Public Function IsoperationID(ByVal strUnqId As String, ByVal strPurpose As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tSeqInitial WHERE Purpose = @p0", strPurpose)
        End Function

        ''' <summary>True when an approved sequence exists for the purpose.</summary>
        Public Function IsoperationIDExists(ByVal strUnqId As String, ByVal strPurpose As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tSeqInitial WHERE Purpose = @p0 AND ApprvSts = 'A'", strPurpose)
        End Function

        ''' <summary>True when rules are already linked to the product charge.</summary>
        Public Function IsPrdChrgID(ByVal strUnqId As String, ByVal strCallerTypeId As String) As Boolean
            Return objRuleLnk.IsPrdChrgID(strUnqId, strCallerTypeId)
        End Function

        ''' <summary>True when the operation is in the operation master.</summary>
        Public Function Isoperation(ByVal strUnqId As String, ByVal strOprtnId As String) As Boolean
            Return objTrfMapng.Isoperation(strUnqId, strOprtnId)
        End Function

        ''' <summary>True when the location is a branch.</summary>
        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strLocation As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBrMst WHERE BrId = @p0", strLocation)
        End Function

        Public Function FnValidPrdID(ByVal strUnqId As String, ByVal strPrdId As String) As Boolean
            Return objTrfMapng.FnValidPrdID(strUnqId, strPrdId)
        End Function

        Public Function FnValidPrdChrgID(ByVal strUnqId As String, ByVal strPrdChrgId As String) As Boolean
            Return objTrfMapng.FnValidPrdChrgID(strUnqId, strPrdChrgId)
        End Function
    End Class
End Namespace
