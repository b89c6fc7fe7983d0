Namespace SAM.DAL
    ''' <summary>Checks behind the screen that links a product to ledger heads (SAM_tPrdGlLnk).</summary>
    Public Class ClsDAL_ProductLink
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>True when the product is already linked to ledger heads.</summary>
        Public Function Isproduct(ByVal strUnqId As String, ByVal strPrdId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tPrdGlLnk WHERE PrdId = @p0", strPrdId)
        End Function

        Public Function FnValidHeadCode(ByVal strUnqId As String, ByVal strGLHeadId As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tGLHeadMst WHERE GLHeadId = @p0", strGLHeadId)
        End Function

        Public Function FnValidOption(ByVal strUnqId As String, ByVal strOptnType As String) As Boolean
            Return objDA.FnRecordExists("SELECT 1 FROM SAM_tOptnTypeMst WHERE OptnTypeId = @p0", strOptnType)
        End Function
    End Class
End Namespace
