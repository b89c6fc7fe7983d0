Namespace SAM.DAL
    ''' <summary>Checks behind the payout type screen (SAM_tAcctPayOutTypeEnt) and the procedures it names.</summary>
    Public Class clsDAL_PayoutTypeEnt
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>The payout type's row; no rows when it is unknown.</summary>
        Public Function FnChkPayOutID(ByVal strUnqId As String, ByVal strPayId As String) As DataSet
            Return objDA.FnRtnDS("SELECT PayOutTypeID FROM SAM_tAcctPayOutTypeEnt WHERE PayOutTypeID = @p0", strPayId)
        End Function

        ''' <summary>
        ''' The rows of the named procedure (a PostgreSQL function), called with the parameters by name:
        ''' "@p_PrdID" in colParName goes to the function's p_PrdID, paired by position with colParValue.
        ''' </summary>
        Public Function FunctRtnDS(ByVal strUnqId As String, ByVal strProcName As String, ByVal colParName As Collection, ByVal colParValue As Collection) As DataSet
            Dim lstArgs As New List(Of String)
            Dim objValues(colParValue.Count - 1) As Object
            For intI As Integer = 1 To colParName.Count
                lstArgs.Add(CStr(colParName(intI)).TrimStart("@"c) & " => @p" & (intI - 1))
                objValues(intI - 1) = colParValue(intI)
            Next
            Return objDA.FnRtnDS("SELECT * FROM " & strProcName & "(" & String.Join(", ", lstArgs) & ")", objValues)
        End Function
    End Class
End Namespace
