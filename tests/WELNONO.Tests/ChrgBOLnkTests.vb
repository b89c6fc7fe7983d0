Imports WELNONO.SAM.BL

''' <summary>Assertions shared by the screens' check tests.</summary>
Public Module CheckOutcome
    ''' <summary>The check's status, its one message code and the message text.</summary>
    Public Sub AssertOutcome(ByVal ret As String(), ByVal strStatus As String, ByVal strCode As String, ByVal strText As String)
        Assert.Equal(strStatus, ret(0))
        ' Exactly one code is expected; a second code in the message makes this assertion fail.
        Assert.Equal({strCode}, Codes(ret(1)))
        Assert.Contains(strText, ret(1))
    End Sub

    ''' <summary>The request a grid check takes: the grid rows as escaped XML in one TBLCONTROL column.</summary>
    Public Function Grid(ByVal strColumn As String, ByVal ParamArray rows() As XElement) As String
        ' The NewDataSet is converted to a string first, so the column holds escaped text. For
        ' example, Grid("X", <ITEMDET/>) gives <Request><TBLCONTROL><X> containing
        ' &lt;NewDataSet&gt; and so on, not nested elements.
        Return New XElement("Request", New XElement("TBLCONTROL", New XElement(strColumn, New XElement("NewDataSet", rows).ToString()))).ToString()
    End Function

    ''' <summary>A check of one id answers V023 with "-1" for the found id and V031 with "0" for the other.</summary>
    Public Sub AssertCheck(ByVal check As Func(Of String, String, String, String, String()), ByVal strFound As String, ByVal strNotFound As String, ByVal strCaption As String)
        ' The expected texts are built from the caption, so for the caption "Rule" they are "Rule
        ' already exists." and "Rule is not valid.".
        AssertOutcome(check("uid", strFound, "", "en-US"), "-1", "V023", strCaption & " already exists.")
        AssertOutcome(check("uid", strNotFound, "", "en-US"), "0", "V031", strCaption & " is not valid.")
    End Sub

    ''' <summary>
    ''' The fragment has no ScrCaption root, so callers must place it inside their own caption XML.
    ''' </summary>
    Public Const ChargeCaptions As String = "<SAM_tChrgBOLnk><PrdID>Product</PrdID></SAM_tChrgBOLnk><SAM_tPrdChrgHdr><PrdChrgID>Product Charge</PrdChrgID></SAM_tPrdChrgHdr>"

    ''' <summary>A charge grid (ChrgDetls_GrdXml, rows PrdID/PrdChrgID) passes known rows and fails the first bad one.</summary>
    Public Sub AssertChargeGrid(ByVal check As Func(Of String, String()))
        Dim row = Function(strPrdId As String, strPrdChrgId As String) <ITEMDET><PrdID><%= strPrdId %></PrdID><PrdChrgID><%= strPrdChrgId %></PrdChrgID></ITEMDET>
        ' A single good row (PPR1, PPC1) passes and leaves the message slot Nothing.
        Dim ret As String() = check(Grid("ChrgDetls_GrdXml", row("PPR1", "PPC1")))
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
        ' When both columns of the second row are unknown, only the product is reported, so the
        ' product column is checked before the charge column.
        AssertOutcome(check(Grid("ChrgDetls_GrdXml", row("PPR1", "PPC1"), row("NOPE_P", "NOPE_P"))), "0", "V031", "Product is not valid.")
        ' With a known product and an unknown charge, the failure moves to the "Product Charge"
        ' caption.
        AssertOutcome(check(Grid("ChrgDetls_GrdXml", row("PPR1", "NOPE_P"))), "0", "V031", "Product Charge is not valid.")
    End Sub

    ''' <summary>The rows and products the charge, rule and sequence screens share.</summary>
    Public Sub AddProductCharges()
        ' PPR1 and PPR2 are products of different categories; charge PPC1 and approved operation
        ' POP2 both belong to PPR1.
        Exec("INSERT INTO SAM_tPrdMst (PrdId, PrdCategory) VALUES ('PPR1', 'D'), ('PPR2', 'L') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tPrdChrgHdr VALUES ('PPC1', 'PPR1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId, PrdID, ApprvSts) VALUES ('POP2', 'PPR1', 'A') ON CONFLICT DO NOTHING")
    End Sub

    ''' <summary>Operations PTA1 (approved, approved mapping), PTA2 (pending, pending mapping) and PTA3 (approved, allowed by both).</summary>
    Public Sub AddTransferMappings()
        Exec("INSERT INTO SAM_tBusnsOprtnMst (OprtnId, ApprvSts) VALUES ('PTA1', 'A'), ('PTA2', 'P'), ('PTA3', 'A') ON CONFLICT DO NOTHING")
        ' PTA3 is the target of both mappings, and each mapping's status matches its source
        ' operation's status.
        Exec("INSERT INTO SAM_tBusnsAcctTrfMapng VALUES ('PTA1', 'PTA3', 'A'), ('PTA2', 'PTA3', 'P') ON CONFLICT DO NOTHING")
    End Sub
