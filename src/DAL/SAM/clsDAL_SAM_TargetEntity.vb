Namespace SAM.DAL
    ''' <summary>Monthly branch targets (INS_tTargetEnt).</summary>
    Public Class clsDAL_SAM_TargetEntity
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>{"1", ""} when the target exists, {"", ""} when not.</summary>
        Public Function FnValidCheck(ByVal strUnqId As String, ByVal strTargetId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM INS_tTargetEnt WHERE TargetID = @p0", strTargetId), "1", ""), ""}
        End Function

        ''' <summary>
        ''' {"0", ""} when the month is free for the branch's target; {"1", ""} when the branch already
        ''' has a target in that month or the date does not read as a date.
        ''' </summary>
        Public Function FnChkValidID(ByVal strUnqId As String, ByVal strBrId As String, ByVal strBusnsDt As String, ByVal strMonth As String, ByVal strCusBr As String) As String()
            Dim dtMonth As Date
            If Not Date.TryParse(strMonth, New System.Globalization.CultureInfo("en-GB"), System.Globalization.DateTimeStyles.None, dtMonth) Then Return New String() {"1", ""}
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM INS_tTargetEnt WHERE BrId = @p0 AND date_trunc('month', BusnsDt) = date_trunc('month', @p1::date)", strBrId, dtMonth), "1", "0"), ""}
        End Function
    End Class
End Namespace
