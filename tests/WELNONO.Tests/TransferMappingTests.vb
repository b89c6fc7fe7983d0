Imports WELNONO.SAM.BL

Public Class TransferMappingTests
    ''' <summary>
    ''' The two tables give different labels: "Allowed Operation" for the grid column and "Mapped
    ''' Operation" for the operation being mapped.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><SAM_tBusnsAcctTrfmapng><OprtnID>Operation</OprtnID><AllowedOprtnID>Allowed Operation</AllowedOprtnID></SAM_tBusnsAcctTrfmapng>" &
        "<SAM_tBusnsOprtnMst><OprtnID>Mapped Operation</OprtnID></SAM_tBusnsOprtnMst>" & ChargeCaptions & "</ScrCaption>"
    Private ReadOnly bl As New BL_A_CTransferMapping_Add With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        AddTransferMappings()
    End Sub

    <Fact>
    Public Sub MappedOperationAnswersV023AndUnmappedV031()
        ' PTA2 is expected to be found as a mapped operation and PTA3 not.
        AssertCheck(AddressOf bl.FnChkOperationID, "PTA2", "PTA3", "Operation")
    End Sub

    <Fact>
    Public Sub AllowedOperationAnswersV023AndOtherV031()
        ' PTA3 is expected to be found as an allowed operation and PTA1 not.
        AssertCheck(AddressOf bl.FnChkComIDExist, "PTA3", "PTA1", "Operation")
    End Sub

    <Fact>
    Public Sub OperationOfTheMasterAnswersV023AndUnknownV031()
        AssertCheck(AddressOf bl.FnCheckOperationID, "PTA2", "NOPE_P", "Operation")
    End Sub

    <Fact>
    Public Sub ApprovedMappingAnswersV023AndPendingV031()
        ' The approved PTA1 is found and the pending PTA2 is not.
        AssertCheck(AddressOf bl.FnChkOperationIDExixts, "PTA1", "PTA2", "Operation")
    End Sub

    <Fact>
    Public Sub PendingMappingAnswersV023AndApprovedV031()
        ' The reverse of the approved check: the pending PTA2 is found and the approved PTA1 is
        ' not; the empty string fills the third argument.
        AssertCheck(Function(u, o, e, l) bl.Fnoperationvalidation(u, o, "", e, l), "PTA2", "PTA1", "Operation")
    End Sub

    <Fact>
    Public Sub ApprovedOperationAnswersV023AndPendingV031()
        AssertCheck(AddressOf bl.FnChkOperationIDValid, "PTA1", "PTA2", "Operation")
    End Sub

    ''' <summary>
    ''' Runs grid validation for the given operation with a one-row grid holding a single allowed
    ''' operation.
    ''' </summary>
    Private Function Check(ByVal strOprtnId As String, ByVal strAllowed As String) As String()
        Return bl.FnGridValidation("uid", strOprtnId, Grid("OPGRD_GrdXml", <ITEMDET><AllowedOprtnID><%= strAllowed %></AllowedOprtnID></ITEMDET>), "", "en-US")
    End Function

    <Fact>
    Public Sub GridOfApprovedOtherOperationsPasses()
        Dim ret As String() = Check("PTA1", "PTA3")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
    End Sub

    <Fact>
    Public Sub GridFailsUnapprovedAllowedOperationAndReverseMappingWithV031()
        ' An allowed operation that is not approved fails under its own caption; with PTA3 as the
        ' mapped operation the failure names the mapped operation instead, whether the allowed one
        ' is PTA1 or PTA3 itself.
        AssertOutcome(Check("PTA1", "PTA2"), "0", "V031", "Allowed Operation is not valid.")
        AssertOutcome(Check("PTA3", "PTA1"), "0", "V031", "Mapped Operation is not valid.")
        AssertOutcome(Check("PTA3", "PTA3"), "0", "V031", "Mapped Operation is not valid.")
    End Sub

    <Fact>
    Public Sub ChargeGridPassesKnownProductChargesAndFailsFirstUnknown()
        ' The charge grid is checked for product PPR1, the same way as on the sequence creator
        ' screen.
        AssertChargeGrid(Function(x) bl.FnGridValidChrBOLnk("uid", "PPR1", x, "", "en-US"))
    End Sub
End Class
