''' <summary>
''' Exercises the target entity business layer. FnKeyFiledValdtion checks a target id against the
''' user's branch and the mode, and FnRecordValdtion checks a branch and a business date. The seed
''' holds branches B01 and B02 and one target BT1 for B01. Key sets the user's branch to B01 through
''' an extra environment variable, and both helpers build a fresh object for every call.
''' </summary>
Public Class TargetTests
    Private Const Captions As String = "<ScrCaption><INS_tTargetEnt><Month>Month</Month><BusnsDt>Business date</BusnsDt></INS_tTargetEnt></ScrCaption>"

    Shared Sub New()
        Exec("INSERT INTO SAM_tBrMst (BrId, BrName) VALUES ('B01', 'Head office'), ('B02', 'Town') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO INS_tTargetEnt (TargetID, BrId, BusnsDt, TargetAmt) VALUES ('BT1', 'B01', '2024-05-10', 1000) ON CONFLICT DO NOTHING")
    End Sub

    Private Shared Function Key(ByVal strMode As String, ByVal strBrId As String, ByVal strTargetId As String) As String()
        ' Request emits only the four standard environment variables, so the XML is parsed here to
        ' add evBrId before it is passed on.
        Dim req As XElement = XElement.Parse(Request(strMode, <SAM_tTargetEnt><TargetID><%= strTargetId %></TargetID><BrId><%= strBrId %></BrId></SAM_tTargetEnt>))
        ' req.<EnvVar>(0) is the first EnvVar child, the one Request builds, and the user's branch
        ' is pinned to B01.
        req.<EnvVar>(0).Add(<evBrId>B01</evBrId>)
        Return New clsBL_SAM_TargetEntity With {.ScrXmlCaption = Captions}.FnKeyFiledValdtion("uid", req.ToString())
    End Function

    Private Shared Function Record(ByVal strBrId As String, ByVal strBusnsDt As String) As String()
        Return New clsBL_SAM_TargetEntity With {.ScrXmlCaption = Captions}.FnRecordValdtion("uid", Request("M", <INS_tTargetEnt><BrId><%= strBrId %></BrId><BusnsDt><%= strBusnsDt %></BusnsDt></INS_tTargetEnt>))
    End Function

    <Fact>
    Public Sub NewTargetAndExistingTargetToModifyPass()
        ' A new id in the user's own branch and an existing id in modify mode both pass with no
        ' message codes.
        For Each ret As String() In {Key("N", "B01", "NOPE_B"), Key("M", "B01", "BT1")}
            Assert.Equal("-1", ret(0))
            Assert.Empty(Codes(ret(1)))
        Next
    End Sub

    <Fact>
    Public Sub OtherBranchFailsExistingNewTargetV023AndUnknownTargetToModifyV002()
        ' Entering a target for B02 while the user's branch is B01 fails with V012 alone.
        Fails(Key("N", "B02", "NOPE_B"), "V012")
        Dim ret As String() = Key("N", "B01", "BT1")
        Assert.Equal("0", ret(0))
        ' Mode N with an id already taken gives V023, and mode M with an unknown id gives V002;
        ' both messages use the Month caption.
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Month already exists.", ret(1))
        ret = Key("M", "B01", "NOPE_B")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Month is not valid.", ret(1))
    End Sub

    <Fact>
    Public Sub KnownBranchInTakenMonthPassesAndUnknownBranchOrNoDateFailsWithV002()
        ' The date, in day/month/year form, falls in the month that BT1 already covers, yet the
        ' record passes, so a target already in that month does not block it.
        Dim ret As String() = Record("B01", "20/05/2024")
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ' An unknown branch and a value that is not a date both fail with a single V002 under the
        ' Business date caption.
        For Each ret In {Record("NOPE_B", "20/05/2024"), Record("B01", "NOPE_B")}
            Assert.Equal("0", ret(0))
            Assert.Equal({"V002"}, Codes(ret(1)))
            Assert.Contains("Business date is not valid.", ret(1))
        Next
    End Sub
End Class
