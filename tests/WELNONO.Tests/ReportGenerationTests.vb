Imports WELNONO.SAM.BL

Public Class ReportGenerationTests
    ''' <summary>
    ''' The captions span four tables, giving the labels Routine, Report, Caller, Report Code and
    ''' Operation that the checks below expect in their messages.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><FRW_tSchldRpts><RoutineRptCode>Routine</RoutineRptCode><RptCode>Report</RptCode></FRW_tSchldRpts><FRW_tBRuleLnk><CallerTypeId>Caller</CallerTypeId></FRW_tBRuleLnk>" &
        "<FRW_tReportMain><ReportCode>Report Code</ReportCode></FRW_tReportMain><SAM_tBusnsAcctTrfmapng><OprtnID>Operation</OprtnID></SAM_tBusnsAcctTrfmapng></ScrCaption>"
    Private ReadOnly bl As New BL_ReportGeneration_Add With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        AddTransferMappings()
        ' Gives charge PPC1 a business rule link, which is what lets PPC1 pass the product charge
        ' check while PPR1 does not.
        Exec("INSERT INTO FRW_tBRuleLnk VALUES ('CHG', 'PPC1', 'PR1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO FRW_tReportMain VALUES ('PRP1'), ('PRP2') ON CONFLICT DO NOTHING")
        ' Only PRP1 is scheduled under routine PRT1; PRP2 exists in FRW_tReportMain but has no
        ' schedule.
        Exec("INSERT INTO FRW_tSchldRpts VALUES ('PRT1', 'PRP1') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub ScheduledReportAnswersV023AndUnscheduledV031()
        ' The lambda fixes the routine to PRT1 and passes the other arguments through, so PRP1 is
        ' expected to be found and the unscheduled PRP2 not.
        AssertCheck(Function(u, r, e, l) bl.FnChkOperationRptCode(u, "PRT1", r, e, l), "PRP1", "PRP2", "Routine")
    End Sub

    <Fact>
    Public Sub KnownReportAnswersV023AndUnknownV031()
        ' Here the unscheduled PRP2 counts as found, as this check only asks whether the report
        ' exists, and only an unknown code fails.
        AssertCheck(Function(u, r, e, l) bl.FnChkValidRptCode(u, "PRT1", r, e, l), "PRP2", "NOPE_P", "Report")
    End Sub

    <Fact>
    Public Sub ProductChargeWithRulesAnswersV023AndOtherV031()
        AssertCheck(AddressOf bl.FnChkPrdChrgID, "PPC1", "PPR1", "Caller")
    End Sub

    <Fact>
    Public Sub ReportGridPassesKnownReportsAndFailsFirstUnknownWithV031()
        Dim ret As String() = bl.FnGridValidation("uid", "PRT1", Grid("RPTGRD_GrdXml", <ITEMDET><ReportCode>PRP1</ReportCode></ITEMDET>), "", "en-US")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
        ' The valid row comes first, so the V031 comes from the later, unknown row.
        ret = bl.FnGridValidation("uid", "PRT1", Grid("RPTGRD_GrdXml", <ITEMDET><ReportCode>PRP1</ReportCode></ITEMDET>, <ITEMDET><ReportCode>NOPE_P</ReportCode></ITEMDET>), "", "en-US")
        AssertOutcome(ret, "0", "V031", "Report Code is not valid.")
    End Sub

    <Fact>
    Public Sub OperationChecksAnswerV023WhenFoundAndV031Otherwise()
        ' The same seeded mappings answer the three checks differently: PTA2 is found by
        ' FnCheckOperationID, FnChkOperationIDExixts finds PTA1 but not PTA2, and
        ' Fnoperationvalidation does the reverse, with an empty string filling its third argument.
        AssertCheck(AddressOf bl.FnCheckOperationID, "PTA2", "NOPE_P", "Operation")
        AssertCheck(AddressOf bl.FnChkOperationIDExixts, "PTA1", "PTA2", "Operation")
        AssertCheck(Function(u, o, e, l) bl.Fnoperationvalidation(u, o, "", e, l), "PTA2", "PTA1", "Operation")
    End Sub
End Class
