Imports WELNONO.SAM.BL

Public Class ProductLinkTests
    ''' <summary>
    ''' The captions are the labels the messages are built from, so the GLHeadId caption "GL Head"
    ''' comes back as "GL Head is not valid.".
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><SAM_tPrdGlLnk><PrdId>Product</PrdId><GLHeadId>GL Head</GLHeadId><OptnType>Option Type</OptnType></SAM_tPrdGlLnk></ScrCaption>"
    Private ReadOnly bl As New BL_ProductLink With {.ScrXmlCaption = Captions}

    Shared Sub New()
        Exec("INSERT INTO SAM_tGLHeadMst (GLHeadId) VALUES ('PGL1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tOptnTypeMst (OptnTypeId) VALUES ('POT1') ON CONFLICT DO NOTHING")
        ' No column list is given, so the three values must follow the table's own column order of
        ' product, head and option type.
        Exec("INSERT INTO SAM_tPrdGlLnk VALUES ('PPR1', 'PGL1', 'POT1') ON CONFLICT DO NOTHING")
    End Sub

    <Fact>
    Public Sub LinkedProductAnswersV023AndUnlinkedV031()
        ' A linked product still returns "-1" but carries V023, while an unlinked one fails with
        ' "0" and V031.
        AssertOutcome(bl.FnChkPrd("uid", "PPR1", "", "en-US"), "-1", "V023", "Product already exists.")
        AssertOutcome(bl.FnChkPrd("uid", "NOPE_P", "", "en-US"), "0", "V031", "Product is not valid.")
    End Sub

    ''' <summary>
    ''' Grid validation always runs for product PPR1, with a one-row grid built from the given head
    ''' and option type.
    ''' </summary>
    Private Function Check(ByVal strGLHeadId As String, ByVal strOptnType As String) As String()
        Return bl.FnGridValidation("uid", "PPR1", Grid("DataGrid_GrdXml", <ITEMDET><GLHeadId><%= strGLHeadId %></GLHeadId><OptnType><%= strOptnType %></OptnType></ITEMDET>), "", "en-US")
    End Function

    <Fact>
    Public Sub GridOfKnownHeadsAndOptionTypesPasses()
        Dim ret As String() = Check("PGL1", "POT1")
        Assert.Equal("-1", ret(0))
        Assert.Null(ret(1))
    End Sub

    <Fact>
    Public Sub GridFailsUnknownHeadThenUnknownOptionTypeWithV031()
        ' With both fields unknown the expected message names the GL head; the option type message
        ' only comes up once the head is valid, so the head is checked first.
        AssertOutcome(Check("NOPE_P", "NOPE_P"), "0", "V031", "GL Head is not valid.")
        AssertOutcome(Check("PGL1", "NOPE_P"), "0", "V031", "Option Type is not valid.")
    End Sub
End Class
