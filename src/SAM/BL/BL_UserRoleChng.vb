' Validates the input of a user role change screen and flags user IDs that already exist, are
' missing, or are not approved. Each Verify method passes the screen XML to the XML message
' helper, which fills the instance fields ds, strerrmsg and ColnEntVar. It then reads the first
' row of the first table, runs its checks through the data-access objects or the directory, and
' appends localized messages to strerrmsg. ScrXmlSchema must be set before any call because every
' parse uses it, and ScrXmlCaption must be set before any check whose message carries a column
' caption. Because state is shared on the instance, one object should serve one request at a time.
' Helpers at the end read and rewrite single XML tags so that the Password value can be encrypted
' in place.
Imports System.Data
Imports System.DirectoryServices
Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDirectoryServices


Namespace SAM.BL


Public Class BL_UserRoleChng

    Dim LgIn As New THEMEPROCBSFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
    Dim ObjIMP As New ClsSecurity
    Dim ADSResult As New Collection
    Dim ADSUserName As String
    Dim ADSPassword As String
    Dim ObjTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip

    Dim P_CnStr As String
    Dim P_strType As String

    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    ''' <summary>
    ''' Reads entity variables such as evUsrBrwLang out of the ColnEntVar collection filled by the
    ''' parse.
    ''' </summary>
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    ''' <summary>
    ''' Schema XML passed to every FuncGetXMLString call, so it has to be set before the Verify
    ''' methods run.
    ''' </summary>
    Dim _ScrXmlSchema As String

    ''' <summary>
    ''' Filled by each parse in the Verify methods. isValidUser declares a local of the same name,
    ''' so this field is not touched there.
    ''' </summary>
    Dim ColnEntVar() As Collection

    ''' <summary>
    ''' Source of the user-existence and approval lookups behind ValidUserName, isValidUserName and
    ''' isValidApprovedUserName.
    ''' </summary>
    Dim ObjDAl As New SAM.DAL.DAL_UserRoleChng
    ''' <summary>
    ''' Source of the branch, employee and user-info lookups.
    ''' </summary>
    Dim ObjCOmm As New SAM.DAL.ClsCommon

    Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Overwritten by each Verify call with the parsed screen data. The methods read only
    ''' Tables(0).Rows(0).
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' Holds the message XML that the parse writes first. The checks then append to it, and it is
    ''' returned in slot 1 of each result array.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim struniqueid As String
    Dim mode As String
    Dim strlang As String
    ''' <summary>
    ''' Caption XML that FnReadCaption searches by table and column to get the field label placed
    ''' into a message.
    ''' </summary>
    Dim _ScrXmlCaption As String
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs three independent checks on the first row: the branch, the employee ID, and whether
    ''' DefaultRoleId appears among the assigned roles. Every check runs even after one fails, so
    ''' strerrmsg can gain up to three V002 entries. Returns StrVal(0) as "-1" when all pass or "0"
    ''' when any fail, with StrVal(1) holding the message XML.
    ''' </summary>
    Function VerifyFields(ByVal StrXML As String, ByVal UniqueId As String) As String()

        Try

            Dim StrVal() As String
            Dim bcode As String
            Dim strbranch As String
            Dim DefaultRoleId As String
            Dim AvailableRoles As String
            Dim strColumn As String = ""
            Dim strCaption As String = ""
            Dim strValu As String = ""
            Dim strValu1 As String = ""
            Dim strTable As String = ""
            Dim strValCode1 As String = ""
            Dim UsrName As String
            Dim EmpId As String

            ' Creates four slots, 0 to 3. Only slots 0 and 1 are filled.
            ReDim StrVal(3)

            ' Parses into the instance fields ds, strerrmsg and ColnEntVar.
            ' Their values stay on the instance after the call.
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, Me.ds, Me.strerrmsg, Me._ScrXmlSchema)

            ' A missing table, row or column throws here, and so does a DBNull value, which CType
            ' cannot convert to String. The Catch block rethrows it.
            strbranch = CType(Me.ds.Tables(0).Rows(0).Item("BrId"), String)
            AvailableRoles = CType(Me.ds.Tables(0).Rows(0).Item("UsrRoleId_AssignValueAvailable"), String)
            DefaultRoleId = CType(Me.ds.Tables(0).Rows(0).Item("DefaultRoleId"), String)
            UsrName = CType(Me.ds.Tables(0).Rows(0).Item("UsrName"), String)
            EmpId = CType(Me.ds.Tables(0).Rows(0).Item("EmpId"), String)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Starts as passed. Any failed check below overwrites the value with "0", and nothing
            ' resets it.
            StrVal(0) = "-1"


            ' Each failed check builds its message the same way: it looks up the column's caption,
            ' loads the V002 template in the user's language, inserts the caption as the
            ' parameter, and appends the result as a VALIDATION message.
            If Not isValidBranch(UniqueId, strbranch) Then
                StrVal(0) = "0"
                strTable = "Table"
                strColumn = "BrId"
                strCaption = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTable, strColumn)

                strValu = ObjTDll.FNReadResource("V002", Me.strlang, "MSG")
                strValu1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strValu)
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "V002", "VALIDATION", strValu1, strValCode1)

            End If

            If Not isValidEmpId(UniqueId, EmpId) Then
                StrVal(0) = "0"
                strTable = "Table"
                strColumn = "EmpId"
                strCaption = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTable, strColumn)

                strValu = ObjTDll.FNReadResource("V002", Me.strlang, "MSG")
                strValu1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strValu)
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "V002", "VALIDATION", strValu1, strValCode1)

            End If

            ' UsrRoleId_AssignValueAvailable holds an XML list of the assigned roles, and the
            ' default role must be one of them.
            If Not DefaultFoundInRole(DefaultRoleId, AvailableRoles) Then
                StrVal(0) = "0"
                strTable = "Table"
                strColumn = "DefaultRoleId"
                strCaption = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTable, strColumn)

                strValu = ObjTDll.FNReadResource("V002", Me.strlang, "MSG")
                strValu1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strValu)
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "V002", "VALIDATION", strValu1, strValCode1)

            End If

            StrVal(1) = Me.strerrmsg
            Return StrVal

        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Fails when FuncUserValid returns True for UsrId. It then sets StrVal(0) to "0" and appends
    ''' V023 with the UsrID caption. When the check passes, StrVal(0) is never assigned and stays
    ''' Nothing instead of "-1".
    ''' </summary>
    Function VerifyExistingUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim StrVal() As String
        Dim UserId As String
        Dim str_VCode As String
        Dim str_Dummy As String
        Dim str_Val As String
        Dim str_ValDesc As String
        Dim str_table As String
        Dim StrSql As String
        Dim StrRes As String
        Dim strColumn As String = ""
        Dim strCaption As String = ""
        Dim strValu As String = ""
        Dim strValu1 As String = ""
        Dim strTable As String = ""
        Dim strValCode1 As String = ""
        Try


            ReDim StrVal(3)

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, Me.ds, Me.strerrmsg, Me._ScrXmlSchema)
            UserId = CType(Me.ds.Tables(0).Rows(0).Item("UsrId"), String)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' A True result counts as a failure here, the opposite of how the checks in
            ' VerifyFields are read.
            If ValidUserName(UniqueId, UserId) Then
                StrVal(0) = "0"
                strTable = "Table"
                strColumn = "UsrID"
                strCaption = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTable, strColumn)

                strValu = ObjTDll.FNReadResource("V023", Me.strlang, "MSG")
                strValu1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strValu)
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "V023", "VALIDATION", strValu1, strValCode1)


            End If
            StrVal(1) = Me.strerrmsg
            Return StrVal
        Catch Ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Fails with the untranslated P019 PROCESS message unless UsrId is both found as a directory
    ''' user and approved by the data layer. StrVal(0) is set only when the check fails.
    ''' </summary>
    Function VerifyExistingApprovedUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim StrVal() As String
        Dim UserId As String

        Try


            ReDim StrVal(3)

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, Me.ds, Me.strerrmsg, Me._ScrXmlSchema)
            UserId = CType(Me.ds.Tables(0).Rows(0).Item("UsrId"), String)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' VB's Or does not short-circuit, so the approval lookup runs even when the directory
            ' search has already failed.
            If Not isValidWindowsUser(UniqueId, UserId) Or Not isValidApprovedUserName(UniqueId, UserId) Then
                StrVal(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "P019", "PROCESS", ObjTDll.FNReadResource("P019", Me.strlang, "MSG"))
            End If
            StrVal(1) = Me.strerrmsg
            Return StrVal
        Catch Ex As Exception
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Same flow as VerifyExistingUser but uses FuncValidUser. A True result is treated as an
    ''' error, adding V023 on the UsrID caption.
    ''' </summary>
    Function VerifyNewUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim StrVal() As String
        Dim UserId As String
        Dim str_VCode As String
        Dim str_Dummy As String
        Dim str_Val As String
        Dim str_ValDesc As String
        Dim str_table As String
        Dim StrSql As String
        Dim StrRes As String
        Dim strColumn As String = ""
        Dim strCaption As String = ""
        Dim strValu As String = ""
        Dim strValu1 As String = ""
        Dim strTable As String = ""
        Dim strValCode1 As String = ""

        Try
            ReDim StrVal(3)

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, Me.ds, Me.strerrmsg, Me._ScrXmlSchema)
            UserId = CType(Me.ds.Tables(0).Rows(0).Item("UsrId"), String)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If isValidUserName(UniqueId, UserId) Then
                StrVal(0) = "0"
                strTable = "Table"
                strColumn = "UsrID"
                strCaption = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTable, strColumn)

                strValu = ObjTDll.FNReadResource("V023", Me.strlang, "MSG")
                strValu1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strValu)
                strerrmsg = objXMLMsg.FuncAppendMessage(Me.strerrmsg, "V023", "VALIDATION", strValu1, strValCode1)
            End If
            StrVal(1) = Me.strerrmsg
            Return StrVal
        Catch Ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Turns the roles XML into a DataSet and compares column 0 of every row with DefaultRole,
    ''' ignoring case through UCase. For example, "admin" matches a row holding "ADMIN". The result
    ''' is False when there are no tables or no rows. The loop does not stop at the first match. The
    ''' local ds hides the ds field, so the parsed screen data is left alone.
    ''' </summary>
    Private Function DefaultFoundInRole(ByVal DefaultRole As String, ByVal AvailableRoles As String) As Boolean
        Dim i As Integer
        Dim ds As New DataSet
        DefaultFoundInRole = False
        ds = ObjTDll.FnXMLToDS(AvailableRoles)
        If ds.Tables.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                If UCase(ds.Tables(0).Rows(i).Item(0)) = UCase(DefaultRole) Then
                    DefaultFoundInRole = True
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Takes its parameters in the order UniqueId, StrXML, which is the reverse of the Verify
    ''' methods. It parses into locals but writes the strerrmsg, strscreen, strcrtdby, strcrtddt and
    ''' strlang fields. It returns "-1" when FuncUserInfo yields at least one row, and otherwise "0"
    ''' with V008.
    ''' </summary>
    Function isValidUser(ByVal UniqueId As String, ByVal StrXML As String) As String()
        Try
            Dim ds As New DataSet
            Dim strval() As String
            Dim str_UserID As String
            Dim str_VCode As String
            Dim str_Dummy As String
            Dim str_Val As String
            Dim str_ValDesc As String
            Dim str_table As String
            Dim StrSql As String
            Dim StrRes As String
            Dim objdset As DataSet
            Dim ColnEntVar() As Collection


            ' Creates three slots, 0 to 2. Only slots 0 and 1 are filled.
            ReDim strval(2)

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, Me._ScrXmlSchema)

            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            str_UserID = CType(ds.Tables(0).Rows(0).Item("UsrID"), String)

            ' Reuses ds for the user-info result. A result with no tables and a table with no rows
            ' both lead to the same V008 failure.
            ds = ObjTDll.FnXMLToDS(ObjCOmm.FuncUserInfo(UniqueId, str_UserID))
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    strval(0) = "-1"
                Else
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", Me.strlang, "MSG"))
                    strval(0) = "0"
                End If
            Else
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", Me.strlang, "MSG"))
                strval(0) = "0"
            End If

            strval(1) = strerrmsg
            isValidUser = strval
        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's answer unchanged and only rethrows on error. The caller decides
    ''' whether True means pass or fail.
    ''' </summary>
    Private Function isValidApprovedUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncApprovedUser(UniqueId, UserId)

        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Thin wrapper around FuncValidUser. VerifyNewUser treats True as a failure.
    ''' </summary>
    Private Function isValidUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncValidUser(UniqueId, UserId)

        Catch ex As Exception
            Throw
        End Try


    End Function
    ''' <summary>
    ''' Thin wrapper around FuncUserValid. VerifyExistingUser treats True as a failure.
    ''' </summary>
    Private Function ValidUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncUserValid(UniqueId, UserId)

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper around FuncChkValidBranch. VerifyFields treats False as a failure.
    ''' </summary>
    Private Function isValidBranch(ByVal UniqueId As String, ByVal BranchId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidBranch(UniqueId, BranchId)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper around FuncChkValidEmpId. VerifyFields treats False as a failure.
    ''' </summary>
    Private Function isValidEmpId(ByVal UniqueId As String, ByVal EmpId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidEmpId(UniqueId, EmpId)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Binds to the directory path held in Global_asax.strserver and searches the whole subtree for
    ''' user objects. It keeps only entries whose primarygroupid equals 513 and compares their
    ''' samaccountname with UserName, ignoring case. Every user in the directory is fetched and
    ''' checked on each call, with no early exit.
    ''' </summary>
    Public Function isValidWindowsUser(ByVal UniqueId As String, ByVal UserName As String) As Boolean
        Try
            Dim oDE As DirectoryEntry
            Dim oProp As System.DirectoryServices.PropertyCollection
            Dim pcResult As Collection
            Dim v As Integer
            Dim oADDE As DirectoryEntry

            Dim adSearcher As DirectorySearcher
            Dim adResults As SearchResultCollection
            Dim adResult As SearchResult
            Dim objname As Object
            Dim bmatch As Boolean

            oDE = New DirectoryEntry(WELNONO.Global_asax.strserver)
            ' Loads the entry's properties now, so an unreachable or invalid path throws here
            ' before the search starts.
            oDE.RefreshCache()

            adSearcher = New DirectorySearcher(oDE)
            ' Matches every user object. The name match is done on the client in the loop below.
            adSearcher.Filter = "(&(objectClass=user))"
            adSearcher.SearchScope = SearchScope.Subtree
            adResults = adSearcher.FindAll()

            bmatch = False
            If adResults.Count <> 0 Then
                For Each adResult In adResults
                    oADDE = adResult.GetDirectoryEntry
                    ' The test inside does not depend on objname, so it repeats once per name
                    ' value. An entry with no name value is never matched.
                    For Each objname In oADDE.Properties("name")
                        If oADDE.Properties("primarygroupid").Value = 513 Then
                            If UCase(oADDE.Properties("samaccountname").Value) = UCase(UserName) Then bmatch = True
                        End If
                    Next
                Next
            End If
            ' Releases the search results, the searcher and the root entry before returning.
            adResults.Dispose()
            adSearcher.Dispose()
            oDE.Dispose()
            Return bmatch
        Catch ex As Exception
            Err.Raise(Err.Number)
        End Try
    End Function
#Region "Tag Value Functions"

    ''' <summary>
    ''' Parses XMLStr, replaces the inner XML of the first element named TagName, and returns the
    ''' whole document serialized again. If the tag is missing, ele is Nothing and the assignment
    ''' throws. The value is parsed as markup, so text that is not well-formed XML throws.
    ''' </summary>
    Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String

        Dim Doc As New XmlDocument
        Dim ele As XmlElement

        Doc.LoadXml(XMLStr)
        ele = CType(Doc.GetElementsByTagName(TagName).Item(0), XmlElement)
        ele.InnerXml = value
        Return Doc.InnerXml

    End Function

    ''' <summary>
    ''' Returns the inner XML of the first element named TagName, or "" if there is none. For
    ''' example, "&lt;R&gt;&lt;Password&gt;abc&lt;/Password&gt;&lt;/R&gt;" with "Password" gives
    ''' "abc".
    ''' </summary>
    Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String

        Dim Doc As New XmlDocument
        Dim xmlNodL As XmlNodeList

        Doc.LoadXml(Str)

        xmlNodL = Doc.GetElementsByTagName(TagName)
        If xmlNodL.Count > 0 Then Return xmlNodL(0).InnerXml Else Return ""

    End Function

    ''' <summary>
    ''' Reads the Password value, encrypts it through StrManip.Encrypt, and writes it back into the
    ''' same element. If the XML has no Password element, SetTagValue throws.
    ''' </summary>
    Function EncryptPassword(ByVal XmlString As String) As String
        EncryptPassword = SetTagValue(XmlString, "Password", ObjTDll.Encrypt(GetTagValue(XmlString, "Password")))
    End Function

#End Region
End Class

End Namespace
