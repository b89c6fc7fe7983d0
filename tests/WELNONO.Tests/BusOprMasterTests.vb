Imports WELNONO.SAM.BL

Public Class BusOprMasterTests
    Private Const Captions As String = "<ScrCaption><SAM_tBusnsOprtnMst><OprtnId>Operation Id</OprtnId><PrdID>Product</PrdID></SAM_tBusnsOprtnMst></ScrCaption>"

    Shared Sub New()
        ' One row is seeded for each master the checks look up: operation POP1, product PBP1,
        ' operation type PTY1, GL head PGL1, option type POT1 and settlement PST1.
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId) VALUES ('POP1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBOPrdMst (PrdId) VALUES ('PBP1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tOprtnTypeMst (OprtnTypeId) VALUES ('PTY1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tGLHeadMst (GLHeadId) VALUES ('PGL1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tOptnTypeMst (OptnTypeId) VALUES ('POT1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsSetlmntOptns (SetlmntId) VALUES ('PST1') ON CONFLICT DO NOTHING")
    End Sub

    Private Function Req(ByVal strMode As String, ByVal strOprtnId As String, ByVal strPrdId As String) As String
        Return Request(strMode, <SAM_tBusnsOprtnMst><OprtnId><%= strOprtnId %></OprtnId><PrdID><%= strPrdId %></PrdID></SAM_tBusnsOprtnMst>)
    End Function

    Private Function NewBL() As clsBL_BusOprMaster
        ' Each call builds a new instance, so the checks in one test share nothing but the
        ' database rows.
        Return New clsBL_BusOprMaster With {.ScrXmlCaption = Captions}
    End Function

    <Fact>
    Public Sub ExistsCheckPassesKnownOperationForModifyAndNewOperationForAdd()
        ' The existence check depends on mode: M needs the operation to exist, while N needs it to
        ' be absent.
        Assert.Equal("-1", NewBL().FnChkExists("uid", Req("M", "POP1", "PBP1"))(0))
        Dim ret As String() = NewBL().FnChkExists("uid", Req("N", "NOPE_P", "PBP1"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub ExistsCheckFailsUnknownOnModifyWithV002AndKnownOnAddWithV023()
        ' Mode V is handled like M, so an unknown operation gives V002 with the OprtnId caption
        ' "Operation Id".
        Dim ret As String() = NewBL().FnChkExists("uid", Req("V", "NOPE_P", "PBP1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Operation Id is not valid.", ret(1))
        ret = NewBL().FnChkExists("uid", Req("N", "POP1", "PBP1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Operation Id already exists.", ret(1))
    End Sub

    <Fact>
    Public Sub ProductCheckPassesBOProductAndFailsOtherWithV002()
        ' The product must be a row of SAM_tBOPrdMst; PBP1 is seeded there, and any other id gives
        ' V002 with the "Product" caption.
        Assert.Equal("-1", NewBL().FnChkvalidproduct("uid", Req("N", "POP1", "PBP1"))(0))
        Dim ret As String() = NewBL().FnChkvalidproduct("uid", Req("N", "POP1", "NOPE_P"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Product is not valid.", ret(1))
    End Sub

    Private Function DetReq(ByVal strMode As String, ByVal strOprtn As String, ByVal strType As String, ByVal strGL As String, ByVal strOptnTy As String, ByVal strSetl As String) As String
        ' The detail grids are turned into strings before they are embedded, so they travel as
        ' escaped text inside the request and not as child elements.
        Dim strOprDet As String = <NewDataSet><ITEMDET><GLHeadId><%= strGL %></GLHeadId><OptnTypeId><%= strOptnTy %></OptnTypeId></ITEMDET></NewDataSet>.ToString()
        Dim strSetlDet As String = <NewDataSet><ITEMDET><SetlmntId><%= strSetl %></SetlmntId></ITEMDET></NewDataSet>.ToString()
        Return Request(strMode, <SAM_tBusnsOprtnMst><OprtnId><%= strOprtn %></OprtnId><OprtnTypeID><%= strType %></OprtnTypeID></SAM_tBusnsOprtnMst>,
                       <SAM_tBusnsOprtnDet><OperationDetails><%= strOprDet %></OperationDetails><SettlementDetails><%= strSetlDet %></SettlementDetails></SAM_tBusnsOprtnDet>)
    End Function

    <Fact>
    Public Sub DetailCheckPassesKnownTypeHeadsOptionsAndSettlements()
        Dim ret As String() = NewBL().FnChkValidDet(DetReq("MC", "POP1", "PTY1", "PGL1", "POT1", "PST1"), "uid")
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub DetailCheckReportsEveryUnknownPart()
        ' In mode MC, with every part unknown, each part adds its own code in a fixed order: V012
        ' operation, V008 type, V009 GL head, V010 option type, V011 settlement.
        Dim ret As String() = NewBL().FnChkValidDet(DetReq("MC", "NOPE_P", "NOPE_P", "NOPE_P", "NOPE_P", "NOPE_P"), "uid")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V012", "V008", "V009", "V010", "V011"}, Codes(ret(1)))
        ' In mode N an unknown operation is not reported, and the known grid rows add nothing, so
        ' only the unknown type's V008 remains.
        Assert.Equal({"V008"}, Codes(NewBL().FnChkValidDet(DetReq("N", "NOPE_P", "NOPE_P", "PGL1", "POT1", "PST1"), "uid")(1)))
    End Sub

    <Fact>
    Public Sub OperationIdCheckPassesKnownOperationAndProduct()
        Dim ret As String() = NewBL().FnOprIdchk("uid", Req("M", "POP1", "PBP1"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub OperationIdCheckKeepsFailureOfUnknownOperationAndReportsUnknownProduct()
        ' An unknown operation gives V012, and the product check adds no second code even though
        ' PBP1 is valid.
        Dim ret As String() = NewBL().FnOprIdchk("uid", Req("M", "NOPE_P", "PBP1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V012"}, Codes(ret(1)))
        ret = NewBL().FnOprIdchk("uid", Req("M", "POP1", "NOPE_P"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub GridValidationPassesParsedGrid()
        ' Any well-formed grid passes here; no row contents are checked.
        Assert.Equal("-1", NewBL().FnGridvalidation("uid", "<NewDataSet><ITEMDET><A>1</A></ITEMDET></NewDataSet>")(0))
    End Sub
End Class
