Namespace SAM.DAL
    ''' <summary>Checks behind the screen that links a product's charges to business operations (SAM_tChrgBOLnk).</summary>
    Public Class clsDAL_ChrgBOLnk
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when the product charge belongs to the product.</summary>
        Public Function Isgetproduct(ByVal strUnqId As String, ByVal strPrdId As String, ByVal strPrdChrgId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdChrgHdr WHERE PrdChrgID = @p1 AND PrdID = @p0", strPrdId, strPrdChrgId)
        End Function

        ''' <summary>True when the product's charge is already linked to operations.</summary>
        Public Function Isproduct(ByVal strUnqId As String, ByVal strPrdId As String, ByVal strPrdChrgId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tChrgBOLnk WHERE PrdID = @p0 AND PrdChrgID = @p1", strPrdId, strPrdChrgId)
        End Function

        ''' <summary>True when the product charge is already linked to operations.</summary>
        Public Function IsPrdChrgID(ByVal strUnqId As String, ByVal strPrdChrgId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tChrgBOLnk WHERE PrdChrgID = @p0", strPrdChrgId)
        End Function

        Public Function FnValidChrgID(ByVal strUnqId As String, ByVal strChargeId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tChargeEntity WHERE ChargeId = @p0", strChargeId)
        End Function

        ''' <summary>True when the charge's business operation exists.</summary>
        Public Function FnValidChrgBOID(ByVal strUnqId As String, ByVal strChrgBOID As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsOprtnMst WHERE OprtnId = @p0", strChrgBOID)
        End Function
    End Class
End Namespace
