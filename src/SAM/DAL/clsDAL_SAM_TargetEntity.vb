Namespace SAM.DAL
    ''' <summary>Monthly branch targets (INS_tTargetEnt).</summary>
    Public Class clsDAL_SAM_TargetEntity
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objComm As New ClsCommon

        ''' <summary>{"1", ""} when the target exists, {"", ""} when not.</summary>
        Public Function FnValidCheck(ByVal strUnqId As String, ByVal strTargetId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM INS_tTargetEnt WHERE TargetID = @p0", strTargetId), "1", ""), ""}
        End Function

        ''' <summary>{"0", ""} when the branch exists and the business date reads as a date; {"1", ""} otherwise.</summary>
        Public Function FnChkValidID(ByVal strUnqId As String, ByVal strBrId As String, ByVal strBusnsDt As String, ByVal strMonth As String, ByVal strCusBr As String) As String()
            Dim dtBusns As Date
            If Not Date.TryParse(strBusnsDt, New System.Globalization.CultureInfo("en-GB"), System.Globalization.DateTimeStyles.None, dtBusns) Then Return New String() {"1", ""}
            Return New String() {If(objComm.FuncChkValidBranch(strUnqId, strBrId), "0", "1"), ""}
        End Function
    End Class
End Namespace