End Module

Public Class ChrgBOLnkTests
    Private Const Captions As String = "<ScrCaption><SAM_tPrdGlLnk><PrdID>Product</PrdID><PrdChrgID>Product Charge</PrdChrgID></SAM_tPrdGlLnk>" &
        "<SAM_tChrgBOLnk><PrdChrgID>Charge Link</PrdChrgID><ChrgBOID>Charge Operation</ChrgBOID></SAM_tChrgBOLnk><SAM_tChargeEntity><ChargeId>Charge</ChargeId></SAM_tChargeEntity></ScrCaption>"
    Private ReadOnly bl As New clsBL_ChrgBOLnk With {.ScrXmlCaption = Captions}

    Shared Sub New()
        AddProductCharges()
        Exec("INSERT INTO SAM_tChargeEntity VALUES ('PCH1') ON CONFLICT DO NOTHING")
        ' This single link row ties product PPR1, charge PPC1, charge PCH1 and operation POP2
        ' together, and every pass below rests on it.
        Exec("INSERT INTO SAM_tChrgBOLnk VALUES ('PPR1', 'PPC1', 'PCH1', 'POP2') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub ProductOfTheChargeAnswersV023AndOtherProductV031()
        AssertOutcome(bl.FngetPrd("uid", "PPR1", "PPC1", "", "en-US"), "-1", "V023", "Product already exists.")
        ' PPC1 belongs to PPR1, so PPR2 is rejected for it.
        AssertOutcome(bl.FngetPrd("uid", "PPR2", "PPC1", "", "en-US"), "0", "V031", "Product is not valid.")
    End Sub

    <Fact>
    Public Sub LinkedProductChargeAnswersV023AndUnlinkedV031()
        AssertOutcome(bl.FnChkPrd("uid", "PPR1", "PPC1", "", "en-US"), "-1", "V023", "Product Charge already exists.")
        ' With the trailing True, the failure is worded with the "Product" caption, while the pass
        ' above uses "Product Charge".
        AssertOutcome(bl.FnChkPrd("uid", "PPR2", "PPC1", "", "en-US", True), "0", "V031", "Product is not valid.")
    End Sub

    <Fact>
    Public Sub LinkedChargeIdAnswersV023AndUnlinkedV031()
        AssertOutcome(bl.FnChkPrdChrgID("uid", "PPC1", "", "en-US"), "-1", "V023", "Charge Link already exists.")
        AssertOutcome(bl.FnChkPrdChrgID("uid", "NOPE_P", "", "en-US"), "0", "V031", "Charge Link is not valid.")
    End Sub

    Private Function Check(ByVal strChargeId As String, ByVal strChrgBOID As String) As String()
        ' The first row is always the linked PCH1/POP2 pair, so any failure must come from the
        ' second, varied row.
        Return bl.FnGridValidChrBOLnk("uid", "PPR1", Grid("ChrgDetls_GrdXml", <ITEMDET><ChargeId>PCH1</ChargeId><ChrgBOID>POP2</ChrgBOID></ITEMDET>,
                                                         <ITEMDET><ChargeId><%= strChargeId %></ChargeId><ChrgBOID><%= strChrgBOID %></ChrgBOID></ITEMDET>), "", "en-US", "N")
    End Function

    <Fact>
    Public Sub GridOfKnownChargesAndOperationsPasses()
        Dim ret As String() = Check("PCH1", "POP2")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
    End Sub

    <Fact>
    Public Sub GridFailsOnFirstUnknownChargeOrOperationWithV031()
        ' With both ids unknown only the charge is reported, so the charge is checked before the
        ' operation.
        AssertOutcome(Check("NOPE_P", "NOPE_P"), "0", "V031", "Charge is not valid.")
        AssertOutcome(Check("PCH1", "NOPE_P"), "0", "V031", "Charge Operation is not valid.")
    End Sub
End Class
