' Checks a posted user role ID against stored roles and builds localized validation messages for
' role administration. FnGetRole and FnChkRole parse the posted XML with the ScrXmlSchema schema.
' They store the menu, user, log date, language and operation tag from the entity values in class
' fields, then look the role up through Fn_SearchRole. The two methods act on opposite lookup
' results: FnGetRole raises V002 when the lookup returns "-1", while FnChkRole raises V023 on "0"
' and V031 otherwise. FnGetApprovedRole takes the language and message text as arguments and also
' requires FuncApprovedRole to accept the role. All three write their messages into the shared
' strerrmsg field.
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW
Imports WELNONO.SAM.DAL
Namespace SAM.BL
Public Class ClsBL_RoleAdministration
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New WELNONO.SAM.DAL.clsDAL_RoleAdministration
    Dim P_CnStr As String
    Dim P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Schema handed to FuncGetXMLString, so it should be set through ScrXmlSchema before FnGetRole
    ''' or FnChkRole is called.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As System.Data.SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    ''' <summary>
    ''' Message accumulator that both parse-based methods pass to the parse call and then append to.
    ''' FnGetApprovedRole instead overwrites it with text built from its StrErrorMsg argument.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim mode As String
    Dim strlang As String

    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Function FnGetRole(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim StrLabelName As String
            Dim strdyn_MsgParam As String
            Dim strdyn_ErrMsg As String
            Dim strMsgParam As String
            Dim strretval() As String
            Dim strErrText As String
            Dim StrValue As String
            Dim StrRole As String
            Dim COLn() As Collection
            Dim DsMM_RoleAdmin As New DataSet
            Dim i As Integer
            Dim strRet(2) As String

            ReDim strretval(2)
            ReDim strRet(2)

            objxml.FuncGetXMLString(strxml, COLn, DsMM_RoleAdmin, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(COLn, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(COLn, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(COLn, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(COLn, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(COLn, "evOprtnTag")

            ' Only the first row of the first table is read; an empty table or a missing UsrRoleID
            ' column throws and is rethrown.
            StrRole = CStr(DsMM_RoleAdmin.Tables(0).Rows(0).Item("UsrRoleID"))

            ' The returned array replaces strRet entirely, so its length is whatever Fn_SearchRole
            ' returns.
            strRet = objDAL.Fn_SearchRole(struniqueid, StrRole)

            ' A "-1" lookup adds V002, whose placeholder is filled with the caption of UsrRoleID
            ' under the "Table" section of the caption XML.
            If strRet(0) = "-1" Then
                StrLabelName = "Table"
                StrValue = "UsrRoleID"
                strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrLabelName, StrValue)
                strdyn_MsgParam = ObjTDll.FNReadResource("V002", strlang, "MSG")
                strdyn_ErrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strdyn_MsgParam)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strdyn_ErrMsg)
                strretval(1) = strerrmsg
                strretval(0) = "1"
            End If

            ' The final status only mirrors the lookup: "-1" when it returned "-1" and "0"
            ' otherwise, regardless of what was set above.
            If strRet(0) = "-1" Then
                strretval(0) = "-1"
            Else
                strretval(0) = "0"
            End If
            strretval(1) = strerrmsg
            Return strretval
        Catch
            Throw
        End Try
    End Function
    Public Function FnChkRole(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim StrLabelName As String
            Dim strdyn_MsgParam As String
            Dim strdyn_ErrMsg As String
            Dim strMsgParam As String
            Dim strretval() As String
            Dim strErrText As String
            Dim StrValue As String
            Dim StrRole As String
            Dim COLn() As Collection
            Dim DsMM_RoleAdmin As New DataSet
            Dim i As Integer
            Dim strRet(2) As String

            ReDim strretval(2)
            ReDim strRet(2)

            objxml.FuncGetXMLString(strxml, COLn, DsMM_RoleAdmin, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(COLn, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(COLn, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(COLn, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(COLn, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(COLn, "evOprtnTag")

            StrRole = CStr(DsMM_RoleAdmin.Tables(0).Rows(0).Item("UsrRoleID"))

            strRet = objDAL.Fn_SearchRole(struniqueid, StrRole)

            ' Unlike in FnGetRole, a lookup of "0" is the failing case here. Every path appends
            ' exactly one message: V023 with status "0", or V031 with status "-1".
            If (strRet(0) = "0") Then
                StrLabelName = "Table"
                StrValue = "UsrRoleID"
                strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrLabelName, StrValue)
                strdyn_MsgParam = ObjTDll.FNReadResource("V023", strlang, "MSG")
                strdyn_ErrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strdyn_MsgParam)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strdyn_ErrMsg)
                strretval(0) = "0"
                strretval(1) = strerrmsg
            Else
                StrLabelName = "Table"
                StrValue = "UsrRoleID"
                strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrLabelName, StrValue)
                strdyn_MsgParam = ObjTDll.FNReadResource("V031", strlang, "MSG")
                strdyn_ErrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strdyn_MsgParam)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V031", "VALIDATION", strdyn_ErrMsg)
                strretval(0) = "-1"
                strretval(1) = strerrmsg
            End If

            Return strretval
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Needs no posted XML: the caller supplies the message text to append to and the language used
    ''' for resource lookups.
    ''' </summary>
    Public Function FnGetApprovedRole(ByVal UniqueId As String, ByVal RoleId As String, ByVal StrErrorMsg As String, ByVal StrLanguage As String) As String()
        Try
            Dim strRet(3) As String
            Dim strMsgParam As String
            Dim strdyn_MsgParam As String
            Dim strdyn_ErrMsg As String
            Dim StrValue As String
            Dim StrLabelName As String

            strRet(0) = "-1"

            strRet = objDAL.Fn_SearchRole(UniqueId, RoleId)

            ' Status "0" means blocked in both failing branches: V002 when the lookup returns
            ' "-1", and the PROCESS message P019 when the role is found but FuncApprovedRole is
            ' false. Only a found and approved role gives "-1", and then the incoming message is
            ' passed back unchanged.
            If strRet(0) = "-1" Then
                StrLabelName = "Table"
                StrValue = "UsrRoleID"
                strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrLabelName, StrValue)
                strdyn_MsgParam = ObjTDll.FNReadResource("V002", StrLanguage, "MSG")
                strdyn_ErrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strdyn_MsgParam)
                strerrmsg = objXMLMsg.FuncAppendMessage(StrErrorMsg, "V002", "VALIDATION", strdyn_ErrMsg)
                strRet(0) = "0"
                strRet(1) = strerrmsg
            Else
                If (Not objDAL.FuncApprovedRole(UniqueId, RoleId)) Then
                    strRet(0) = "0"
                    strerrmsg = objXMLMsg.FuncAppendMessage(StrErrorMsg, "P019", "PROCESS", ObjTDll.FNReadResource("P019", StrLanguage, "MSG"))
                Else
                    strRet(0) = "-1"
                    strerrmsg = StrErrorMsg
                End If
            End If
            ' Element 1 always carries the message text, whichever branch ran.
            strRet(1) = strerrmsg
            Return strRet
        Catch
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

End Class
End Namespace
