' Checks whether a payout purpose is on record for a unique id and turns either its absence or its
' presence into a localized validation message. Both functions run the same DAL lookup and read
' the Purpose field caption from ScrXmlCaption, so set that property before calling. Each function
' fills a shared result array: element 0 is "0" when a message was built and "-1" otherwise.
Imports System
Imports System.Data
Imports System.Linq

Public Class BL_GLAutoPostDetails

    Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip()
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon()
    Dim objXmlMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage()
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN()
    Dim objUnAut As New THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized()
    Dim ObjDAL As New DAL_GLAutoPostDetails()
    Dim ColParName As Collection
    Dim ColParValue As Collection
    Dim intResult As Integer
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
    ''' <summary>
    ''' Both functions share this array and return it directly, so each call overwrites what an
    ''' earlier caller received; index 1 is written only on the "0" path.
    ''' </summary>
    Dim StrLclRet(2) As String
    Public Function FnChkPurpose(ByVal strUniqId As String, ByVal strPurpose As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Dim DtExist As New DataSet()
        Try


            DtExist = ObjDAL.FnChkPurposeExst(strUniqId, strPurpose)

            ' The lookup result must contain at least one table. No rows means the purpose is not
            ' recorded, which this check reports as error V031.
            If DtExist.Tables(0).Rows.Count = 0 Then
                Dim TblNm As String = "SAM_tAcctPayOutTypeent"
                Dim FldNm As String = "Purpose"
                Dim strMsgParam As String
                strMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, TblNm, FldNm)
                Dim strErrMsg1 As String
                strErrMsg1 = ObjTTdll.FNReadResource("V031", strLang, "MSG")
                strErrMsg1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strErrMsg1)
                ' strErrMsg is passed ByVal, so the appended message reaches the caller only
                ' through StrLclRet(1), not through the argument.
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "V031", "VALIDATION", strErrMsg1, "")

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
    ''' This is the inverse of FnChkPurpose: it runs the same lookup, but a matching row is the
    ''' failure case, reported as V023, so an already recorded purpose is rejected.
    ''' </summary>
    Public Function FnChkPurposeExist(ByVal strUniqId As String, ByVal strPurpose As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Dim DtExist As New DataSet()
        Try

            DtExist = ObjDAL.FnChkPurposeExst(strUniqId, strPurpose)

            If DtExist.Tables(0).Rows.Count <> 0 Then
                Dim TblNm As String = "SAM_tAcctPayOutTypeent"
                Dim FldNm As String = "Purpose"
                Dim strMsgParam As String
                strMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, TblNm, FldNm)
                Dim strErrMsg1 As String
                strErrMsg1 = ObjTTdll.FNReadResource("V023", strLang, "MSG")
                strErrMsg1 = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, strErrMsg1)
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "V023", "VALIDATION", strErrMsg1, "")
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
