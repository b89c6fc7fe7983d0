' Validates user-maintenance input that arrives as screen XML, returning a string array whose slot
' 0 becomes "0" when any check fails and whose slot 1 carries the accumulated messages. Each
' Verify method parses the XML through clsXMLMessage into the shared ds, ColnEntVar and strerrmsg
' fields, reads the browser language, runs private checks backed by ClsCommon or
' clsDAL_UserLeaveUnBlock, and appends a localized message for each failed check. ScrXmlSchema
' must be set before any parse, and ScrXmlCaption before any check that builds a field caption.
' Separate helpers search Active Directory for an account and rewrite the Password element of an
' XML string with its encrypted value.
Imports THEMEPROCBS.DAL_SysAdmin
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports WELNONO.SAM
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDirectoryServices
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Xml
Imports WELNONO.SAM.DAL
Imports THEMEPROCBS.THEMEPROCBSGEN

Namespace SAM.BL
Public Class clsBL_UserLeaveUnBlock

    Private LgIn As New TTDirectoryServicesComponent
    Private ObjIMP As New ClsSecurity
    Dim ADSResult As New Collection

    Private ADSUserName As String
    Private ADSPassword As String
    Dim ObjTDll As New StrManip

    Dim P_CnStr As String
    Dim P_strType As String
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN

    '=== XML Schema Revision History ======================================================================
    'no revision history found

    '------- Screen variables as Property Procedures ------------------------------------------------------

    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Filled by FuncGetXMLString with the entity variables of the last parsed request; the Verify
    ''' methods read the browser language from it, so it reflects only the most recent call.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim ObjDAl As New clsDAL_UserLeaveUnBlock
    Dim ObjCOmm As New ClsCommon
    Dim objXMLMsg As New clsXMLMessage
    ''' <summary>
    ''' Overwritten by each Verify method's parse, which then reads the first row of table 0; a
    ''' request with no rows raises IndexOutOfRangeException, which the Catch blocks rethrow.
    ''' </summary>
    Dim ds As New DataSet()

    ''' <summary>
    ''' Passed into FuncGetXMLString on each parse and then extended by FuncAppendMessage, so one
    ''' request can carry several messages back in slot 1.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim struniqueid As String
    Dim mode As String
    Dim strlang As String

    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Schema that FuncGetXMLString uses to parse every request; set it before calling any Verify
    ''' method or isValidUser.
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
    ''' Caption source that FnReadCaption reads to name the failing field inside V002 and V023
    ''' messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Public Function VerifyFields(ByVal StrXML As String, ByVal UniqueId As String) As String()
        '===============================================================================================
        '   Name            :   VerifyFields
        '   Type            :   Function
        '   Created on      :   Aug 10, 2010
        '   Parameters      :   XMLString
        '   Returns         :   String array
        '   Description     :   Function to determine Particular XML parameter that are user entered, making 
        '                       necessary validations, returning the error messages
        '===============================================================================================

        Try
            Dim RecType As String
            Dim BranchId As String
            Dim DefaultRole As String
            Dim AvailableRoles As String
            Dim EmpId As String
            Dim UserName As String
            ' Four slots are allocated, but only slot 0 (status) and slot 1 (messages) are filled.
            Dim Str() As String = New String(3) {}

            'Retrieve the values from XMl and assign it to local variables
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)

            BranchId = ds.Tables(0).Rows(0).Item("BrId")
            AvailableRoles = ds.Tables(0).Rows(0).Item("UsrRoleId_AssignValueAvailable")
            DefaultRole = ds.Tables(0).Rows(0).Item("DefaultRoleId")
            UserName = ds.Tables(0).Rows(0).Item("UsrName")
            EmpId = ds.Tables(0).Rows(0).Item("EmpId")
            'Set the current language code


            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Starts as success; each failing check below sets "0" without stopping, so all three
            ' checks run and their messages accumulate. Example: an invalid branch plus a default
            ' role outside the available list gives "0" and two V002 messages.
            Str(0) = "-1"
            If Not isValidBranch(UniqueId, BranchId) Then

                Str(0) = "0"
                Dim strTable, strColumn, strCaption As String
                strTable = "Table"
                strColumn = "BrId"
                ' The caption of the BrId column is substituted into the V002 template so the
                ' message names the field that failed.
                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strColumn)
                Dim msgVar As String
                msgVar = ObjTDll.FNReadResource("V002", strlang, "MSG")
                Dim strMsgText As String
                strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, msgVar)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
            End If

            If Not isValidEmpId(UniqueId, EmpId) Then

                Str(0) = "0"
                Dim strTable, strColumn, strCaption As String
                strTable = "Table"
                strColumn = "EmpId"
                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strColumn)
                Dim msgVar As String
                msgVar = ObjTDll.FNReadResource("V002", strlang, "MSG")
                Dim strMsgText As String
                strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, msgVar)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
            End If

            ' AvailableRoles holds an XML list of role ids, not a single id.
            If Not DefaultFoundInRole(DefaultRole, AvailableRoles) Then

                Str(0) = "0"
                Dim strTable, strColumn, strCaption As String
                strTable = "Table"
                strColumn = "DefaultRoleId"
                ' Same V002 pattern as the branch and employee checks, here naming DefaultRoleId.
                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strColumn)
                Dim msgVar As String
                msgVar = ObjTDll.FNReadResource("V002", strlang, "MSG")
                Dim strMsgText As String
                strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, msgVar)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
            End If

            ' The message buffer goes back in slot 1 whether or not a check failed.
            Str(1) = strerrmsg
            Return Str
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fails with V020 when FuncValidUser does not know UsrId. Slot 0 is only ever assigned "0"; on
    ''' success it stays Nothing, so callers must test for "0" rather than "-1".
    ''' </summary>
    Public Function VerifyExistingUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Try
            Dim UserId As String
            Dim Str() As String = New String(3) {}
            'Retrieve the values from XMl and assign it to local variables

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UserId = ds.Tables(0).Rows(0).Item("UsrId")
            'Set the current language code
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If Not isValidUserName(UniqueId, UserId) Then
                Str(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V020", "VALIDATION", ObjTDll.FNReadResource("V020", strlang, "MSG"))
            End If

            Str(1) = strerrmsg
            Return Str
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same shape as VerifyExistingUser, but approval is checked through FuncApprovedUser and a
    ''' failure reports P019 under the PROCESS category instead of a validation message.
    ''' </summary>
    Public Function VerifyExistingApprovedUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Try
            Dim UserId As String
            Dim Str() As String = New String(3) {}
            'Retrieve the values from XMl and assign it to local variables

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UserId = ds.Tables(0).Rows(0).Item("UsrId")
            'Set the current language code
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If Not isValidApprovedUserName(UniqueId, UserId) Then
                Str(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjTDll.FNReadResource("P019", strlang, "MSG"))
            End If

            Str(1) = strerrmsg
            Return Str
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inverse of VerifyExistingUser: fails with V023 when the user id already exists, which guards
    ''' the creation of a new user; the V023 text gets the UsrID caption as its parameter.
    ''' </summary>
    Public Function VerifyNewUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Try
            Dim UserId As String
            Dim Str() As String = New String(3) {}
            'Retrieve the values from XMl and assign it to local variables

            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            UserId = ds.Tables(0).Rows(0).Item("UsrId")
            'Set the current language code
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If isValidUserName(UniqueId, UserId) Then
                Str(0) = "0"
                Dim strTable, strColumn, strCaption As String
                strTable = "Table"
                strColumn = "UsrID"
                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strColumn)
                Dim msgVar As String
                msgVar = ObjTDll.FNReadResource("V023", strlang, "MSG")
                Dim strMsgText As String
                strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, msgVar)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsgText)
            End If

            Str(1) = strerrmsg
            Return Str
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the role list XML into a DataSet and compares the first column of each row to
    ''' DefaultRole, ignoring case; no table or no rows gives False. Example: rows "ADM" and "clk"
    ''' with DefaultRole "Clk" return True. The loop keeps going after a match, which does not
    ''' change the result.
    ''' </summary>
    Private Function DefaultFoundInRole(ByVal DefaultRole As String, ByVal AvailableRoles As String) As Boolean
        Dim ds As New DataSet
        Dim i As Integer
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
    ''' Parses into a local collection array rather than ColnEntVar, stores the screen, creating
    ''' user, log date and language in fields, then asks FuncUserInfo about UsrID. Any returned row
    ''' gives "-1"; a result with no table or no rows appends V008 and gives "0". Str has three
    ''' slots.
    ''' </summary>
    Public Function isValidUser(ByVal UniqueId As String, ByVal StrXML As String) As String()

        Try
            Try
                Dim ds As New DataSet
                Dim Str(2) As String
                Dim arrColnEntVar() As Collection
                Dim StrUserId As String
                Dim Str1(2) As String

                objXMLMsg.FuncGetXMLString(StrXML, arrColnEntVar, ds, strerrmsg, _ScrXmlSchema) ' Gets xml to a collection type

                strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColnEntVar, "evMnuId") 'Finds current screen id

                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColnEntVar, "evUsrId") 'Finds current user id

                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColnEntVar, "evLogDt") 'Finds current log date

                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColnEntVar, "evUsrBrwLang") 'Finds current language

                StrUserId = ds.Tables(0).Rows(0).Item("UsrID") 'Gets the current USer Id

                ' ds is reassigned from the parsed request to the lookup result, so the request
                ' row can no longer be read after this point.
                ds = ObjTDll.FnXMLToDS(ObjCOmm.FuncUserInfo(UniqueId, StrUserId))

                If ds.Tables.Count > 0 Then

                    If ds.Tables(0).Rows.Count > 0 Then

                        Str(0) = "-1"

                    Else

                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"))

                        Str(0) = "0"

                    End If

                Else

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"))

                    Str(0) = "0"

                End If

                Str(1) = strerrmsg

                Return Str

            Catch
                Throw
            End Try

        Catch ex As Exception

            Throw

        End Try

    End Function


    ''' <summary>
    ''' Thin wrappers over the data layer; any exception propagates unchanged.
    ''' </summary>
    Private Function isValidApprovedUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncApprovedUser(UniqueId, UserId)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Also used by VerifyNewUser, where a True result means the id is already taken.
    ''' </summary>
    Private Function isValidUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncValidUser(UniqueId, UserId)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function isValidBranch(ByVal UniqueId As String, ByVal BranchId As String) As Boolean
        'The validity of the branch id in the DMT_TMT_DEFBRANCHES is checked, if it is return true
        'else return false
        Try
            isValidBranch = False
            ' The parentheses around BranchId make VB pass a copy, so the callee cannot change the
            ' caller's variable even if its parameter is ByRef.
            isValidBranch = ObjCOmm.FuncChkValidBranch(UniqueId, (BranchId))

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' VerifyFields passes the employee id through the parameter EmpId.
    ''' </summary>
    Private Function isValidEmpId(ByVal UniqueId As String, ByVal EmpId As String) As Boolean
        'The validity of the employee id is checked, if it is return true
        'else return false
        Try
            isValidEmpId = False
            ' Uses the same copy-by-parentheses call as isValidBranch.
            isValidEmpId = ObjCOmm.FuncChkValidEmpId(UniqueId, (EmpId))

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Binds to the directory path held in Global_asax.strserver, searches its subtree for objects
    ''' of class user, and returns True when one with primarygroupid 513 has a samAccountName equal
    ''' to UserName, ignoring case. It scans every returned result without stopping at a match.
    ''' </summary>
    Public Function isValidWindowsUser(ByVal UniqueId As String, ByVal UserName As String) As Boolean
        'The validity of the Windows User name in Active Directory is checked,
        'if it is return true else return false

        Try

            Dim entry As System.DirectoryServices.DirectoryEntry
            Dim attribcoll As System.DirectoryServices.PropertyCollection
            Dim attribut As System.DirectoryServices.PropertyValueCollection
            Dim IsUser As Boolean
            Dim propertyName As String
            Dim results As System.DirectoryServices.SearchResultCollection
            Dim result As System.DirectoryServices.SearchResult
            Dim attrib As Object
            Dim searcher As System.DirectoryServices.DirectorySearcher
            Dim directory As String = WELNONO.Global_asax.strserver
            propertyName = "name"

            entry = New System.DirectoryServices.DirectoryEntry(directory)

            ' reference cache
            entry.RefreshCache()
            ' Get values
            searcher = New System.DirectoryServices.DirectorySearcher(entry)
            searcher.Filter = "(&(objectClass=user))"
            searcher.SearchScope = System.DirectoryServices.SearchScope.Subtree

            ' Get Returns results
            results = searcher.FindAll()
            IsUser = False

            If Not results.Count = 0 Then
                For Each result In results

                    entry = result.GetDirectoryEntry

                    ' The test runs once per value of the name property, so an entry with no name
                    ' value is never tested.
                    For Each attrib In entry.Properties(propertyName)

                        If entry.Properties("primarygroupid").Value() = 513 Then

                            If UCase(entry.Properties("samaccountname").Value) = UCase(UserName) Then
                                IsUser = True

                            End If
                        End If

                    Next

                Next
            End If
            ' SearchRoot is the entry built from the server path, not the last result entry now
            ' held in entry.
            results.Dispose()
            searcher.SearchRoot.Dispose()
            searcher.Dispose()

            Return IsUser
        Catch ex As Exception
            ' Raises a new VB error that carries only the caught error's number.
            Err.Raise(Err.Number)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the content of the first element named TagName and returns the whole document as a
    ''' string. value is parsed as markup, so it must be well-formed XML text; if no such element
    ''' exists, node is Nothing and the assignment throws NullReferenceException.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim doc As New XmlDocument()
        doc.LoadXml(XMLStr)
        Dim node As XmlElement = doc.GetElementsByTagName(TagName).Item(0)
        node.InnerXml = value
        Return doc.InnerXml
    End Function

    ''' <summary>
    ''' Returns the inner markup of the first TagName element, or an empty string when there is
    ''' none; input that is not XML makes LoadXml throw.
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String

        'Reads XML
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(Str)

        Dim nodelist As XmlNodeList = doc.GetElementsByTagName(TagName)

        If nodelist.Count > 0 Then
            Return nodelist.Item(0).InnerXml
        Else
            Return ""
        End If

    End Function


    ''' <summary>
    ''' Reads the Password element, encrypts its text with StrManip.Encrypt and writes the result
    ''' back in place, leaving the other elements alone. Example:
    ''' &lt;Login&gt;&lt;User&gt;a&lt;/User&gt;&lt;Password&gt;p&lt;/Password&gt;&lt;/Login&gt;
    ''' keeps User and replaces p with its encrypted form.
    ''' </summary>
    Public Function EncryptPassword(ByVal XmlString As String) As String
        Return SetTagValue(XmlString, "Password", ObjTDll.Encrypt(GetTagValue(XmlString, "Password")))
    End Function

End Class
End Namespace
