Imports WELNONO.SAM.BL

Public Class OprtnLvlsTests
    Private Const Captions As String = "<ScrCaption><LON_tDefaultersList><CusID>Customer Id</CusID><AcctID>Account Id</AcctID></LON_tDefaultersList></ScrCaption>"
    Private ReadOnly bl As New clsBL_OprtnLvls With {.ScrXmlCaption = Captions}

    Shared Sub New()
        ' A level exists only for branch PB1 with screen PSCR1 and operation POP1.
        Exec("INSERT INTO SAM_tBusnsOprtnLvls VALUES ('PB1', 'PSCR1', 'POP1') ON CONFLICT DO NOTHING")
        ' PA1 and PA4 belong to customer PC1 and PA2 to PC2; PA4 is also already on the defaulters
        ' list.
        Exec("INSERT INTO LON_tCusAcct VALUES ('PA1', 'PC1'), ('PA2', 'PC2'), ('PA4', 'PC1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO LON_tDefaultersList VALUES ('PC1', 'PA4') ON CONFLICT DO NOTHING")
    End Sub

    Private Function Level(ByVal strBrId As String) As String()
        Return bl.FnRecValdtn("uid", Request("N", <SAM_tBusnsOprtnLvls><BrID><%= strBrId %></BrID></SAM_tBusnsOprtnLvls>,
                                             <SAM_tBusnsOprtnUIMapng><ScrId>PSCR1</ScrId><OprtnId>POP1</OprtnId></SAM_tBusnsOprtnUIMapng>))
    End Function

    <Fact>
    Public Sub ExistingLevelAnswersOneNewLevelMinusOneAndARequestWithoutMappingThrows()
        ' Here status "1" means the level already exists and "-1" means it is new; the check does
        ' not return "0" for either case.
        Assert.Equal("1", Level("PB1")(0))
        Assert.Equal("-1", Level("NOPE_P")(0))
        ' The check reads the SAM_tBusnsOprtnUIMapng part of the request, so a request without it
        ' throws instead of returning a status.
        Assert.ThrowsAny(Of Exception)(Function() bl.FnRecValdtn("uid", Request("N", <SAM_tBusnsOprtnLvls><BrID>PB1</BrID></SAM_tBusnsOprtnLvls>)))
    End Sub

    Private Function Defaulters(ByVal ParamArray rows() As XElement) As String()
        Dim strGrid As String = New XElement("NewDataSet", rows).ToString()
        Return bl.FnChkDefaulterlst("uid", Request("N", <LON_tDefaultersList><CusID>PC1</CusID></LON_tDefaultersList>,
                                                   <TBLCONTROL><GDefaulterLst_GrdXml><%= strGrid %></GDefaulterLst_GrdXml></TBLCONTROL>))
    End Function

    Private Function Row(ByVal strAcctId As String, ByVal strStatus As String) As XElement
        Return <ITEMDET><AcctID><%= strAcctId %></AcctID><GrdRecStatus><%= strStatus %></GrdRecStatus></ITEMDET>
    End Function

    <Fact>
    Public Sub NewRowsWithTheCustomersAccountsPass()
        ' Only rows marked NI are checked, so the unknown account in the OLD row does not fail the
        ' grid.
        Dim ret As String() = Defaulters(Row("PA1", "NI"), Row("NOPE_P", "OLD"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub NewRowsWithBadAccountsFailOneMessageEach()
        ' Each bad NI row adds its own code, in row order: P101 for the unknown account, P102 for
        ' PA2 (an account of another customer) and P103 for PA4 (already on the list).
        Dim ret As String() = Defaulters(Row("NOPE_P", "NI"), Row("PA2", "NI"), Row("PA4", "NI"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"P101", "P102", "P103"}, Codes(ret(1)))
        Assert.Contains("Not an account of this Customer Id: Account Id PA2", ret(1))
    End Sub

    <Fact>
    Public Sub GridValidationPassesParsedGrid()
        ' Any well-formed grid passes here; no row contents are checked.
        Assert.Equal("-1", bl.FnGridvalidation("uid", "<NewDataSet><ITEMDET><A>1</A></ITEMDET></NewDataSet>")(0))
    End Sub
End Class
