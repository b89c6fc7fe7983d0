Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_WELNONO
Imports System.DirectoryServices
Imports WELNONO.DAL_SysAdmin
Imports WELNONO.SAM.DAL

Namespace SAM.BL
''' <summary>
''' Validates user-maintenance screen input that arrives as XML and returns the outcome as a string
''' array. Each Verify method parses the XML with FuncGetXMLString, using ScrXmlSchema, into the
''' shared dataset and entity collection. It reads fields from the first row, checks them through
''' the data-access and common lookup objects, and appends localized messages to the shared
''' strerrmsg text. Slot 0 of the result is "0" on failure and slot 1 carries the messages.
''' ScrXmlSchema and ScrXmlCaption must be set before any verification, because they drive parsing
''' and caption lookup. The class also searches the directory for Windows accounts and rewrites the
''' Password element of an XML string with its encrypted value.
''' </summary>
Public Class clsBL_UserLeaveBlock

#Region "Member Variable Declaration"

    Dim LgIn As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
    Dim ObjIMP As New ClsSecurity
    Dim ADSResult As New Collection
    Dim ADSUserName As String
    Dim ADSPassword As String
    ''' <summary>
    ''' Shared helper used here for reading localized resource messages, converting XML to DataSets
    ''' and encrypting the password.
    ''' </summary>
    Private ObjTDll As New FRW.TTDeveloper.StrManip
    Private P_CnStr As String
    Private P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN

    ''' <summary>
    ''' Schema text passed to every FuncGetXMLString call, so it has to be assigned before any
    ''' Verify or isValidUser call.
    ''' </summary>
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Filled by each parse and read with FnRtnEntColValue for entries such as evUsrBrwLang,
    ''' evMnuId, evUsrId and evLogDt.
    ''' </summary>
    Private ColnEntVar() As Collection
    Dim ObjDAl As New clsDAL_UserLeaveBlock
    Dim ObjCOmm As New ClsCommon
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage

    ''' <summary>
    ''' Shared parse target: the Verify methods refill it on each call and read only table 0, row 0.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' Accumulated validation message text, passed into each parse and extended by
    ''' FuncAppendMessage; calls on one instance share it.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim struniqueid As String
    Dim mode, strlang As String

#End Region

#Region "Property Declarations"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Caption XML that FnReadCaption searches by table and column name to put the field's display
    ''' name into messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

#End Region

