' Validates a request carried as XML. The request is parsed against ScrXmlSchema, and the branch
' id and user id are taken from the first rows of the Sam_tBrMst and Sam_tUsr_h tables. Each id is
' then checked through the data layer, and a failure adds a V025 message captioned from
' ScrXmlCaption. Only if both pass is the branch-user pair checked; a failure there adds a V017
' process message. The result is a status ("0" for failure, "-1" for success) plus the request XML
' rebuilt to carry the accumulated messages.
Imports System.Data.SqlTypes
Imports System.Data

Namespace SAM.BL
    Public Class BL_ForceLogout
        Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage()
        Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN()
        Dim objDAL As New WELNONO.SAM.DAL.clsDAL_ForceLogout()
        Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip()

        Dim _ScrXmlCaption As String
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property
        Dim _ScrXmlSchema As String
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        Dim colnEntVar() As Collection
        Dim ds As New DataSet
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim strerrmsg As String
        Dim strerrmsg1 As String
        Dim strlang, strBrId, strUserId, strscreen As String

        Dim StrMsgParam, StrtblNm, StrFldNm As String
        Function FnIsValidInput(ByVal struniqueid As String, ByVal strxml As String) As String()

            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            ' The status starts as success; any failed check below sets it to "0".
            StrRet(0) = "-1"

            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")

            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")

            ' Row 0 of each table is read directly, so a request missing either table or its first
            ' row throws instead of producing a validation message.
            strBrId = CStr(ds.Tables("Sam_tBrMst").Rows(0)("BrId"))

            strUserId = CStr(ds.Tables("Sam_tUsr_h").Rows(0)("UsrId"))

            StrtblNm = "Sam_tBrMst"
            StrFldNm = "BrId"

            StrLclRet = objDAL.FnIsValidBranch(struniqueid, strBrId)
            If StrLclRet(0) = "0" Then
                StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                strerrmsg1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg1, "")
                ' StrLclRet(1) is not returned; messages reach the caller only through strerrmsg,
                ' which FuncSetXMLString writes into the returned XML.
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            StrtblNm = "Sam_tUsr_h"
            StrFldNm = "UsrID"

            ' The user check runs even after a branch failure, so both V025 messages can be
            ' reported in one pass.
            StrLclRet = objDAL.FnIsValidUser(struniqueid, strUserId)
            If StrLclRet(0) = "0" Then
                StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                strerrmsg1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg1, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            ' Any field-level failure returns here, so the pair is checked only when the branch
            ' and the user each passed on their own.
            If StrRet(0) = "0" Then
                If (StrRet(0) = "0") Then
                    StrRet(0) = "0"
                Else
                    StrRet(0) = "-1"
                End If

                StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                Return StrRet
            End If
            ' The menu id read at the start is passed along with both ids. A "0" here is reported
            ' as a PROCESS message rather than a VALIDATION one.
            StrLclRet = objDAL.FnIsValidBranchUser(struniqueid, strBrId, strUserId, strscreen)

            If StrLclRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            If (StrRet(0) = "0") Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If


            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        End Function
    End Class
End Namespace
