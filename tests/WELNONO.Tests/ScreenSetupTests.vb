Imports WELNONO.SAM.BL

Public Class ScreenSetupTests
    ''' <summary>
    ''' Captions are looked up by table and column, so SAM_tScrMst's ScrId gives "Screen Id is not
    ''' valid." while the mapping table's ScrId gives "Mapped Screen is not valid.".
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><SAM_tScrMst><ScrId>Screen Id</ScrId><PrdID>Product Id</PrdID></SAM_tScrMst><SAM_tBusnsOprtnUIMapng><ScrId>Mapped Screen</ScrId></SAM_tBusnsOprtnUIMapng><SAM_tBusnsOprtnMst><OprtnId>Operation</OprtnId></SAM_tBusnsOprtnMst><SAM_tBusnsOprtnDetls><OptnID>Option</OptnID></SAM_tBusnsOprtnDetls><SAM_tBusnsSetlmntOptns><SetlmntId>Settlement</SetlmntId></SAM_tBusnsSetlmntOptns></ScrCaption>"

    Shared Sub New()
        ' T_SCR1 is approved ('A') and T_SCR2 pending ('P'); the view and key checks below rely on
        ' telling the two apart.
        Exec("INSERT INTO SAM_tScrMst (ScrId, ScrName, ApprvSts) VALUES ('T_SCR1', 'Approved', 'A'), ('T_SCR2', 'Pending', 'P') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tPrdMst (PrdId) VALUES ('T_PRD1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId) VALUES ('T_OP1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tOptnMst (OptnId) VALUES ('T_OPT1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsSetlmntOptns (SetlmntId) VALUES ('T_SET1') ON CONFLICT DO NOTHING")
    End Sub

    ''' <summary>
    ''' Each call builds a fresh screen object and runs FuncInitComp on it, so every check starts
    ''' from a new instance with the captions set.
    ''' </summary>
    Private Shared Function Screen() As clsBL_ScreenMaster
        Dim bl As New clsBL_ScreenMaster With {.ScrXmlCaption = Captions}
        bl.FuncInitComp()
        Return bl
    End Function

    ''' <summary>
    ''' Builds a request in the given mode with one SAM_tScrMst row; PrdID is sent empty unless a
    ''' product is given.
    ''' </summary>
    Private Shared Function Scr(ByVal strMode As String, ByVal strScrId As String, Optional ByVal strPrdId As String = "") As String
        Return Request(strMode, <SAM_tScrMst><ScrId><%= strScrId %></ScrId><PrdID><%= strPrdId %></PrdID></SAM_tScrMst>)
    End Function

    Private Shared Function Mapping() As clsBL_UIMapping
        Dim bl As New clsBL_UIMapping With {.ScrXmlCaption = Captions}
        bl.FuncInitComp()
        Return bl
    End Function

    ''' <summary>
    ''' Each row is an array of operation, option and settlement id in that order; grid.ToString()
    ''' puts the NewDataSet into UIMap_GrdXml as escaped text, not as child elements, and with no
    ''' rows the grid is an empty NewDataSet.
    ''' </summary>
    Private Shared Function Mapped(ByVal strScrId As String, ByVal ParamArray rows()() As String) As String
        Dim grid As XElement = <NewDataSet><%= rows.Select(Function(r) <ITEMDET><OprtnId><%= r(0) %></OprtnId><OptnID><%= r(1) %></OptnID><SetlmntId><%= r(2) %></SetlmntId></ITEMDET>) %></NewDataSet>
        Return Request("N", <SAM_tBusnsOprtnUIMapng><ScrId><%= strScrId %></ScrId></SAM_tBusnsOprtnUIMapng>, <TBLCONTROL><UIMap_GrdXml><%= grid.ToString() %></UIMap_GrdXml></TBLCONTROL>)
    End Function

    <Fact>
    Public Sub ViewingAScreenNeedsAKnownApprovedScreen()
        Passes(Screen.FnViewRecordValidation("uid", Scr("V", "T_SCR1")))
        ' An unknown screen reports only V002 and never P019 as well; P019 comes up only for the
        ' existing but pending T_SCR2.
        Fails(Screen.FnViewRecordValidation("uid", Scr("V", "NOPE_T")), "V002")
        Assert.Contains("Screen Id is not valid.", Screen.FnViewRecordValidation("uid", Scr("V", "NOPE_T"))(1))
        Fails(Screen.FnViewRecordValidation("uid", Scr("V", "T_SCR2")), "P019")
    End Sub

    <Fact>
    Public Sub NewScreenIdMustBeFree()
        ' FnChkScreen inverts the view check: a free id passes and a taken one fails with V023 and
        ' "Screen Id already exists.".
        Passes(Screen.FnChkScreen("uid", Scr("N", "NOPE_T")))
        Fails(Screen.FnChkScreen("uid", Scr("N", "T_SCR1")), "V023")
        Assert.Contains("Screen Id already exists.", Screen.FnChkScreen("uid", Scr("N", "T_SCR1"))(1))
    End Sub

    <Fact>
    Public Sub ScreenKeyIsTheScreenOrInNCAndGCTheProduct()
        ' In mode M the key is the screen, so the pending T_SCR2 passes and an unknown one fails;
        ' in NC and GC the product is checked instead, so an unknown screen passes with a known
        ' product and a known screen fails with an unknown product.
        Passes(Screen.FnKeyvaldtn("uid", Scr("M", "T_SCR2")))
        Fails(Screen.FnKeyvaldtn("uid", Scr("M", "NOPE_T")), "V002")
        Passes(Screen.FnKeyvaldtn("uid", Scr("NC", "NOPE_T", "T_PRD1")))
        Fails(Screen.FnKeyvaldtn("uid", Scr("GC", "T_SCR1", "NOPE_T")), "V002")
        Assert.Contains("Product Id is not valid.", Screen.FnKeyvaldtn("uid", Scr("GC", "T_SCR1", "NOPE_T"))(1))
    End Sub

    <Fact>
    Public Sub ScreenRow()
        ' FuncSelectDetails returns the single screen row as XML text, so the checks work by
        ' substring, and the other seeded screen must not appear.
        Dim strXml As String = Screen.FuncSelectDetails("uid", "T_SCR1")
        Assert.Contains("<ScrId>T_SCR1</ScrId>", strXml)
        Assert.Contains("<ApprvSts>A</ApprvSts>", strXml)
        Assert.DoesNotContain("T_SCR2", strXml)
    End Sub

    <Fact>
    Public Sub MappingRowsNeedKnownOperationOptionAndSettlement()
        ' Two identical valid rows pass, so this check does not reject duplicate rows.
        Passes(Mapping.FnChkValidDet(Mapped("T_SCR1", {"T_OP1", "T_OPT1", "T_SET1"}, {"T_OP1", "T_OPT1", "T_SET1"}), "uid"))
        Dim ret As String() = Mapping.FnChkValidDet(Mapped("T_SCR1", {"T_OP1", "T_OPT1", "T_SET1"}, {"NOPE_T", "NOPE_T", "NOPE_T"}), "uid")
        ' The bad row yields one V025 for each of its three fields, and the good row before it
        ' adds none.
        Fails(ret, "V025", "V025", "V025")
        Assert.Contains("Operation does not exist.", ret(1))
        Assert.Contains("Option does not exist.", ret(1))
        Assert.Contains("Settlement does not exist.", ret(1))
    End Sub

    <Fact>
    Public Sub MappingKeyIsAKnownScreen()
        ' Only the screen id is checked, so a mapping with no grid rows still passes for a known
        ' screen.
        Passes(Mapping.FnKeyvaldtn("uid", Mapped("T_SCR1")))
        Fails(Mapping.FnKeyvaldtn("uid", Mapped("NOPE_T")), "V002")
        Assert.Contains("Mapped Screen is not valid.", Mapping.FnKeyvaldtn("uid", Mapped("NOPE_T"))(1))
    End Sub

    <Fact>
    Public Sub AuditViewNeedsAUserOrAResource()
        ' No captions are set here, so only the message codes are asserted.
        Dim bl As New clsBL_SAMAuditView
        bl.FuncInitComp()
        Passes(bl.FnChkValidAuditBL(Request("V", <SAM_tAudit><UserId>T_usr1</UserId><ResId></ResId></SAM_tAudit>), "uid"))
        Passes(bl.FnChkValidAuditBL(Request("V", <SAM_tAudit><UserId></UserId><ResId>T_SCR1</ResId></SAM_tAudit>), "uid"))
        ' Either a user or a resource is enough; only with both empty does it fail with V017.
        Fails(bl.FnChkValidAuditBL(Request("V", <SAM_tAudit><UserId></UserId><ResId></ResId></SAM_tAudit>), "uid"), "V017")
    End Sub
End Class
