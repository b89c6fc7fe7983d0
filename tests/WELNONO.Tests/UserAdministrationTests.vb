Imports WELNONO.SAM.BL

''' <summary>User, role, rights and menu administration, against the database and the directory.</summary>
Public Class UserAdministrationTests
    ''' <summary>
    ''' All captions sit under one Table element; UsrRoleID and UserRoleId both map to "Role", so
    ''' role screens and role rights word their messages the same way.
    ''' </summary>
    Private Const Captions As String = "<ScrCaption><Table><UsrID>User Id</UsrID><BrId>Branch</BrId><EmpId>Employee</EmpId><DefaultRoleId>Default Role</DefaultRoleId>" &
        "<UsrRoleID>Role</UsrRoleID><UserRoleId>Role</UserRoleId><UserId>User</UserId><MnuId>Menu</MnuId><HLevel>Parent Menu</HLevel><ScrId>Screen</ScrId></Table></ScrCaption>"

    Shared Sub New()
        ' A single branch and a single employee are seeded, for the VerifyFields checks.
        Exec("INSERT INTO SAM_tBrMst (BrId) VALUES ('UB1') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tEmpMst (EmpId) VALUES ('UE1') ON CONFLICT DO NOTHING")
        ' UR1 is approved and UR2 pending; the role and rights checks below use the two to
        ' separate existing from approved.
        Exec("INSERT INTO SAM_tRoleMst (RoleId, ApprvSts) VALUES ('UR1', 'A'), ('UR2', 'P') ON CONFLICT DO NOTHING")
        ' Uuser1 is approved and Uuser2 pending, adUser1 and ADUSER1 differ only in case and in
        ' status, and adUser2 is approved; the directory and role change checks depend on these
        ' three.
        Exec("INSERT INTO SAM_tUsr_h (UsrId, ApprvSts) VALUES ('Uuser1', 'A'), ('Uuser2', 'P'), ('adUser1', 'A'), ('ADUSER1', 'P'), ('adUser2', 'A') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tScrMst (ScrId, ApprvSts) VALUES ('US1', 'A'), ('US2', 'P') ON CONFLICT DO NOTHING")
        ' Menu UM1 is approved and UM2 pending, both pointing at the approved screen US1.
        Exec("INSERT INTO SAM_tMnuMst (MnuId, ScrId, ApprvSts) VALUES ('UM1', 'US1', 'A'), ('UM2', 'US1', 'P') ON CONFLICT DO NOTHING")
        ' Gives Uuser2 a pending role row; the role change screen refuses a user who has one.
        Exec("INSERT INTO SAM_tUsrRole VALUES ('Uuser2', 'UR2', 'P') ON CONFLICT DO NOTHING")
        ' Only UM1 has approved rights, for user Uuser1 here and for role UR1 on the next line, so
        ' the view checks on UM2 come out differently.
        Exec("INSERT INTO SAM_tUsrPrvlg VALUES ('Uuser1', 'UM1', 'A') ON CONFLICT DO NOTHING")
        Exec("INSERT INTO SAM_tRolePrvlg VALUES ('UR1', 'UM1', 'A') ON CONFLICT DO NOTHING")
    End Sub

    ''' <summary>The four user screens, as a page sets them up.</summary>
    Private Shared Function UserScreens() As Object()
        ' Four screens share the user methods below; they are returned as Object and called
        ' late-bound, so each must expose those methods with the same signatures.
        Return {New clsBL_UserAdministration With {.ScrXmlCaption = Captions}, New clsBL_UserLeaveBlock With {.ScrXmlCaption = Captions},
                New clsBL_UserLeaveUnBlock With {.ScrXmlCaption = Captions}, New BL_UserRoleChng With {.ScrXmlCaption = Captions}}
    End Function

    Private Shared Function User(ByVal strUsrId As String) As String
        ' Builds a mode N request whose SAM_tUsr_h row holds only the user id.
        Return Request("N", <SAM_tUsr_h><UsrId><%= strUsrId %></UsrId></SAM_tUsr_h>)
    End Function

    Private Shared Function Fields(ByVal strBrId As String, ByVal strEmpId As String, ByVal strDefRole As String) As String
        ' The available roles are nested as escaped text inside UsrRoleId_AssignValueAvailable and
        ' list both UR1 and UR2.
        Dim roles As String = "<NewDataSet><Role><RoleId>UR1</RoleId></Role><Role><RoleId>UR2</RoleId></Role></NewDataSet>"
        Return Request("N", <SAM_tUsr_h><BrId><%= strBrId %></BrId><EmpId><%= strEmpId %></EmpId><UsrName>U</UsrName>
                                <DefaultRoleId><%= strDefRole %></DefaultRoleId><UsrRoleId_AssignValueAvailable><%= roles %></UsrRoleId_AssignValueAvailable></SAM_tUsr_h>)
    End Function

    Private Shared Function Rights(ByVal strKey As String, ByVal strId As String, ByVal strMnuId As String) As String
        ' strKey names the column that holds the owner of the rights: UserId for user rights and
        ' UserRoleId for role rights, captioned "User" and "Role".
        Return Request("N", New XElement("SAM_tPrvlg", New XElement("MnuId", strMnuId), New XElement(strKey, strId)))
    End Function

    Private Shared Function Menu(ByVal strMnuId As String, ByVal strScrId As String) As String
        ' HLevel is set to the menu id itself, so the parent menu check looks up that same id.
        Return Request("N", <SAM_tMnuMst><MnuId><%= strMnuId %></MnuId><HLevel><%= strMnuId %></HLevel><ScrId><%= strScrId %></ScrId></SAM_tMnuMst>)
    End Function

    <Fact>
    Public Sub IsValidUserFindsTheUserInEveryUserScreen()
        ' Every one of the four screens must answer the same way: a known user passes with no
        ' codes, an unknown one fails with V008 alone.
        For Each bl As Object In UserScreens()
            Dim ret As String() = bl.isValidUser("uid", User("Uuser1"))
            Assert.Equal("-1", ret(0))
            Assert.Empty(Codes(ret(1)))
            ret = bl.isValidUser("uid", User("NOPE_U"))
            Assert.Equal("0", ret(0))
            Assert.Equal({"V008"}, Codes(ret(1)))
        Next
    End Sub

    <Fact>
    Public Sub VerifyNewUserRefusesATakenIdWithV023()
        For Each bl As Object In UserScreens()
            ' A taken id fails with V023 and the "already exists" text; for a free id the test
            ' only asserts a flag other than "0".
            Dim ret As String() = bl.VerifyNewUser(User("Uuser1"), "uid")
            Assert.Equal("0", ret(0))
            Assert.Equal({"V023"}, Codes(ret(1)))
            Assert.Contains("User Id already exists.", ret(1))
            ret = bl.VerifyNewUser(User("NOPE_U"), "uid")
            Assert.NotEqual("0", ret(0))
            Assert.Empty(Codes(ret(1)))
        Next
    End Sub

    <Fact>
    Public Sub VerifyExistingUserRefusesAnUnknownUserWithV020()
        ' Take(3) leaves out the role change screen, whose VerifyExistingUser answers differently
        ' and is tested on its own.
        For Each bl As Object In UserScreens().Take(3)
            Dim ret As String() = bl.VerifyExistingUser(User("NOPE_U"), "uid")
            Assert.Equal("0", ret(0))
            Assert.Equal({"V020"}, Codes(ret(1)))
            Assert.NotEqual("0", bl.VerifyExistingUser(User("Uuser1"), "uid")(0))
        Next
    End Sub

    <Fact>
    Public Sub VerifyExistingApprovedUserRefusesAPendingUserWithP019()
        ' The pending Uuser2 fails with P019 alone on the first three screens, while the approved
        ' Uuser1 does not fail.
        For Each bl As Object In UserScreens().Take(3)
            Dim ret As String() = bl.VerifyExistingApprovedUser(User("Uuser2"), "uid")
            Assert.Equal("0", ret(0))
            Assert.Equal({"P019"}, Codes(ret(1)))
            Assert.NotEqual("0", bl.VerifyExistingApprovedUser(User("Uuser1"), "uid")(0))
        Next
    End Sub

    <Fact>
    Public Sub VerifyFieldsNamesEachBadFieldWithV002()
        For Each bl As Object In UserScreens()
            ' The pending UR2 is accepted as the default role, so VerifyFields only checks that
            ' the branch, employee and default role exist.
            Dim ret As String() = bl.VerifyFields(Fields("UB1", "UE1", "UR2"), "uid")
            Assert.Equal("-1", ret(0))
            Assert.Empty(Codes(ret(1)))
            ret = bl.VerifyFields(Fields("NOPE_U", "NOPE_U", "NOPE_U"), "uid")
            Assert.Equal("0", ret(0))
            ' With all three fields unknown, each gives its own V002 and all three messages are
            ' present.
            Assert.Equal({"V002", "V002", "V002"}, Codes(ret(1)))
            Assert.Contains("Branch is not valid.", ret(1))
            Assert.Contains("Employee is not valid.", ret(1))
            Assert.Contains("Default Role is not valid.", ret(1))
        Next
    End Sub

    <Fact>
    Public Sub IsValidWindowsUserSearchesTheDirectory()
        For Each bl As Object In UserScreens()
            ' The lookup accepts adUser1 in either case, but adUser2 gives False although it is
            ' approved in SAM_tUsr_h, and so does the unknown id.
            Assert.True(CBool(bl.isValidWindowsUser("uid", "adUser1")))
            Assert.True(CBool(bl.isValidWindowsUser("uid", "ADUSER1")))
            Assert.False(CBool(bl.isValidWindowsUser("uid", "adUser2")))
            Assert.False(CBool(bl.isValidWindowsUser("uid", "NOPE_U")))
        Next
    End Sub

    <Fact>
    Public Sub EncryptPasswordReplacesThePasswordText()
        ' The expected text comes from the same StrManip.Encrypt call, so the comparison holds
        ' only if encrypting the same input gives the same output each time.
        Dim strEncrypted As String = New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip().Encrypt("secret")
        For Each bl As Object In UserScreens()
            Dim xml As XElement = XElement.Parse(bl.EncryptPassword("<Request><SAM_tUsr_h><UsrId>U1</UsrId><Password>secret</Password></SAM_tUsr_h></Request>"))
            ' Only the Password text is replaced; the other fields of the row, such as UsrId, come
            ' back unchanged.
            Assert.Equal(strEncrypted, xml...<Password>.Value)
            Assert.Equal("U1", xml...<UsrId>.Value)
        Next
    End Sub

    <Fact>
    Public Sub RoleChangeRefusesAUserWithAPendingChangeWithV023()
        Dim bl As New BL_UserRoleChng With {.ScrXmlCaption = Captions}
        ' On the role change screen, Uuser2, who has a pending role row, is refused with V023 and
        ' "User Id already exists.", where the other screens only ask whether the user exists.
        Dim ret As String() = bl.VerifyExistingUser(User("Uuser2"), "uid")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("User Id already exists.", ret(1))
        Assert.NotEqual("0", bl.VerifyExistingUser(User("Uuser1"), "uid")(0))
    End Sub

    <Fact>
    Public Sub RoleChangeNeedsADirectoryUserWhoIsApproved()
        Dim bl As New BL_UserRoleChng With {.ScrXmlCaption = Captions}
        ' Only adUser1 passes; ADUSER1, which is pending, and adUser2, which is approved in the
        ' table but not accepted by the directory check, both fail with P019.
        Assert.NotEqual("0", bl.VerifyExistingApprovedUser(User("adUser1"), "uid")(0))
        For Each strUsrId As String In {"ADUSER1", "adUser2"}
            Dim ret As String() = bl.VerifyExistingApprovedUser(User(strUsrId), "uid")
            Assert.Equal("0", ret(0))
            Assert.Equal({"P019"}, Codes(ret(1)))
        Next
    End Sub

    <Fact>
    Public Sub FnGetRoleReportsAnUnknownRoleWithV002()
        Dim bl As New ClsBL_RoleAdministration With {.ScrXmlCaption = Captions}
        Dim ret As String() = bl.FnGetRole("uid", Request("V", <SAM_tRoleMst><UsrRoleID>NOPE_U</UsrRoleID></SAM_tRoleMst>))
        ' FnGetRole inverts the usual flags: an unknown role returns "-1" together with V002, and
        ' a known role returns "0" with no messages.
        Assert.Equal("-1", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Role is not valid.", ret(1))
        ret = bl.FnGetRole("uid", Request("V", <SAM_tRoleMst><UsrRoleID>UR1</UsrRoleID></SAM_tRoleMst>))
        Assert.Equal("0", ret(0))
        Assert.Empty(Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub FnChkRoleReportsATakenRoleWithV023()
        Dim bl As New ClsBL_RoleAdministration With {.ScrXmlCaption = Captions}
        Dim ret As String() = bl.FnChkRole("uid", Request("N", <SAM_tRoleMst><UsrRoleID>UR1</UsrRoleID></SAM_tRoleMst>))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V023"}, Codes(ret(1)))
        Assert.Contains("Role already exists.", ret(1))
        ret = bl.FnChkRole("uid", Request("N", <SAM_tRoleMst><UsrRoleID>NOPE_U</UsrRoleID></SAM_tRoleMst>))
        ' A free role id returns "-1" yet still carries a V031 message, so the flag and the codes
        ' have to be read together.
        Assert.Equal("-1", ret(0))
        Assert.Equal({"V031"}, Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub FnGetApprovedRoleNeedsAKnownApprovedRole()
        Dim bl As New ClsBL_RoleAdministration With {.ScrXmlCaption = Captions}
        ' An approved role passes, a pending one fails with P019 and an unknown one with V002
        ' under the Role caption.
        Assert.Equal("-1", bl.FnGetApprovedRole("uid", "UR1", "", "en-US")(0))
        Dim ret As String() = bl.FnGetApprovedRole("uid", "UR2", "", "en-US")
        Assert.Equal("0", ret(0))
        Assert.Equal({"P019"}, Codes(ret(1)))
        ret = bl.FnGetApprovedRole("uid", "NOPE_U", "", "en-US")
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Role is not valid.", ret(1))
        Passes(bl.FnGetApprovedRole("uid", "UR1", "", "en-US"))
    End Sub

    <Fact>
    Public Sub UserRightsNeedAnApprovedUserAndAKnownMenu()
        Dim bl As New clsBL_UserRightsAssign With {.ScrXmlCaption = Captions}
        ' The pending menu UM2 is accepted, so the menu only has to exist, while the user must be
        ' approved.
        Dim ret As String() = bl.FnRecordValidation("uid", Rights("UserId", "Uuser1", "UM2"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ret = bl.FnRecordValidation("uid", Rights("UserId", "Uuser2", "NOPE_U"))
        Assert.Equal("0", ret(0))
        ' The pending Uuser2 counts as not valid here, V002 rather than P019, and the unknown menu
        ' adds a second V002.
        Assert.Equal({"V002", "V002"}, Codes(ret(1)))
        Assert.Contains("User is not valid.", ret(1))
        Assert.Contains("Menu is not valid.", ret(1))
    End Sub

    <Fact>
    Public Sub UserRightsViewNeedsApprovedRights()
        Dim bl As New clsBL_UserRightsAssign With {.ScrXmlCaption = Captions}
        Assert.Equal("-1", bl.FnViewRecordValidation("uid", Rights("UserId", "Uuser1", "UM1"))(0))
        ' UM2 exists but has no approved rights row, so the view fails with P019; unknown user and
        ' menu give a V002 each.
        Dim ret As String() = bl.FnViewRecordValidation("uid", Rights("UserId", "Uuser1", "UM2"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"P019"}, Codes(ret(1)))
        ret = bl.FnViewRecordValidation("uid", Rights("UserId", "NOPE_U", "NOPE_U"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002", "V002"}, Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub RoleRightsNeedAnApprovedRoleAndAKnownMenu()
        Dim bl As New clsBL_RolePrivilages With {.ScrXmlCaption = Captions}
        ' Role rights mirror user rights: the approved UR1 with the pending menu UM2 passes, while
        ' the pending UR2 and an unknown menu each give V002.
        Dim ret As String() = bl.FnRecordValidation("uid", Rights("UserRoleId", "UR1", "UM2"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ret = bl.FnRecordValidation("uid", Rights("UserRoleId", "UR2", "NOPE_U"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002", "V002"}, Codes(ret(1)))
        Assert.Contains("Role is not valid.", ret(1))
        Assert.Contains("Menu is not valid.", ret(1))
    End Sub

    <Fact>
    Public Sub RoleRightsViewNeedsApprovedRights()
        Dim bl As New clsBL_RolePrivilages With {.ScrXmlCaption = Captions}
        Assert.Equal("-1", bl.FnViewRecordValidation("uid", Rights("UserRoleId", "UR1", "UM1"))(0))
        ' UR1 has approved rights only on UM1, so viewing UM2 gives P019, and unknown role and
        ' menu give a V002 each.
        Dim ret As String() = bl.FnViewRecordValidation("uid", Rights("UserRoleId", "UR1", "UM2"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"P019"}, Codes(ret(1)))
        ret = bl.FnViewRecordValidation("uid", Rights("UserRoleId", "NOPE_U", "NOPE_U"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002", "V002"}, Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub MenuRecordNeedsAKnownParentMenuAndAnApprovedScreen()
        Dim bl As New CLsBL_MenuMaster With {.ScrXmlCaption = Captions}
        ' The pending UM2 is accepted as a parent menu, while the pending screen US2 and an
        ' unknown parent each give V002.
        Dim ret As String() = bl.FnRecordValidation("uid", Menu("UM2", "US1"))
        Assert.Equal("-1", ret(0))
        Assert.Empty(Codes(ret(1)))
        ret = bl.FnRecordValidation("uid", Menu("NOPE_U", "US2"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002", "V002"}, Codes(ret(1)))
        Assert.Contains("Parent Menu is not valid.", ret(1))
        Assert.Contains("Screen is not valid.", ret(1))
    End Sub

    <Fact>
    Public Sub MenuAddRefusesATakenIdAndModifyAnUnknownOne()
        Dim bl As New CLsBL_MenuMaster With {.ScrXmlCaption = Captions}
        ' FnMenuValidation is the add check: a free id passes and the taken UM1 fails with V002
        ' and "Menu is not valid.".
        Assert.Equal("-1", bl.FnMenuValidation("uid", Menu("NOPE_U", "US1"))(0))
        Dim ret As String() = bl.FnMenuValidation("uid", Menu("UM1", "US1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
        Assert.Contains("Menu is not valid.", ret(1))
        ' FnMenuValidation_Mod is the reverse for modify: the existing UM1 passes and an unknown
        ' id fails with V002.
        Assert.Equal("-1", bl.FnMenuValidation_Mod("uid", Menu("UM1", "US1"))(0))
        ret = bl.FnMenuValidation_Mod("uid", Menu("NOPE_U", "US1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
    End Sub

    <Fact>
    Public Sub ApprovedMenuIdNeedsAKnownApprovedMenu()
        Dim bl As New CLsBL_MenuMaster With {.ScrXmlCaption = Captions}
        ' An approved menu passes, the pending UM2 fails with P019, and an unknown id with V002.
        Assert.Equal("-1", bl.FuncApprovedMenuId("uid", Menu("UM1", "US1"))(0))
        Dim ret As String() = bl.FuncApprovedMenuId("uid", Menu("UM2", "US1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"P019"}, Codes(ret(1)))
        ret = bl.FuncApprovedMenuId("uid", Menu("NOPE_U", "US1"))
        Assert.Equal("0", ret(0))
        Assert.Equal({"V002"}, Codes(ret(1)))
    End Sub
End Class
