Imports WELNONO.SAM.BL

Public Class SequenceCreatorTests
    ''' <summary>
    ''' ChargeCaptions is joined in so the charge grid check has labels for its messages.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><SAM_tSeqInitial><Purpose>Purpose</Purpose><Location>Location</Location></SAM_tSeqInitial><FRW_tBRuleLnk><CallerTypeId>Caller</CallerTypeId></FRW_tBRuleLnk>" &
        "<SAM_tBusnsAcctTrfmapng><OprtnID>Operation</OprtnID></SAM_tBusnsAcctTrfmapng>" & ChargeCaptions & "</ScrCaption>"
    Private ReadOnly bl As New BL_SAMSequenceCreator With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        AddTransferMappings()
        Exec("INSERT INTO FRW_tBRuleLnk VALUES ('CHG', 'PPC1', 'PR1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBrMst (BrId) VALUES ('PB1') ON CONFLICT DO NOTHING")
        ' With no column list the values follow table order: purpose, branch, approval status;
        ' PSQ1 is approved and PSQ2 pending, both for branch PB1.
        Exec("INSERT INTO SAM_tSeqInitial VALUES ('PSQ1', 'PB1', 'A'), ('PSQ2', 'PB1', 'P') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub DefinedPurposeAnswersV023AndUnknownV031()
        ' Any defined purpose is found here, the pending PSQ2 included; only an unknown one fails.
        AssertCheck(AddressOf bl.FnChkOperationID, "PSQ2", "NOPE_P", "Purpose")
    End Sub

    <Fact>
    Public Sub ApprovedPurposeAnswersV023AndPendingV031()
        ' This check also needs approval, so the pending PSQ2 now fails where it passed above.
        AssertCheck(AddressOf bl.FnChkOperationIDExixts, "PSQ1", "PSQ2", "Purpose")
    End Sub

    <Fact>
    Public Sub ProductChargeWithRulesAnswersV023AndOtherV031()
        AssertCheck(AddressOf bl.FnChkPrdChrgID, "PPC1", "PPR1", "Caller")
    End Sub

    <Fact>
    Public Sub OperationOfTheMasterAnswersV023AndUnknownV031()
        AssertCheck(AddressOf bl.FnCheckOperationID, "PTA2", "NOPE_P", "Operation")
    End Sub

    <Fact>
    Public Sub LocationGridPassesBranchesAndFailsFirstOtherWithV031()
        ' PB1 is a seeded branch, so a one-row grid of it passes with no message at all.
        Dim ret As String() = bl.FnGridValidation("uid", "PSQ1", Grid("GRDItems_GrdXml", <ITEMDET><Location>PB1</Location></ITEMDET>), "", "en-US")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
        ' The valid branch row comes first, so the V031 is raised by the later, unknown location.
        ret = bl.FnGridValidation("uid", "PSQ1", Grid("GRDItems_GrdXml", <ITEMDET><Location>PB1</Location></ITEMDET>, <ITEMDET><Location>NOPE_P</Location></ITEMDET>), "", "en-US")
        AssertOutcome(ret, "0", "V031", "Location is not valid.")
    End Sub

    <Fact>
    Public Sub ChargeGridPassesKnownProductChargesAndFailsFirstUnknown()
        ' The charge grid is checked for product PPR1, the same way as on the transfer mapping
        ' screen.
        AssertChargeGrid(Function(x) bl.FnGridValidChrBOLnk("uid", "PPR1", x, "", "en-US"))
    End Sub
End Class
