''' <summary>
''' Runs the same key, head-level and new-branch checks against two business-layer types through
''' late binding, so both types must expose FnKeyvaldtn, FnHlevelvaldtn and FnChkBranch with
''' matching argument order. Branch builds a mode N request whose BrID and HLevel carry the same id,
''' so one id drives both the branch and the head-level lookup. Known branch B01 passes the key and
''' head-level checks and fails the new-branch check with V023. NOPE_B gives the reverse: V012 from
''' the first two checks and a pass from FnChkBranch.
''' </summary>
Public Class BranchTests
    Private Const Captions As String = "<ScrCaption><SAM_tBrMst><BrId>Branch Id</BrId></SAM_tBrMst></ScrCaption>"

    Shared Sub New()
        Exec("INSERT INTO SAM_tBrMst (BrId, BrName) VALUES ('B01', 'Head office') ON CONFLICT DO NOTHING")
    End Sub

    Private Shared Function Branch(ByVal strBrId As String) As String
        Return Request("N", <SAM_tBrMst><BrID><%= strBrId %></BrID><HLevel><%= strBrId %></HLevel></SAM_tBrMst>)
    End Function

    <Theory>
    <InlineData(GetType(WELNONO.SAM_BL.clsBL_BranchEntity))>
    <InlineData(GetType(WELNONO.BL_BanksysInit))>
    Public Sub KnownBranchAndHeadLevelPassAndNewBranchIsFree(ByVal blType As Type)
        ' The instance is typed Object, so the calls below bind at run time; a member missing on
        ' either type fails only when the test runs.
        Dim bl As Object = Activator.CreateInstance(blType)
        bl.ScrXmlCaption = Captions
        For Each ret As String() In {bl.FnKeyvaldtn(Branch("B01"), "uid"), bl.FnHlevelvaldtn("uid", Branch("B01")), bl.FnChkBranch(Branch("NOPE_B"), "uid")}
            Assert.Equal("-1", ret(0))
            Assert.Empty(Codes(ret(1)))
        Next
    End Sub

    <Theory>
    <InlineData(GetType(WELNONO.SAM_BL.clsBL_BranchEntity))>
    <InlineData(GetType(WELNONO.BL_BanksysInit))>
    Public Sub UnknownBranchOrHeadLevelFailsWithV012AndExistingBranchWithV023(ByVal blType As Type)
        Dim bl As Object = Activator.CreateInstance(blType)
        bl.ScrXmlCaption = Captions
        Dim ret As String() = bl.FnKeyvaldtn(Branch("NOPE_B"), "uid")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V012"}, Codes(ret(1)))
        ret = bl.FnHlevelvaldtn("uid", Branch("NOPE_B"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V012"}, Codes(ret(1)))
        ret = bl.FnChkBranch(Branch("B01"), "uid")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Branch Id already exists.", ret(1))
    End Sub
End Class
