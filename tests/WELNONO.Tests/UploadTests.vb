Imports WELNONO.BL_SysAdmin

Public Class UploadTests
    <Theory>
    <InlineData(GetType(BL_CoroacctUp))>
    <InlineData(GetType(BL_DataUpload))>
    <InlineData(GetType(BL_DiffintereUp))>
    <InlineData(GetType(BL_ECSUpload))>
    <InlineData(GetType(BL_EduCess))>
    <InlineData(GetType(BL_FAUpload))>
    <InlineData(GetType(BL_FutureMarkingUpld))>
    <InlineData(GetType(BL_HighEdu))>
    <InlineData(GetType(BL_LSWant))>
    <InlineData(GetType(BL_Micrupload))>
    <InlineData(GetType(BL_NHBClaim))>
    <InlineData(GetType(BL_NachUpload))>
    <InlineData(GetType(BL_ROIUpload))>
    <InlineData(GetType(BL_ReconUpload_Add))>
    <InlineData(GetType(BL_RefinUpload))>
    <InlineData(GetType(BL_ServiceTax))>
    <InlineData(GetType(BL_SweepInOut))>
    <InlineData(GetType(BL_TDSDeposit))>
    <InlineData(GetType(BL_TDSOthers))>
    <InlineData(GetType(BL_TakeOver_Bulk))>
    Public Sub UploadRecordValidationPasses(ByVal blType As Type)
        ' bl is typed Object, so FnRecValdtn is bound late at run time and needs Option Strict
        ' Off; each listed type needs a public parameterless constructor and a FnRecValdtn that
        ' takes two strings.
        Dim bl As Object = Activator.CreateInstance(blType)
        ' Only the pass flag is asserted: given code CODE1, every upload class is expected to
        ' return "-1".
        Assert.Equal("-1", bl.FnRecValdtn("uid", "CODE1")(0))
    End Sub

    <Fact>
    Public Sub NachReversalPassesParsedRequestAndThrowsOnUnparsableOne()
        Dim bl As New WELNONO.BL_NACH.BL_NACHReversal
        ' The NACH reversal class takes a full request XML instead of a code, with a NACH_tRev row
        ' as its table.
        Assert.Equal("-1", bl.FnRecValdtn("uid", Request("N", <NACH_tRev><RefNo>R1</RefNo></NACH_tRev>))(0))
        ' "<Request>" is never closed, so parsing it fails, and the test expects the exception to
        ' reach the caller instead of a "0" reply.
        Assert.ThrowsAny(Of Exception)(Function() bl.FnRecValdtn("uid", "<Request>"))
    End Sub

    <Fact>
    Public Sub BankSettingReturnsTheRebuiltRequest()
        Dim bl As New WELNONO.BL_BankSetting
        ' The second element carries the request XML back, with both the table row and the mode in
        ' evOprtnTag intact.
        Dim ret As String() = bl.FnKeyFiledValdtion("uid", Request("M", <SAM_tBankSetting><BankName>Bank</BankName></SAM_tBankSetting>))
        Assert.Equal("-1", ret(0))
        Assert.Contains("<BankName>Bank</BankName>", ret(1))
        Assert.Contains("<evOprtnTag>M</evOprtnTag>", ret(1))
        ' Record validation of the same request is only checked for its pass flag.
        Assert.Equal("-1", bl.FnRecordValdtion("uid", Request("M", <SAM_tBankSetting><BankName>Bank</BankName></SAM_tBankSetting>))(0))
    End Sub
End Class
