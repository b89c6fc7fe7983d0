' Validates payout type entries by running lookups through clsDAL_PayoutTypeEnt and turning empty
' results into validation messages. FnChkPayIDExt checks that a payout type ID returns at least
' one row. FnValidate checks debit and credit product and operation IDs through four
' stored-procedure lookups, stopping at the first that returns no rows. Both return the StrLclRet
' field, with slot 0 "-1" for pass and "0" for fail, and the appended message XML in slot 1 on
' failure. The caller supplies the message buffer and the language.
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports System.Data.SqlClient
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTResourceDataProvider

Public Class clsBL_PayoutTypeEnt
    Dim ObjTTdll As StrManip
    Dim ColParName, ColParValue As Collection
    Dim objTxn As New DAComCon
    Dim objXmlMsg As clsXMLMessage
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim objUnAut As New TTUnAuthorized
    Dim ObjDalPayout As clsDAL_PayoutTypeEnt
    Dim intResult As Integer
    ''' <summary>
    ''' StrLclRet is a class field shared by both methods, so values in its slots persist between
    ''' calls on one instance.
    ''' </summary>
    Dim StrLclRet(2) As String
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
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
    ''' strErrMsg is passed ByVal, so the appended message reaches the caller only through slot 1.
    ''' </summary>
    Public Function FnChkPayIDExt(ByVal strUniqId As String, ByVal strPayID As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Dim ds As New DataSet
        Try
            ObjDalPayout = New clsDAL_PayoutTypeEnt
            objXmlMsg = New clsXMLMessage
            ObjTTdll = New StrManip
            ds = ObjDalPayout.FnChkPayOutID(strUniqId, strPayID)
            ' Zero rows in the first result table means the ID was not found. Tables(0) must
            ' exist, or indexing throws.
            If ds.Tables(0).Rows.Count = 0 Then
                Dim StrTblNm As String = "SAM_tAcctPayOutTypeent"
                Dim strFld, StrMsg, StrMsgParam As String
                strFld = "PayOutTypeID"
                ' The caption of PayOutTypeID under SAM_tAcctPayOutTypeent is substituted into the
                ' V031 resource text, so ScrXmlCaption must be set before this call.
                StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, StrTblNm, strFld)
                StrMsg = ObjTTdll.FNReadResource("V031", strLang, "MSG")
                StrMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrMsg)
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "V031", "VALIDATION", StrMsg)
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
    ''' Checks run in order: debit product, debit operation for that product, credit product, credit
    ''' operation for that product. For example, if the debit product is found but the debit
    ''' operation lookup returns no rows, the result is "0" with "DrBoId does not Exists" and the
    ''' credit checks never run.
    ''' </summary>
    Public Function FnValidate(ByVal strUniqId As String, ByVal srtDrPrdId As String, ByVal strDrBoId As String, ByVal strCrPrdId As String, ByVal strCrBoId As String, ByVal strErrMsg As String, ByVal strLang As String) As String()
        Try
            ObjDalPayout = New clsDAL_PayoutTypeEnt
            objXmlMsg = New clsXMLMessage
            ObjTTdll = New StrManip
            ' ColParName and ColParValue are parallel collections matched by position. They are
            ' rebuilt before each lookup so one procedure's parameters do not carry into the next.
            ColParName = New Collection
            ColParValue = New Collection
            Dim ds As New DataSet
            ColParName.Add("@p_PrdID")
            ColParValue.Add(srtDrPrdId)
            ds = ObjDalPayout.FunctRtnDS(strUniqId, "SAM_sSelPAYENT_ChkDrPrdID", ColParName, ColParValue)
            If ds.Tables(0).Rows.Count = 0 Then
                ' These failures use fixed English text under code P006 rather than a resource
                ' lookup, so strLang has no effect on them.
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "P006", "VALIDATION", "DrProductId should be a Deposit products")
                StrLclRet(1) = strErrMsg
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

            ColParName = New Collection
            ColParValue = New Collection
            ds = New DataSet
            ColParName.Add("@p_PrdID")
            ColParValue.Add(srtDrPrdId)
            ColParName.Add("@p_OprtnId")
            ColParValue.Add(strDrBoId)
            ds = ObjDalPayout.FunctRtnDS(strUniqId, "SAM_sSelPAYENT_ChkDrBOID", ColParName, ColParValue)
            If ds.Tables(0).Rows.Count = 0 Then
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "P006", "VALIDATION", "DrBoId does not Exists")
                StrLclRet(1) = strErrMsg
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

            ColParName = New Collection
            ColParValue = New Collection
            ds = New DataSet
            ColParName.Add("@p_PrdID")
            ColParValue.Add(strCrPrdId)
            ds = ObjDalPayout.FunctRtnDS(strUniqId, "SAM_sSelPAYENT_ChkCrPrdID", ColParName, ColParValue)
            If ds.Tables(0).Rows.Count = 0 Then
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "P006", "VALIDATION", "CrPrdID does not Exists")
                StrLclRet(1) = strErrMsg
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

            ColParName = New Collection
            ColParValue = New Collection
            ds = New DataSet
            ColParName.Add("@p_PrdID")
            ColParValue.Add(strCrPrdId)
            ColParName.Add("@p_OprtnId")
            ColParValue.Add(strCrBoId)
            ds = ObjDalPayout.FunctRtnDS(strUniqId, "SAM_sSelPAYENT_ChkCrBOID", ColParName, ColParValue)
            If ds.Tables(0).Rows.Count = 0 Then
                strErrMsg = objXmlMsg.FuncAppendMessage(strErrMsg, "P006", "VALIDATION", "CrBOID does not Exists")
                StrLclRet(1) = strErrMsg
                StrLclRet(0) = "0"
                Return StrLclRet
            End If

            ' Reached only when all four lookups return at least one row.
            StrLclRet(0) = "-1"
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
