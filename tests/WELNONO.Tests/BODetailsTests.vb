Imports WELNONO.SysAdmin_BL

Public Class BODetailsTests
    ''' <summary>
    ''' The asserted message texts come from these captions: OprtnId under
    ''' Sam_tBusnsOprtnBrchProfile reads "Operation" and SetlmntId under sam_tbusnssetlmntoptns
    ''' reads "Settlement", so "Operation already exists." is caption plus message.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><Sam_tBusnsOprtnBrchProfile><OprtnId>Operation</OprtnId></Sam_tBusnsOprtnBrchProfile><sam_tbusnssetlmntoptns><SetlmntId>Settlement</SetlmntId></sam_tbusnssetlmntoptns></ScrCaption>"
    Private ReadOnly bl As New clsBL_BODetails_add With {.ScrXmlCaption = Captions}

    Shared Sub New()
        ' ON CONFLICT DO NOTHING keeps seeding repeatable, because other test classes insert
        ' overlapping rows such as PST1 into the same database.
        Exec("INSERT INTO SAM_tBrMst (BrId) VALUES ('PB1'), ('PB2'), ('PB3') ON CONFLICT DO NOTHING")
        ' Only PB2 is given menu access from PB1 and PB3 is not, which is why PB2 counts as opened
        ' and PB3 fails with V012 below.
        Exec("INSERT INTO SAM_tBrMnuAcs VALUES ('PB1', 'PB2', 'MNU01') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId, ApprvSts) VALUES ('PBO1', 'A') ON CONFLICT DO NOTHING")
        ' All three branches carry profile PBO1, so a failure for PB3 comes from branch access and
        ' not from a missing profile.
        Exec("INSERT INTO Sam_tBusnsOprtnBrchProfile VALUES ('PB1', 'PBO1'), ('PB2', 'PBO1'), ('PB3', 'PBO1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsSetlmntOptns (SetlmntId) VALUES ('PST1') ON CONFLICT DO NOTHING")
    End Sub

    ''' <summary>A request of the user of branch PB1 for the profile of the branch and operation.</summary>
    Private Function Req(ByVal strMode As String, ByVal strBrId As String, ByVal strOprtnId As String) As String
        Dim xReq As XElement = XElement.Parse(Request(strMode, <Sam_tBusnsOprtnBrchProfile><OprtngBrid><%= strBrId %></OprtngBrid><OprtnId><%= strOprtnId %></OprtnId></Sam_tBusnsOprtnBrchProfile>,
                                                     <TBLCONTROL><GRDSubRules_GrdXml/></TBLCONTROL>))
        ' The request's environment names PB1 as the user's branch; the branch being checked is
        ' compared against this branch.
        xReq.Element("EnvVar").Add(<evBrId>PB1</evBrId>)
        Return xReq.ToString()
    End Function

    Private Function Key(ByVal strMode As String, ByVal strBrId As String, ByVal strOprtnId As String) As String()
        ' The result is a pair: element 0 is the status ("-1" pass, "0" fail) and element 1 the
        ' message XML the assertions read codes and text from.
        Return bl.FnKeyFiledValdtion("uid", Req(strMode, strBrId, strOprtnId), "", "en-US")
    End Function

    <Fact>
    Public Sub NewProfileFailsWithV023WhenItExistsAndV031WhenNot()
        AssertOutcome(Key("N", "PB1", "PBO1"), "0", "V023", "Operation already exists.")
        AssertOutcome(Key("N", "PB1", "NOPE_P"), "0", "V031", "Operation is not valid.")
        ' For a branch that is not opened and an unknown operation, the key check keeps going and
        ' reports both codes, V012 then V031, instead of stopping at the first.
        Assert.Equal({"V012", "V031"}, Codes(Key("N", "PB3", "NOPE_P")(1)))
    End Sub

    <Fact>
    Public Sub ModifyPassesProfileOfOwnOrOpenedBranch()
        Dim ret As String() = Key("M", "PB1", "PBO1")
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ' Mode V is accepted like M, and PB2 passes only through the PB1-to-PB2 menu access row.
        Assert.Equal("-1", Key("V", "PB2", "PBO1")(0))
    End Sub

    <Fact>
    Public Sub ModifyFailsUnknownProfileWithV002AndBranchNotOpenedWithV012()
        AssertOutcome(Key("M", "PB1", "NOPE_P"), "0", "V002", "Operation is not valid.")
        AssertOutcome(Key("V", "PB3", "PBO1"), "0", "V012", "The id entered is not valid.")
    End Sub

    Private Function Settlements(ByVal ParamArray ids() As String) As String()
        ' Each id becomes one ITEMDET row in the BoBrchprofileDetls_GrdXml column, so
        ' Settlements("PST1", "NOPE_P") sends two rows in that order.
        Return bl.FnGridValidation("uid", Grid("BoBrchprofileDetls_GrdXml", ids.Select(Function(id) <ITEMDET><SetlmntId><%= id %></SetlmntId></ITEMDET>).ToArray()), "", "en-US")
    End Function

    <Fact>
    Public Sub GridPassesKnownSettlementsAndFailsFirstUnknownWithV031()
        Dim ret As String() = Settlements("PST1")
        Assert.Equal("-1", ret(0))
        ' A passing grid check leaves the message slot Nothing rather than an empty message,
        ' unlike the key check above.
        Assert.Null(ret(1))
        ' The known first row adds nothing, so exactly one V031 is expected, and it is for the
        ' unknown second row.
        AssertOutcome(Settlements("PST1", "NOPE_P"), "0", "V031", "Settlement is not valid.")
    End Sub

    <Fact>
    Public Sub RecordPassesApprovedOperationOfAKnownBranchAndFailsOtherWithV002()
        Assert.Equal("-1", bl.FnRecordValdtion("uid", Req("M", "PB1", "PBO1"))(0))
        AssertOutcome(bl.FnRecordValdtion("uid", Req("M", "PB1", "NOPE_P")), "0", "V002", "Operation is not valid.")
        ' An unknown operation and an unknown branch give the same V002 "Operation is not valid."
        ' message, so the text alone does not show which part failed.
        AssertOutcome(bl.FnRecordValdtion("uid", Req("M", "NOPE_P", "PBO1")), "0", "V002", "Operation is not valid.")
    End Sub
End Class