#Region "Validate Fields"

    ''' <summary>
    ''' Runs the branch, employee and default-role checks independently rather than stopping at the
    ''' first failure, so every failing field gets its own V002 message. The array has four slots,
    ''' but only slots 0 and 1 are set.
    ''' </summary>
    Public Function VerifyFields(ByVal StrXML As String, ByVal UniqueId As String) As String()

        Dim BrnchId As String
        Dim AvailableRoles As String
        Dim DefltRoleId As String
        Dim Emp_Id As String
        Dim ValidationResult(3) As String
        Dim MsgText As String
        Dim ErrDesc As String
        Dim FldCaption As String
        Dim Caption As String
        Dim CapTableNm As String
        Dim CapColumnNm As String
        Dim UsrName As String
        Try

            ' The parse must yield a table with at least one row; otherwise the row indexing below
            ' throws and the exception is rethrown.
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            BrnchId = ds.Tables(0).Rows(0)("BrId")
            ' Holds the available roles as an XML string, which DefaultFoundInRole turns into a
            ' DataSet.
            AvailableRoles = ds.Tables(0).Rows(0)("UsrRoleId_AssignValueAvailable")
            DefltRoleId = ds.Tables(0).Rows(0)("DefaultRoleId")
            UsrName = ds.Tables(0).Rows(0)("UsrName")
            Emp_Id = ds.Tables(0).Rows(0)("EmpId")

            ' "-1" marks a pass, and any failed check below overwrites it with "0".
            ValidationResult(0) = "-1"


            If Not isValidBranch(UniqueId, BrnchId) Then
                ValidationResult(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "BrId"
                Caption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)

                ' All three checks use the same V002 text; FnAssgnMsgParam fills in the caption,
                ' so the message names the field that failed.
                ErrDesc = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(Caption, ErrDesc)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")

            End If


            If Not isValidEmpId(UniqueId, Emp_Id) Then
                ValidationResult(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "EmpId"
                Caption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)

                ErrDesc = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(Caption, ErrDesc)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")

            End If

            If Not DefaultFoundInRole(DefltRoleId, AvailableRoles) Then
                ValidationResult(0) = "0"

                CapTableNm = "Table"
                CapColumnNm = "DefaultRoleId"
                Caption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)

                ErrDesc = ObjTDll.FNReadResource("V002", strlang, "MSG")
                MsgText = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(Caption, ErrDesc)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", MsgText, "")

            End If

            ' The message text is returned even when every check passes.
            ValidationResult(1) = strerrmsg
            Return ValidationResult

        Catch e As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fails with V020 when FuncValidUser does not find the user id. On success slot 0 is left as
    ''' Nothing rather than "-1", so only "0" marks failure.
    ''' </summary>
    Public Function VerifyExistingUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ValidationResult(3) As String
        Dim FLDUsrId As String

        Try
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            FLDUsrId = ds.Tables(0).Rows(0)("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If Not isValidUserName(UniqueId, FLDUsrId) Then
                ValidationResult(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V020", "VALIDATION", ObjTDll.FNReadResource("V020", strlang, "MSG"), "")
            End If

            ValidationResult(1) = strerrmsg
            Return ValidationResult

        Catch e As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow as VerifyExistingUser, but uses the approval lookup and reports P019 with the
    ''' PROCESS type and no field caption.
    ''' </summary>
    Public Function VerifyExistingApprovedUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ValidationResult(3) As String
        Dim FLDUsrId As String


        Try
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            FLDUsrId = ds.Tables(0).Rows(0)("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If Not isValidApprovedUserName(UniqueId, FLDUsrId) Then
                ValidationResult(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjTDll.FNReadResource("P019", strlang, "MSG"), "")
            End If

            ValidationResult(1) = strerrmsg
            Return ValidationResult


        Catch e As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inverse of VerifyExistingUser: the id fails when the lookup does find it, and V023 is
    ''' reported with the UsrID caption.
    ''' </summary>
    Public Function VerifyNewUser(ByVal StrXML As String, ByVal UniqueId As String) As String()
        Dim ValidationResult(3) As String
        Dim FLDUsrId, MsgText, ErrDesc, FldCaption As String
        Dim Caption, CapTableNm, CapColumnNm As String

        Try
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            FLDUsrId = ds.Tables(0).Rows(0)("UsrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If isValidUserName(UniqueId, FLDUsrId) Then
                ValidationResult(0) = "0"
                CapTableNm = "Table"
                CapColumnNm = "UsrID"
                Caption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, CapTableNm, CapColumnNm)

                ErrDesc = ObjTDll.FNReadResource("V023", strlang, "MSG")
                MsgText = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(Caption, ErrDesc)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", MsgText, "")

            End If

            ValidationResult(1) = strerrmsg
            Return ValidationResult
        Catch e As Exception
            Throw
        End Try
    End Function

#End Region
    '; User Defined Funtions
    Private Function DefaultFoundInRole(ByVal DefaultRole As String, ByVal AvailableRoles As String) As Boolean
        Dim i As Integer
        Dim AvailableRolesDs As New DataSet
        DefaultFoundInRole = False
        ' The roles XML becomes a DataSet and the first column of every row in its first table is
        ' compared without regard to case. No table or no rows gives False, and the loop does not
        ' exit early. Example: rows "ADMIN" and "Clerk" with default "clerk" both give "CLERK", so
        ' the result is True.
        AvailableRolesDs = ObjTDll.FnXMLToDS(AvailableRoles, "")
        If AvailableRolesDs.Tables.Count > 0 Then
            For i = 0 To AvailableRolesDs.Tables(0).Rows.Count - 1
                If UCase(AvailableRolesDs.Tables(0).Rows(i)(0)) = UCase(DefaultRole) Then
                    DefaultFoundInRole = True
                End If
            Next
        End If

    End Function
#Region "Validate User name"
    ''' <summary>
    ''' Parses into a local dataset rather than the shared ds, and stores the screen, creator, date
    ''' and language entries in fields. The user passes only when FuncUserInfo's XML converts to a
    ''' DataSet whose first table has rows. Having no table and having an empty table both give
    ''' V008, and the array has three slots.
    ''' </summary>
    Public Function isValidUser(ByVal UniqueId As String, ByVal StrXML As String) As String()
        Try

            Dim UserDS As New DataSet
            Dim ValidationResult(2) As String
            Dim VDS As New DataSet
            Dim FLDUsrId As String
            objXMLMsg.FuncGetXMLString(StrXML, ColnEntVar, UserDS, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            FLDUsrId = UserDS.Tables(0).Rows(0)("UsrID")


            VDS = ObjTDll.FnXMLToDS(ObjCOmm.FuncUserInfo(UniqueId, FLDUsrId), "")
            If VDS.Tables.Count > 0 Then
                If VDS.Tables(0).Rows.Count > 0 Then
                    ValidationResult(0) = "-1"
                Else
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"), "")
                    ValidationResult(0) = "0"

                End If
            Else
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", ObjTDll.FNReadResource("V008", strlang, "MSG"), "")
                ValidationResult(0) = "0"
            End If
            ValidationResult(1) = strerrmsg

            Return ValidationResult

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Wrapper around the DAL approval check; exceptions are rethrown unchanged.
    ''' </summary>
    Private Function isValidApprovedUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Return ObjDAl.FuncApprovedUser(UniqueId, UserId)

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Wrapper around FuncValidUser, shared by VerifyExistingUser and VerifyNewUser, which read its
    ''' result in opposite ways.
    ''' </summary>
    Private Function isValidUserName(ByVal UniqueId As String, ByVal UserId As String) As Boolean


        Try
            Return ObjDAl.FuncValidUser(UniqueId, UserId)

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "isValidBranch"
    ''' <summary>
    ''' Delegates the branch existence check to the common component.
    ''' </summary>
    Private Function isValidBranch(ByVal UniqueId As String, ByVal BranchId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidBranch(UniqueId, BranchId)

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "isValidEmpId"
    ''' <summary>
    ''' Delegates the employee id check to the common component.
    ''' </summary>
    Private Function isValidEmpId(ByVal UniqueId As String, ByVal EmpId As String) As Boolean
        Try
            Return ObjCOmm.FuncChkValidEmpId(UniqueId, EmpId)

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Validate Windows User"
    ''' <summary>
    ''' Binds to the directory path in Global_asax.strserver and loads every object of class user in
    ''' the subtree with FindAll. It then accepts a match when primarygroupid equals 513 and
    ''' samaccountname matches UserName without regard to case. Cost grows with the size of the
    ''' directory, since every entry is fetched and checked.
    ''' </summary>
    Public Function isValidWindowsUser(ByVal UniqueId As String, ByVal UserName As String) As Boolean
        Dim dirEntry As DirectoryEntry
        Dim lstResult As SearchResult
        Dim prptCls As DirectoryServices.PropertyCollection


        Dim collectionOfProperty As Collection
        Dim boolUserExists, displayname As Boolean

        Try
            dirEntry = New DirectoryEntry(Global_asax.strserver)
            ' Binding happens here, so an unreachable path or rejected credentials fail before any
            ' search.
            dirEntry.RefreshCache()
            Dim dirSearcher As DirectorySearcher
            dirSearcher = New DirectorySearcher(dirEntry)
            dirSearcher.Filter = "(&(objectClass=user))"
            dirSearcher.SearchScope = System.DirectoryServices.SearchScope.Subtree
            Dim dirEntries As DirectoryServices.SearchResultCollection
            dirEntries = dirSearcher.FindAll()
            Dim name As Object
            Dim objDirEntry As DirectoryEntry
            boolUserExists = False
            If dirEntries.Count <> 0 Then
                For Each lstResult In dirEntries
                    objDirEntry = lstResult.GetDirectoryEntry
                    ' The check runs once per value of "name", so an entry with no name value is
                    ' never compared.
                    For Each name In objDirEntry.Properties("name")
                        If objDirEntry.Properties("primarygroupid").Value = 513 Then
                            If UCase(objDirEntry.Properties("samaccountname").Value) = UCase(UserName) Then boolUserExists = True
                        End If
                    Next
                Next
            End If
            dirEntries.Dispose()
            dirSearcher.Dispose()
            dirEntry.Dispose()

            Return boolUserExists


        Catch ex As Exception
            ' Re-raises with only the error number, so the original exception's message and type
            ' are not carried forward.
            Err.Raise(Err.Number)
        End Try
    End Function
