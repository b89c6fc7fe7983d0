Imports WELNONO.SAM.BL

Public Class BusnsRuleTests
    Private Const Captions As String = "<ScrCaption><FRW_tBRuleLnk><CallerType>Caller Type</CallerType><CallerTypeId>Caller</CallerTypeId><BruleId>Linked Rule</BruleId></FRW_tBRuleLnk>" &
        "<FRW_tBusnsRulesEnt><BRuleId>Rule</BRuleId></FRW_tBusnsRulesEnt><FRW_BusnssubRules><SubRuleID>Sub Rule</SubRuleID></FRW_BusnssubRules>" & ChargeCaptions & "</ScrCaption>"
    Private ReadOnly link As New BL_FRWBusnsRuleLink_aspx With {.ScrXmlCaption = Captions}
    Private ReadOnly rule As New BL_FRWBusnsRulesEnt With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        Exec("INSERT INTO SAM_tOptnTypeMst (OptnTypeId) VALUES ('POT1') ON CONFLICT DO NOTHING")
        ' PR1 has option type POT1 and status A; PR2 has no option type and status P. The contrast
        ' between the two rules drives every pass and fail below.
        Exec("INSERT INTO FRW_tBusnsRulesEnt VALUES ('PR1', 'POT1', 'A'), ('PR2', NULL, 'P') ON CONFLICT DO NOTHING")
        ' Rule PR1 is linked twice: once to charge PPC1 and once to product PPR1.
        Exec("INSERT INTO FRW_tBRuleLnk VALUES ('CHG', 'PPC1', 'PR1'), ('PRD', 'PPR1', 'PR1') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub LinkedCallerAnswersV023AndUnlinkedV031()
        ' A linked caller still returns status "-1" but carries a V023 "already exists" message;
        ' only an unlinked caller gets "0".
        AssertOutcome(link.FnChkCallerType("uid", "CHG", "PPC1", "", "en-US"), "-1", "V023", "Caller Type already exists.")
        AssertOutcome(link.FnChkCallerType("uid", "CHG", "NOPE_P", "", "en-US"), "0", "V031", "Caller Type is not valid.")
    End Sub

    <Fact>
    Public Sub CallerOfItsTypeAnswersV023AndOfAnotherTypeV031()
        ' POP2 is the operation seeded by AddProductCharges, so caller type OPR accepts it, while
        ' PPC1 is a charge and not a product, so PRD rejects it.
        AssertOutcome(link.FnChkValidCallerTypeID("uid", "OPR", "POP2", "", "en-US"), "-1", "V023", "Caller Type already exists.")
        AssertOutcome(link.FnChkValidCallerTypeID("uid", "PRD", "PPC1", "", "en-US"), "0", "V031", "Caller Type is not valid.")
    End Sub

    <Fact>
    Public Sub LinkedProductChargeAnswersV023AndProductV031()
        AssertOutcome(link.FnChkPrdChrgID("uid", "PPC1", "", "en-US"), "-1", "V023", "Caller already exists.")
        ' PPR1 is a product, not a charge, so the charge check rejects it.
        AssertOutcome(link.FnChkPrdChrgID("uid", "PPR1", "", "en-US"), "0", "V031", "Caller is not valid.")
    End Sub

    <Fact>
    Public Sub LinkGridPassesApprovedRulesAndFailsFirstOtherWithV031()
        Dim ret As String() = link.FnGridValidation("uid", "PRD", "PPR1", Grid("GRDBRDetails_GrdXml", <ITEMDET><BruleId>PR1</BruleId></ITEMDET>), "", "en-US")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
        ' PR1 passes in the first row, but PR2 is pending (status P), so the grid fails with V031
        ' on that second row.
        ret = link.FnGridValidation("uid", "PRD", "PPR1", Grid("GRDBRDetails_GrdXml", <ITEMDET><BruleId>PR1</BruleId></ITEMDET>, <ITEMDET><BruleId>PR2</BruleId></ITEMDET>), "", "en-US")
        AssertOutcome(ret, "0", "V031", "Linked Rule is not valid.")
    End Sub

    <Fact>
    Public Sub LinkChargeGridPassesKnownProductChargesAndFailsFirstUnknown()
        AssertChargeGrid(Function(x) link.FnGridValidChrBOLnk("uid", "PPR1", x, "", "en-US"))
    End Sub

    <Fact>
    Public Sub RuleOfAProductAnswersV023AndOtherV031()
        AssertOutcome(rule.FnChkPrd("uid", "PR1", "", "en-US"), "-1", "V023", "Rule already exists.")
        AssertOutcome(rule.FnChkPrd("uid", "PR2", "", "en-US"), "0", "V031", "Rule is not valid.")
    End Sub

    <Fact>
    Public Sub DefinedRuleAnswersV023AndUnknownV031()
        AssertOutcome(rule.FnChkBruleID("uid", "PR2", "", "en-US"), "-1", "V023", "Rule already exists.")
        AssertOutcome(rule.FnChkBruleID("uid", "NOPE_P", "", "en-US"), "0", "V031", "Rule is not valid.")
    End Sub

    Private Function SubRules(ByVal strSubRuleId As String) As String()
        ' Every row sends option type X, so the result turns on the rule's stored option type: PR1
        ' (POT1) passes and PR2 (null) fails, even though PR2 exists.
        Return rule.FnGridValidation("uid", Grid("GRDSubRules_GrdXml", <ITEMDET><SubRuleID><%= strSubRuleId %></SubRuleID><OptnType>X</OptnType></ITEMDET>), "", "en-US")
    End Function

    <Fact>
    Public Sub SubRuleGridPassesDefinedRulesWithKnownOptionType()
        Dim ret As String() = SubRules("PR1")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
    End Sub

    <Fact>
    Public Sub SubRuleGridFailsUnknownRuleAndRuleWithoutKnownOptionType()
        AssertOutcome(SubRules("NOPE_P"), "0", "V031", "Sub Rule is not valid.")
        AssertOutcome(SubRules("PR2"), "0", "V031", "Sub Rule is not valid.")
    End Sub

    <Fact>
    Public Sub RuleGridPassesApprovedRulesAndFailsFirstOtherWithV031()
        ' Each row keeps charge PPC1 fixed and varies only the rule id, so approved PR1 passes and
        ' pending PR2 fails.
        Dim row = Function(strRule As String) <ITEMDET><BRuleID><%= strRule %></BRuleID><PrdChrgID>PPC1</PrdChrgID></ITEMDET>
        Dim ret As String() = rule.FnGridValidChrBOLnk("uid", "PR1", Grid("GRDSubRules_GrdXml", row("PR1")), "", "en-US")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
        AssertOutcome(rule.FnGridValidChrBOLnk("uid", "PR1", Grid("GRDSubRules_GrdXml", row("PR2")), "", "en-US"), "0", "V031", "Rule is not valid.")
    End Sub
End Class
