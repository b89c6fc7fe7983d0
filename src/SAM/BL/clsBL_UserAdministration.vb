Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW.TTDirectoryServices
Imports System.DirectoryServices
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace SAM.BL
''' <summary>
''' Holds per-call state in fields (ds, ColnEntVar, strerrmsg, strlang), so each Verify call
''' overwrites what the previous one left, and one instance cannot serve overlapping calls.
''' </summary>
Public Class clsBL_UserAdministration
    Dim LgIn As New TTDirectoryServicesComponent
    Dim ObjIMP As New ClsSecurity
    Dim ADSResult As New Collection
    Dim ADSUserName, ADSPassword As String
    Dim ObjTDll As New StrManip
    Dim P_CnStr, P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objWELNONOGEN As New clsWELNONOGEN
    Private _ScrXmlSchema As String
    Dim ColnEntVar() As Collection
    Dim ObjDAl As New clsDAL_UserAdministration
    Dim ObjCOmm As New ClsCommon
    Dim objXMLMsg As New clsXMLMessage
    Dim ds As New DataSet
    Dim strerrmsg, strscreen, strcrtdby, strcrtddt, struniqueid, mode, strlang As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Schema passed to FuncGetXMLString by every Verify function and isValidUser, so it must be
    ''' set before any of them is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Caption XML read by FnReadCaption to put the field label into V002 and V023 messages; set it
    ''' before VerifyNewUser or VerifyFields.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

#Region "Validations in the BL"

#Region "Private Function DefaultFoundInRole(DefaultRole as String,AvailableRoles as String)"
    'PURPOSE      :   To check whether the default role is found in the assigned roles
    '               of the user
    'Input        :   Default role selected in the role screen
    '               and the available roles present in the role screen
    'Return type  :   Boolean
    Private Function DefaultFoundInRole(ByVal DefaultRole As String, ByVal AvailableRoles As String) As Boolean
        ' Returns True when any value in the first column of the first table of AvailableRoles
        ' matches DefaultRole, ignoring case. No tables or no rows gives False. The loop does not
        ' stop at the first match, so duplicate roles change nothing.
        Dim i As Integer
        Dim DS As New DataSet
        Dim Result As Boolean = False
        DS = ObjTDll.FnXMLToDS(AvailableRoles, "")
        If DS.Tables.Count > 0 Then
            For i = 0 To DS.Tables(0).Rows.Count - 1
                If UCase(DS.Tables(0).Rows(i).Item(0)) = UCase(DefaultRole) Then
                    Result = True
                End If
            Next
        End If
        Return Result
    End Function
#End Region


