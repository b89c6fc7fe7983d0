' Checks a purpose value against rows returned by FnChkPurposeExst and turns the result into a
' localized validation message. The two checks run the same lookup but treat opposite results as
' failure. FnChkPurpose reports V031 when no row matches, and FnChkPurposeExist reports V023 when
' one does. Both label the message with the Purpose caption read from ScrXmlCaption, so that
' property should be set before either check runs.
Option Strict Off
Option Explicit On
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
Imports System.Data
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized

Public Class BL_AutoPostDetails

    Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim objUnAut As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim ObjDAL As New DAL_AutoPostDetails
    Dim ColParName, ColParValue As Collection
    Dim intResult As Integer
    Dim _ScrXmlCaption, _ScrXmlSchema As String
    ''' <summary>
    ''' Both checks return this one array: element 0 is the status and element 1 the message. Each
    ''' call hands back the same array object, so a result the caller already holds changes when
    ''' this instance runs another check. On the "-1" path, element 1 keeps whatever an earlier call
    ''' left there.
    ''' </summary>
    Dim StrLclRet(0 To 2) As String
    Public Property ScrXmlCaption() As String


        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Public Property ScrXmlSchema() As String


        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' strErrMsg is ByVal, so the caller's string stays unchanged. The text with V031 appended
    ''' comes back only in element 1, together with status "0". If the lookup returns any rows, the
    ''' status is "-1" and nothing is appended.
    ''' </summary>
    Public Function FnChkPurpose(ByVal strUniqId As String, ByVal strPurpose As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Dim DsChkOprtn As New DataSet
        Try
            DsChkOprtn = ObjDAL.FnChkPurposeExst(strUniqId, strPurpose)
            If DsChkOprtn.Tables(0).Rows.Count = 0 Then
                Dim strMsgParam, StrTblName, StrMsgTag, StrFldName As String
                StrTblName = "SAM_tAcctPayOutTypeent"
                StrFldName = "Purpose"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, StrFldName)
                strMsgParam = ObjTTdll.FNReadResource("V031", strLang, "MSG")
                Dim StrMsg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgParam)
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "V031", "VALIDATION", StrMsg, "")
                StrLclRet(0) = "0"
                StrLclRet(1) = strErrMsg
            Else
                StrLclRet(0) = "-1"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Works like FnChkPurpose with the condition reversed. A non-empty lookup appends V023 and
    ''' returns "0", and an empty one returns "-1".
    ''' </summary>
    Public Function FnChkPurposeExist(ByVal strUniqId As String, ByVal strPurpose As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Dim DsChkOprtn As New DataSet
        Try
            DsChkOprtn = ObjDAL.FnChkPurposeExst(strUniqId, strPurpose)
            If DsChkOprtn.Tables(0).Rows.Count <> 0 Then
                Dim strMsgParam, StrTblName, StrMsgTag, StrFldName As String
                StrTblName = "SAM_tAcctPayOutTypeent"
                StrFldName = "Purpose"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, StrFldName)
                strMsgParam = ObjTTdll.FNReadResource("V023", strLang, "MSG")
                Dim StrMsg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgParam)
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "V023", "VALIDATION", StrMsg, "")
                StrLclRet(0) = "0"
                StrLclRet(1) = strErrMsg
            Else
                StrLclRet(0) = "-1"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
