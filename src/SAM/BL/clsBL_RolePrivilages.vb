' Validates role privilege requests by checking the posted menu ID and role ID. For viewing, it
' also checks that the role has approved access to that menu. Both public methods parse the posted
' XML into the class-level ds and ColnEntVar and read MnuId and UserRoleId from the first row.
' They then call private helpers that turn ClsCommon and ClsDAL_RolePrivilages lookups into
' Booleans. Each failed check sets status "0" and appends a message to strerrmsg, so one call can
' report several problems; "-1" means every check passed.
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO

Namespace SAM.BL
Public Class clsBL_RolePrivilages
    Dim objComm As New ClsCommon
    Dim ObjtDll As New StrManip
    Dim ObjXMLMsg As New clsXMLMessage
    Dim ObjWELNONO As New clsWELNONO
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim _ScrXmlSchema As String
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' One dataset instance is created with the object and passed to every parse, rather than a new
    ''' one per call.
    ''' </summary>
    Dim ds As New DataSet
    Dim StrLang As String
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String

    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim StrMsgParam As String
    Dim StrErrMsg1 As String
    Dim P_strType As String

    Private _ScrXmlCaption As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Function FnRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim strMenuID As String
            Dim StrRoleId As String
            Dim StrReturn(3) As String


            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            ' Both IDs come from the first row of the first table; an empty table or missing
            ' column throws and is rethrown.
            strMenuID = ds.Tables(0).Rows(0).Item("MnuId")
            StrRoleId = ds.Tables(0).Rows(0).Item("UserRoleId")
            StrLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            StrReturn(0) = "-1"

            ' Both checks always run. A bad role and a bad menu each add their own V002 message,
            ' filled with the caption of the failing field.
            If Not isValidRoleId(UniqueId, StrRoleId) Then
                StrReturn(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "UserRoleId"
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            If Not isValidMenuId(UniqueId, strMenuID) Then
                StrReturn(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            ' StrReturn has four slots, but only element 0 (status) and element 1 (messages) are
            ' filled.
            StrReturn(1) = strerrmsg
            Return StrReturn
        Catch
            Throw
        End Try
    End Function
    Public Function FnViewRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim strMenuID As String
            Dim StrRoleId As String
            Dim StrReturn(3) As String
            Dim blnMenuId As Boolean
            Dim blnRoleID As Boolean

            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strMenuID = ds.Tables(0).Rows(0).Item("MnuId")
            StrRoleId = ds.Tables(0).Rows(0).Item("UserRoleId")
            StrLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            StrReturn(0) = "-1"
            ' The results are kept in Booleans so the access check below can depend on both.
            blnRoleID = isValidRoleId(UniqueId, StrRoleId)
            If Not blnRoleID Then
                StrReturn(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "UserRoleId"
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            blnMenuId = isValidMenuId(UniqueId, strMenuID)
            If Not blnMenuId Then
                StrReturn(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            ' P019 is added only when both IDs were valid. Because And does not short-circuit,
            ' isValidMenuAccessId still runs when an ID failed. For example, with blnRoleID False
            ' the lookup is still made, the condition is False, and no P019 is added.
            If blnMenuId And blnRoleID And Not isValidMenuAccessId(UniqueId, strMenuID, StrRoleId) Then
                StrReturn(0) = "0"
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjtDll.FNReadResource("P019", StrLang, "MSG"))
            End If
            StrReturn(1) = strerrmsg
            Return StrReturn
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' True only when ClsCommon reports this role ID as an approved role for the given unique ID.
    ''' </summary>
    Private Function isValidRoleId(ByVal UniqueId As String, ByVal RoleId As String) As Boolean
        Try
            If objComm.Fn_sIsValidApprovedRoleId(UniqueId, RoleId) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only "0" in element 0 counts as invalid; "-1", "1" or any other value makes the menu ID
    ''' valid.
    ''' </summary>
    Private Function isValidMenuId(ByVal UniqueId As String, ByVal MenuId As String) As Boolean
        Try
            Dim RetVal(3) As String
            RetVal = objComm.Fn_sChkValidMenuId(UniqueId, MenuId)
            If RetVal(0) = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A new DAL object is built per call, and its FnApprovedRecords result is returned as is.
    ''' </summary>
    Private Function isValidMenuAccessId(ByVal UniqueId As String, ByVal MenuId As String, ByVal RoleId As String) As Boolean
        Try
            Dim objRP As New ClsDAL_RolePrivilages
            Return objRP.FnApprovedRecords(UniqueId, MenuId, RoleId)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
