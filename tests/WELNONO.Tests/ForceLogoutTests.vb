Imports WELNONO.SAM.BL

Public Class ForceLogoutTests
    Private Const Captions As String = "<ScrCaption><Sam_tBrMst><BrId>Branch Id</BrId></Sam_tBrMst></ScrCaption>"

    Shared Sub New()
        Exec("INSERT INTO SAM_tBrMst (BrId, BrName) VALUES ('FL1', 'Main'), ('FL2', 'Other') ON CONFLICT DO NOTHING")
        ' fluser belongs to FL1 and fluser2 to FL2.
        Exec("INSERT INTO SAM_tUsr_h (UsrId, BrId) VALUES ('fluser', 'FL1'), ('fluser2', 'FL2') ON CONFLICT DO NOTHING")
        ' This menu row gives fluser2 access to FL1, which is why fluser2 passes for FL1 although
        ' its own branch is FL2.
        Exec("INSERT INTO SAM_tUsrBrMnu VALUES ('fluser2', 'FL1', 'MNU01') ON CONFLICT DO NOTHING")
    End Sub

    Private Function Check(ByVal strBrId As String, ByVal strUsrId As String, Optional ByVal bl As BL_ForceLogout = Nothing) As String()
        If bl Is Nothing Then bl = New BL_ForceLogout With {.ScrXmlCaption = Captions}
        Return bl.FnIsValidInput("uid", Request("N", <Sam_tBrMst><BrId><%= strBrId %></BrId></Sam_tBrMst>, <Sam_tUsr_h><UsrId><%= strUsrId %></UsrId></Sam_tUsr_h>))
    End Function

    <Fact>
    Public Sub KnownBranchAndUserOfTheBranchPassAlsoAfterAFailedCheck()
        Dim ret As String() = Check("FL1", "fluser")
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        Assert.Equal("-1", Check("FL1", "fluser2")(0))
        Dim bl As New BL_ForceLogout With {.ScrXmlCaption = Captions}
        ' The same instance is reused after a failed check to show that the failure does not carry
        ' over into the next call.
        Check("NOPE", "fluser", bl)
        Passes(Check("FL1", "fluser", bl))
    End Sub

    <Fact>
    Public Sub UnknownBranchFailsWithV025NamingTheBranch()
        Dim ret As String() = Check("NOPE", "fluser")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V025"}, Codes(ret(1)))
        Assert.Contains("Branch Id does not exist.", ret(1))
    End Sub

    <Fact>
    Public Sub UserOutsideTheBranchFailsWithV017()
        ' fluser belongs only to FL1 and has no menu row for FL2, so it fails with V017.
        Dim ret As String() = Check("FL2", "fluser")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V017"}, Codes(ret(1)))
    End Sub
End Class