#Region "Public Function isValidUser(ByVal UniqueId as String,ByVal StrXML As String) As String()"
    'PURPOSE      :   Checks whether the user is a valid operator in the system or not.
    '               if not valid,generates error messages
    'Input        :   UniqueId of the form on which the event happened and string containing
    '               the structure of the entities in the form 
    'Return type  :   String Array
    Function isValidUser(ByVal UniqueId As String, ByVal StrXML As String) As String()
        ' These locals hide the class fields of the same names, so this call leaves the shared ds
        ' and ColnEntVar untouched.
        Dim ColnEntVar() As Collection
        Dim DS As New DataSet
        Dim ErrRes, StrXMLNew, strerrmsg1, UserId, FuncRes As String
        Dim FuncArry() As String
        Dim veCode, Status As Integer

        Try
            ' Slots 0 and 1 are filled. Slot 0 is "-1" when the user record is found and "0" when
            ' it is not.
            FuncArry = New String(2) {}
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, DS, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Only the first row is read, and a message with no rows in its first table throws
            ' here.
            UserId = DS.Tables(0).Rows(0).Item("UsrID")
            DS = ObjTDll.FnXMLToDS(ObjCOmm.FuncUserInfo(UniqueId, UserId), "")
            ' A missing table and an empty table are both treated as "user not found" and give the
            ' same V008 message.
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    FuncArry(0) = "-1"
                Else
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"), "")
                    FuncArry(0) = "0"
                End If
            Else
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"), "")
                FuncArry(0) = "0"
            End If
            ' strerrmsg is a class field, so V008 is appended to whatever it holds after
            ' FuncGetXMLString.
            FuncArry(1) = strerrmsg

            Return FuncArry

        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "Private Function isValidApprovedUserName(ByVal UniqueId as String,ByVal UserName As String) As String()"
    'PURPOSE      :   Checks whether the user is an approved user in the system
    'Input        :   UniqueId of the form on which the event happened and the string containing
    '               user Name
    'Return type  :   Boolean
    Private Function isValidApprovedUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncApprovedUser(UniqueId, UserId)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function isValidUserName(ByVal UniqueId as String,ByVal UserName As String) As String()"
    'PURPOSE      :   Checks whether the user name exists in the system
    'Input        :   UniqueId of the form on which the event happened and the string containing
    '               user Name
    'Return type  :   Boolean
    Private Function isValidUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncValidUser(UniqueId, UserId)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function isValidBranch(ByVal UniqueId as String,ByVal BranchName as String) As String()"
    'PURPOSE      :   Checks Whether the Branch Name Exists
    '               
    'Input        :   UniqueId of the form on which the event happened and the string containing
    '               the structure of the entities in the form 
    'Return type  :   Boolean
    Private Function isValidBranch(ByVal UniqueId As String, ByVal BranchId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidBranch(UniqueId, BranchId)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Private Function isValidEmpId(ByVal UniqueId as String,ByVal EmpId as String) As Boolean"
    'PURPOSE      :   Checks Whether the Employee Id Exists
    '               
    'Input        :   UniqueId of the form on which the event happened and the employee id
    'Return type  :   Boolean
    Private Function isValidEmpId(ByVal UniqueId As String, ByVal EmpId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidEmpId(UniqueId, EmpId)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

  #End Region


#Region "Public Function VerifyNewUser(ByVal StrXML As String ) As String()"
    'PURPOSE      :   Prevalidation done before confirmation of new user
    'Input        :   Unique id of the screen and structure of the entities as xml
    'Return       :   String array
    Public Function VerifyNewUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ResArry() As String
        Dim UsrID, ErrMsg, MsgText, Caption, CapColumnNm, CapTableNm As String
        Try
            ' When the user id is not yet taken, slot 0 stays Nothing rather than "-1". Only the
            ' failure case writes "0".
            ResArry = New String(3) {}
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UsrID = ds.Tables(0).Rows(0).Item("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            ' The check is inverted here: an id that already exists is the error (V023), because a
            ' new user must not reuse it.
            If isValidUserName(UniqueId, UsrID) Then
                ResArry(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "UsrID"
                Caption = objXMLMsg.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)
                ErrMsg = ObjTDll.FNReadResource("V023", strlang, "MSG")
                ' The V023 text is filled with the screen caption of UsrID, so the message names
                ' the field as the screen labels it.
                MsgText = objXMLMsg.FnAssgnMsgParam(Caption, ErrMsg)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", MsgText, "")
            End If
            ResArry(1) = strerrmsg
            Return ResArry
        Catch ex As Exception

            Throw
        End Try
    End Function
#End Region

#Region "Public Function VerifyExistingUser(ByVal StrXML As String) As String()"
    'PURPOSE      :   prevalidation when existing user is selected from the list
    'Input        :   Unique id of the screen and structure of the entities as xml
    'Return       :   String array
    Public Function VerifyExistingUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ResArry() As String
        Dim UsrID As String
        Try
            ResArry = New String(3) {}
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UsrID = ds.Tables(0).Rows(0).Item("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' For an existing user the error is the id not being found (V020). Slot 0 stays
            ' Nothing on success.
            If Not isValidUserName(UniqueId, UsrID) Then
                ResArry(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V020", "VALIDATION", ObjTDll.FNReadResource("V020", strlang, "MSG"), "")
            End If
            ResArry(1) = strerrmsg
            Return ResArry
        Catch ex As Exception

            Throw
        End Try
    End Function
#End Region

#Region "Public Function VerifyExistingApprovedUser(ByVal StrXML As String) As String()"
    'PURPOSE      :   prevalidation when existing user is selected from the list
    'Input        :   Unique id of the screen and structure of the entities as xml
    'Return       :   String array
    Public Function VerifyExistingApprovedUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ResArry() As String
        Dim UsrID As String
        Try
            ResArry = New String(3) {}
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UsrID = ds.Tables(0).Rows(0).Item("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Unlike the other checks, this one is reported under the PROCESS category (P019), not
            ' VALIDATION.
            If Not isValidApprovedUserName(UniqueId, UsrID) Then
                ResArry(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjTDll.FNReadResource("P019", strlang, "MSG"), "")
            End If
            ResArry(1) = strerrmsg
            Return ResArry
        Catch ex As Exception

            Throw
        End Try
    End Function
#End Region

#Region "Public Function VerifyFields(ByVal StrXML As String) As String()"
    'PURPOSE      :   Checks Whether theDefault Role Selected is present in the available roles
    'Input        :   structure of the entities as xml string
    'Return       :   String array
    Public Function VerifyFields(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim VeCode, DefaultRole, Mode, EmpId As String
        Dim BrId, AvailableRoles As String
        Dim ResArry() As String
        Dim ErrMsg, MsgText, Caption, CapColumnNm, CapTableNm As String
        Try
            ResArry = New String(3) {}
            Dim UsrName As String

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            BrId = ds.Tables(0).Rows(0).Item("BrId")
            AvailableRoles = ds.Tables(0).Rows(0).Item("UsrRoleId_AssignValueAvailable")
            DefaultRole = ds.Tables(0).Rows(0).Item("DefaultRoleId")
            UsrName = ds.Tables(0).Rows(0).Item("UsrName")
            EmpId = ds.Tables(0).Rows(0).Item("EmpId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Starts as success. Each failed check below sets "0" and appends its own message. All
            ' three always run, so one call can report several errors.
            ResArry(0) = "-1"
            If Not isValidBranch(UniqueId, BrId) Then
                ResArry(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "BrId"
                Caption = objXMLMsg.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)
                ErrMsg = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = objXMLMsg.FnAssgnMsgParam(Caption, ErrMsg)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")
            End If
            If Not isValidEmpId(UniqueId, EmpId) Then
                ResArry(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "EmpId"
                Caption = objXMLMsg.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)
                ' V002 is reused for branch, employee and default role. Only the caption from
                ' ScrXmlCaption tells the three messages apart.
                ErrMsg = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = objXMLMsg.FnAssgnMsgParam(Caption, ErrMsg)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")
            End If
            ' AvailableRoles is itself XML; DefaultFoundInRole turns it into a DataSet before
            ' comparing.
            If Not DefaultFoundInRole(DefaultRole, AvailableRoles) Then
                ResArry(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "DefaultRoleId"
                Caption = objXMLMsg.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)
                ErrMsg = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = objXMLMsg.FnAssgnMsgParam(Caption, ErrMsg)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")
            End If
            ResArry(1) = strerrmsg
            Return ResArry
        Catch ex As Exception

            Throw
        End Try
    End Function

#End Region

#Region "Public Function isValidWindowsUser(ByVal UserName As String) As Boolean"
    'PURPOSE      :  Checks whether the specified user is a valid user in the domain

    Public Function isValidWindowsUser(ByVal UniqueId As String, ByVal UserName As String) As Boolean
        Dim de As DirectoryEntry
        Dim props As PropertyCollection
        Dim tbl As Collection
        Dim result As Boolean
        Dim i As Integer
        Dim UserEntry As DirectoryEntry
        Dim UserSearch As DirectorySearcher
        Dim SearchResults As SearchResultCollection
        Dim oResult As SearchResult
        Dim Item As Object

        Try
            de = New DirectoryEntry(Global_asax.strserver)
            ' The search starts at the directory root in Global_asax.strserver and walks the whole
            ' subtree of user objects. Every result is scanned, with no early exit once a match is
            ' found.
            de.RefreshCache()
            UserSearch = New DirectorySearcher(de)
            UserSearch.Filter = "(&(objectClass=user))"
            UserSearch.SearchScope = System.DirectoryServices.SearchScope.Subtree

            SearchResults = UserSearch.FindAll
            result = False
            If SearchResults.Count <> 0 Then
                For Each oResult In SearchResults
                    UserEntry = oResult.GetDirectoryEntry()
                    ' The inner loop runs once per value of "name", but every pass makes the same
                    ' test, so it can only set result to True again. Accounts with no "name" value
                    ' are never tested.
                    For Each Item In UserEntry.Properties("name")
                        ' Only accounts whose primarygroupid equals 513 can match.
                        If UserEntry.Properties("primarygroupid").Value = 513 Then
                            ' The account name is compared ignoring case. No results, or no
                            ' matching account, leaves result False.
                            If UCase(UserEntry.Properties("samaccountname").Value) = UCase(UserName) Then
                                result = True
                            End If
                        End If
                    Next
                Next
            End If
            Return result
        Catch ex As Exception
            Err.Raise(Err.Number)
        Finally
            If SearchResults IsNot Nothing Then SearchResults.Dispose()
            If UserSearch IsNot Nothing Then UserSearch.Dispose()
            If de IsNot Nothing Then de.Dispose()
        End Try
    End Function
#End Region

#Region "Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String"
    'PURPOSE      :  Replaces the specified data
    '
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDocument As XmlDocument = New XmlDocument
        ' With no resolver, external DTDs and entities named in the message are not fetched while
        ' parsing.
        xmlDocument.XmlResolver = Nothing
        xmlDocument.LoadXml(XMLStr)
        ' Only the first element named TagName is changed. The tag must exist: when it is absent
        ' Item(0) is Nothing and the next line throws.
        Dim aNode As XmlElement = CType(xmlDocument.GetElementsByTagName(TagName).Item(0), XmlElement)
        ' The value is set as InnerXml, so it is parsed as markup. A value containing a bare "<"
        ' or "&" makes this throw unless it is a well-formed fragment.
        aNode.InnerXml = value
        Return xmlDocument.InnerXml
    End Function

#End Region

#Region "Public Function GetTagValue(ByVal Str As String, ByVal TagName as String) As String"
    'PURPOSE      :  Obtain value of the specified tag


    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmlDocument As XmlDocument = New XmlDocument()
        Dim node As XmlNodeList
        xmlDocument.XmlResolver = Nothing
        xmlDocument.LoadXml(Str)
        node = xmlDocument.GetElementsByTagName(TagName)
        If node.Count > 0 Then
            ' Returns the InnerXml of the first match, so escaped text stays escaped, e.g. an
            ' element holding a&amp;b returns "a&amp;b", not "a&b".
            Return node(0).InnerXml
        Else
            ' A missing tag gives an empty string rather than an error.
            Return ""
        End If
    End Function

#End Region

#Region "Public Function EncryptPassword(ByVal XmlString As String) As String"
    'PURPOSE      :  Encrypt the password
    '
    Public Function EncryptPassword(ByVal XmlString As String) As String
        ' The message is parsed twice, once to read and once to write. It must contain a Password
        ' element, or SetTagValue throws even though GetTagValue returns "". The encrypted text is
        ' written back as InnerXml and must therefore be valid XML content.
        EncryptPassword = SetTagValue(XmlString, "Password", ObjTDll.Encrypt(GetTagValue(XmlString, "Password")))
    End Function
#End Region


End Class
End Namespace
