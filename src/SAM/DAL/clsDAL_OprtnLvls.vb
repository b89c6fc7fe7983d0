Namespace SAM.DAL
    ''' <summary>Checks behind the operation-level and defaulters-list screens.</summary>
    Public Class clsDAL_OprtnLvls
        Private objDA As New TTDataAccess.FRW.TTDataAccess.DataAccess

        ''' <summary>{"1", ""} when the branch already has the level for the screen and operation, else {"0", ""}.</summary>
        Public Function FnChkKeyFldExist(ByVal strUnqId As String, ByVal strBrId As String, ByVal strScrId As String, ByVal strOprtnId As String) As String()
            Return New String() {If(objDA.FnRecordExists("SELECT 1 FROM SAM_tBusnsOprtnLvls WHERE BrID = @p0 AND ScrId = @p1 AND OprtnId = @p2", strBrId, strScrId, strOprtnId), "1", "0"), ""}
        End Function

        ''' <summary>
        ''' Checks the accounts (AcctID) of the grid rows for the customer: {"1", rows ERRORNO/CTRL/VALUE} when
        ''' some account is unknown (P101), the customer's not (P102) or already listed (P103), else {"-1", ""}.
        ''' </summary>
        Public Function FnChkActid(ByVal strUnqId As String, ByVal strRowsXml As String, ByVal strCusId As String) As String()
            Dim dsRows As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strRowsXml)
            Dim lstAcctIds As New List(Of String)
            Dim dsErr As DataSet
            If dsRows.Tables.Count = 0 OrElse Not dsRows.Tables(0).Columns.Contains("AcctID") Then Return New String() {"-1", ""}
            For Each row As DataRow In dsRows.Tables(0).Rows
                If Not lstAcctIds.Contains(row("AcctID").ToString()) Then lstAcctIds.Add(row("AcctID").ToString())
            Next
            dsErr = objDA.FnRtnDS("SELECT CASE WHEN a.AcctID IS NULL THEN 'P101' WHEN a.CusID <> @p1 THEN 'P102' ELSE 'P103' END AS ""ERRORNO"", " &
                                  "CASE WHEN a.AcctID IS NULL THEN 'AcctID' ELSE 'CusID' END AS ""CTRL"", v.AcctID AS ""VALUE"" " &
                                  "FROM unnest(@p0::text[]) WITH ORDINALITY AS v(AcctID, n) LEFT JOIN LON_tCusAcct a ON a.AcctID = v.AcctID " &
                                  "WHERE a.AcctID IS NULL OR a.CusID <> @p1 OR EXISTS (SELECT 1 FROM LON_tDefaultersList d WHERE d.CusID = @p1 AND d.AcctID = v.AcctID) ORDER BY v.n", lstAcctIds.ToArray(), strCusId)
            If dsErr.Tables(0).Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", dsErr.GetXml()}
        End Function
    End Class
End Namespace
