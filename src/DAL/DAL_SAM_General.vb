Namespace DAL_SAM_General
    ''' <summary>General codes and the business checks on a bill's account grid.</summary>
    Public Class DAL_SAM_General
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>"0" when the code already exists, "-1" when it is new.</summary>
        Public Function FnIsCodeExists(ByVal strUnqId As String, ByVal strCode As String) As String
            Return If(objDA.FnRecordExists("SELECT 1 FROM SAM_tGeneral WHERE Code = @p0", strCode), "0", "-1")
        End Function

        ''' <summary>
        ''' {"-1", ""} when every grid row passes SAM_sBusnsValdn; otherwise {"0", rows ERRORNO, CTRL,
        ''' VALUE as DataSet XML}.
        ''' </summary>
        Public Function Fn_SAM_sBusnsValdn(ByVal strUnqId As String, ByVal strGrdXml As String) As String()
            Dim dsErr As DataSet = objDA.FnRtnDS("SELECT * FROM SAM_sBusnsValdn(@p0)", strGrdXml)
            If dsErr.Tables(0).Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"0", dsErr.GetXml()}
        End Function
    End Class
End Namespace
