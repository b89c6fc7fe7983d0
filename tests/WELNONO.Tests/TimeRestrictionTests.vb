Imports WELNONO.SAM.BL

Public Class TimeRestrictionTests
    Private Const Captions As String = "<ScrCaption><SAM_tUsrTimeRstrct_h><UsrId>User Id</UsrId></SAM_tUsrTimeRstrct_h><SAM_tScrTimeRstrct_h><Menu_Id>Menu Id</Menu_Id></SAM_tScrTimeRstrct_h></ScrCaption>"
    ''' <summary>
    ''' The day prefixes build the grid and table column names, for example Mon gives MonFrmTm and
    ''' MonToTm.
    ''' </summary>
    Private Shared ReadOnly Days As String() = {"Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}

    Shared Sub New()
        Exec("INSERT INTO SAM_tUsr_h (UsrId, ApprvSts) VALUES ('T_usr1', 'A'), ('T_usr2', 'A') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tMnuMst (MnuId, ApprvSts) VALUES ('T_MNU1', 'A'), ('T_MNU2', 'A') ON CONFLICT DO NOTHING")
        ' Both restriction tables get the same two slots, keyed by T_usr1 on the user side and
        ' T_MNU1 on the menu side.
        For Each strTable As String In {"SAM_tUsrTimeRstrct_h", "SAM_tScrTimeRstrct_h"}
            Dim strId As String = If(strTable = "SAM_tUsrTimeRstrct_h", "T_usr1", "T_MNU1")
            ' Slot 1 runs 09:00 to 12:00 and is approved, slot 2 runs 14:00 to 17:00 and is
            ' pending; the detail checks below read these values back.
            AddSlot(strTable, strId, 1, 9, 12, "A")
            AddSlot(strTable, strId, 2, 14, 17, "P")
        Next
    End Sub

    Private Shared Sub AddSlot(ByVal strTable As String, ByVal strId As String, ByVal intSlNo As Integer, ByVal intFrom As Integer, ByVal intTo As Integer, ByVal strSts As String)
        Exec("INSERT INTO " & strTable & " VALUES (@p0, @p1, " & String.Join(", ", Enumerable.Repeat("@p2, @p3", 7)) & ", @p4) ON CONFLICT DO NOTHING", strId, intSlNo, New TimeSpan(intFrom, 0, 0), New TimeSpan(intTo, 0, 0), strSts)
    End Sub

    ''' <summary>A grid of slots "from-to", each the same on all seven days.</summary>
    Private Shared Function Grid(ByVal ParamArray slots() As String) As XElement
        ' Each slot string is split at "-" into from and to, and both go on all seven days, for
        ' example "09:00-12:00" gives MonFrmTm 09:00 through SunToTm 12:00. The NewDataSet is
        ' embedded as escaped text inside Address_GrdXml, and no slots gives an empty NewDataSet.
        Return <TBLCONTROL><Address_GrdXml><%= <NewDataSet><%= slots.Select(Function(s) <ITEMDET><%= Days.SelectMany(Function(d) {New XElement(d & "FrmTm", s.Split("-"c)(0)), New XElement(d & "ToTm", s.Split("-"c)(1))}) %></ITEMDET>) %></NewDataSet>.ToString() %></Address_GrdXml></TBLCONTROL>
    End Function

    ''' <summary>
    ''' Each call gives a new object set up by FuncInitComp, so no state carries between checks.
    ''' </summary>
    Private Shared Function UT() As clsBLUTRestriction
        Dim bl As New clsBLUTRestriction With {.ScrXmlCaption = Captions}
        bl.FuncInitComp()
        Return bl
    End Function

    Private Shared Function ST() As clsBL_STRestriction
        Dim bl As New clsBL_STRestriction With {.ScrXmlCaption = Captions}
        bl.FuncInitComp()
        Return bl
    End Function

    Private Shared Function Usr(ByVal strUsrId As String, ByVal ParamArray slots() As String) As String
        ' Always mode N, with the user id as the header row and the slots as the grid.
        Return Request("N", <SAM_tUsrTimeRstrct_h><UsrId><%= strUsrId %></UsrId></SAM_tUsrTimeRstrct_h>, Grid(slots))
    End Function

    Private Shared Function Mnu(ByVal strMnuId As String, ByVal ParamArray slots() As String) As String
        Return Request("N", <SAM_tScrTimeRstrct_h><Menu_Id><%= strMnuId %></Menu_Id></SAM_tScrTimeRstrct_h>, Grid(slots))
    End Function

    <Fact>
    Public Sub UserIdValidityAndRestriction()
        ' FnChkValidUsrId only needs the user to exist, while FnChkUsrIdExists fails with V023 for
        ' T_usr1, which already has slots.
        Passes(UT.FnChkValidUsrId("T_usr2", Usr("T_usr2"), "uid"))
        Fails(UT.FnChkValidUsrId("NOPE_T", Usr("NOPE_T"), "uid"), "V002")
        Assert.Contains("User Id is not valid.", UT.FnChkValidUsrId("NOPE_T", Usr("NOPE_T"), "uid")(1))
        Passes(UT.FnChkUsrIdExists("T_usr2", Usr("T_usr2"), "uid"))
        Fails(UT.FnChkUsrIdExists("T_usr1", Usr("T_usr1"), "uid"), "V023")
    End Sub

    <Fact>
    Public Sub NewUserRestrictionChecks()
        ' Both new-restriction checks give V002 for an unknown user, but for the already
        ' restricted T_usr1 the first reports V084 with its own wording and the second V023.
        Passes(UT.FnChkValidUsrIDBL(Usr("T_usr2"), "uid"))
        Fails(UT.FnChkValidUsrIDBL(Usr("NOPE_T"), "uid"), "V002")
        Fails(UT.FnChkValidUsrIDBL(Usr("T_usr1"), "uid"), "V084")
        Assert.Contains("User Id is already restricted.", UT.FnChkValidUsrIDBL(Usr("T_usr1"), "uid")(1))
        Passes(UT.FnChkValidUSRBL(Usr("T_usr2"), "uid"))
        Fails(UT.FnChkValidUSRBL(Usr("NOPE_T"), "uid"), "V002")
        Fails(UT.FnChkValidUSRBL(Usr("T_usr1"), "uid"), "V023")
    End Sub

    <Fact>
    Public Sub ModifiedUserRestrictionChecks()
        ' In modify mode the already restricted T_usr1 passes, and the unrestricted T_usr2 fails
        ' with V017.
        Passes(UT.FnChkValidUSRBLM(Usr("T_usr1"), "uid"))
        Fails(UT.FnChkValidUSRBLM(Usr("NOPE_T"), "uid"), "V002")
        Fails(UT.FnChkValidUSRBLM(Usr("T_usr2"), "uid"), "V017")
    End Sub

    <Fact>
    Public Sub UserSlotChecks()
        ' Slots that only touch, one ending at 12:00 and the next starting at 12:00, pass; any
        ' overlap, including one slot inside another, gives V026; a slot that ends before it
        ' starts gives P016; an empty grid gives V017.
        Passes(UT.FnChkTimeExist(Usr("T_usr2", "09:00-12:00", "12:00-14:00")))
        Fails(UT.FnChkTimeExist(Usr("T_usr2", "09:00-12:00", "11:00-13:00")), "V026")
        Fails(UT.FnChkTimeExist(Usr("T_usr2", "10:00-11:00", "09:00-12:00")), "V026")
        Fails(UT.FnChkTimeExist(Usr("T_usr2", "12:00-09:00")), "P016")
        Fails(UT.FnChkTimeExist(Usr("T_usr2")), "V017")
    End Sub

    <Fact>
    Public Sub UserRestrictionRows()
        ' The details XML is turned into a DataSet, whose first table holds one row per slot in
        ' slot order.
        Dim ds As DataSet = New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(UT.FuncSelectDetails("uid", "T_usr1"))
        Assert.Equal({"1", "2"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("SlNo"))).ToArray())
        ' Times come back as HH:mm text: row 0 is slot 1, starting 09:00, and row 1 is slot 2,
        ' whose Sunday column ends at 17:00, so every day is filled.
        Assert.Equal("09:00", ds.Tables(0).Rows(0)("MonFrmTm"))
        Assert.Equal("17:00", ds.Tables(0).Rows(1)("SunToTm"))
    End Sub

    <Fact>
    Public Sub UserRestrictionRowsAwaitingAuthorisation()
        ' This call returns only slots awaiting authorisation, here the pending slot 2 and not the
        ' approved slot 1.
        Dim strXml As String = UT.FuncSelectDetailsAHA("uid", "T_usr1")
        Assert.Contains("<SlNo>2</SlNo>", strXml)
        Assert.DoesNotContain("<SlNo>1</SlNo>", strXml)
    End Sub

    <Fact>
    Public Sub NewMenuRestrictionChecks()
        ' The menu checks mirror the user ones: V002 for an unknown menu, V084 for one already
        ' restricted, and V023 from FnChkMnuIDExists for T_MNU1.
        Passes(ST.FnChkValidMenuBL(Mnu("T_MNU2"), "uid"))
        Fails(ST.FnChkValidMenuBL(Mnu("NOPE_T"), "uid"), "V002")
        Assert.Contains("Menu Id is not valid.", ST.FnChkValidMenuBL(Mnu("NOPE_T"), "uid")(1))
        Fails(ST.FnChkValidMenuBL(Mnu("T_MNU1"), "uid"), "V084")
        Passes(ST.FnChkMnuIDExists("T_MNU2", Mnu("T_MNU2"), "uid"))
        Fails(ST.FnChkMnuIDExists("T_MNU1", Mnu("T_MNU1"), "uid"), "V023")
    End Sub

    <Fact>
    Public Sub ModifiedMenuRestrictionChecks()
        ' In modify mode the restricted T_MNU1 passes, but an unrestricted menu fails with V025
        ' rather than V017 as on the user side.
        Passes(ST.FnChkValidMenuBLM(Mnu("T_MNU1"), "uid"))
        Fails(ST.FnChkValidMenuBLM(Mnu("NOPE_T"), "uid"), "V002")
        Fails(ST.FnChkValidMenuBLM(Mnu("T_MNU2"), "uid"), "V025")
    End Sub

    <Fact>
    Public Sub MenuSlotChecks()
        ' FnChkValidTime only checks that no slot ends before it starts: overlaps, a zero-length
        ' 11:00-11:00 slot and an empty grid all pass.
        Passes(ST.FnChkValidTime(Mnu("T_MNU2", "09:00-12:00", "11:00-11:00")))
        Passes(ST.FnChkValidTime(Mnu("T_MNU2")))
        Fails(ST.FnChkValidTime(Mnu("T_MNU2", "09:00-12:00", "12:00-09:00")), "P016")
        Passes(ST.FnChkTimeExist(Mnu("T_MNU2", "09:00-12:00", "12:00-14:00")))
        Fails(ST.FnChkTimeExist(Mnu("T_MNU2", "09:00-12:00", "11:00-13:00")), "V026")
        ' FnChkTimeExist treats two identical slots as an overlap.
        Fails(ST.FnChkTimeExist(Mnu("T_MNU2", "09:00-12:00", "09:00-12:00")), "V026")
        Fails(ST.FnChkTimeExist(Mnu("T_MNU2", "12:00-09:00")), "P016")
        Fails(ST.FnChkTimeExist(Mnu("T_MNU2")), "V017")
    End Sub

    <Fact>
    Public Sub MenuRestrictionRows()
        ' Menu details hold the menu's own slots; no row of the user table, keyed by T_usr1, may
        ' appear.
        Dim strXml As String = ST.FuncSelectDetails("uid", "T_MNU1")
        Assert.Contains("<Menu_Id>T_MNU1</Menu_Id>", strXml)
        Assert.Contains("<TueToTm>12:00</TueToTm>", strXml)
        Assert.Contains("<SlNo>2</SlNo>", strXml)
        Assert.DoesNotContain("T_usr1", strXml)
    End Sub
End Class