#End Region

#Region "Extract values from XML by passing tag names"
    ''' <summary>
    ''' Replaces the inner XML of the first element with the given tag name and returns the whole
    ''' document. The value is parsed as markup, so it must be well-formed, and if the tag is absent
    ''' Item(0) is Nothing and the assignment throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim XMLdoc As System.Xml.XmlDocument
        Dim TagNode As Xml.XmlElement
        Dim TagValue As String
        XMLdoc = New System.Xml.XmlDocument
        ' With no resolver, external DTDs or entities referenced by the input are not fetched
        ' during LoadXml.
        XMLdoc.XmlResolver = Nothing
        XMLdoc.LoadXml(XMLStr)
        TagNode = XMLdoc.GetElementsByTagName(TagName).Item(0)
        TagNode.InnerXml = value
        Return XMLdoc.InnerXml

    End Function
    ''' <summary>
    ''' Returns the inner XML of the first matching element, or "" when no element has that tag
    ''' name.
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String

        Dim XMLdoc As System.Xml.XmlDocument
        Dim TagNode As Xml.XmlNodeList
        Dim TagValue As String
        XMLdoc = New System.Xml.XmlDocument
        XMLdoc.XmlResolver = Nothing
        XMLdoc.LoadXml(Str)
        TagNode = XMLdoc.GetElementsByTagName(TagName)
        If TagNode.Count > 0 Then
            Return TagNode(0).InnerXml
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Reads the Password element, encrypts it and writes the result back. If the element is
    ''' missing, GetTagValue returns "" and SetTagValue then throws, because it finds no element to
    ''' update.
    ''' </summary>
    Public Function EncryptPassword(ByVal XmlString As String) As String

        Return SetTagValue(XmlString, "Password", ObjTDll.Encrypt(GetTagValue(XmlString, "Password")))

    End Function
#End Region

End Class
End Namespace
