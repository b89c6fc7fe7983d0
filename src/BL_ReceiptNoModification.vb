' Checks through the DAL whether an account, or a branch, product or account code, is already
' recorded, and reports the answer as a localized validation message. Each function asks the DAL,
' reads the field caption from the caption XML held in ScrXmlCaption, fills that caption into a
' message resource in the given language, and appends the result to the incoming error text. The
' first slot of the returned array is "-1" on a match and "0" otherwise. The second slot holds the
' extended error text.
#Region " Imports "

Imports WELNONO.DAL_ReceiptNoModification
Imports WELNONOFRW.FRW.TTXMLMessage

#End Region

Public Class BL_ReceiptNoModification
#Region " Delaration "

  Dim ObjDAL As New DAL_ReceiptNoModification
  
  Private _ScrXmlCaption As String
  Private _ScrXmlSchema As String
  
#End Region

#Region " Schema & Caption ScrXmlSchema and ScrXmlCaption properties "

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

#End Region

  ''' <summary>
  ''' A message is appended in both outcomes: V023 on a match and V031 otherwise. StrErrMsg is
  ''' passed ByVal, so callers must take the extended text from the returned second slot.
  ''' </summary>
  Public Function FnChkARCAcctID(ByVal UniqueId As String, ByVal BrnID As String, ByVal PrdID As String, ByVal AcctID As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal strOPRTN As String) As String()

    Dim objManip As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strValuecurr As String
    Dim strCaptioncurr As String
    Dim strmsgcurr As String
    Dim objError As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ' Bound 2 gives three slots, but only slots 0 and 1 are ever filled.
    Dim StrRet(2) As String
    Dim strTBField As String
    Dim strtable As String

    If ObjDAL.IsARCAcctID(UniqueId, BrnID, PrdID, AcctID, strOPRTN) Then
      strtable = "DEP_tDupCertDetl"
      strTBField = "AcctID"
      strCaptioncurr = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strTBField)
      strValuecurr = objManip.FNReadResource("V023", strlang, "MSG")
      ' Operation "N" uses a fixed English text instead, so strlang does not change the wording in
      ' that case.
      If strOPRTN = "N" Then
        strmsgcurr = "Details Already Exist!"
      Else
        strmsgcurr = clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      End If
      ' FuncAppendMessage returns the running error text with this message added, which is why the
      ' result is assigned back to StrErrMsg.
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "-1"
      StrRet(1) = StrErrMsg
    Else
      strtable = "DEP_tDupCertDetl"
      strTBField = "AcctID"
      strCaptioncurr = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strTBField)
      strValuecurr = objManip.FNReadResource("V031", strlang, "MSG")
      strmsgcurr = clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "0"
      StrRet(1) = StrErrMsg
    End If
    Return StrRet
  End Function
  Public Function FnChk_BrdPrdAcct(ByVal UniqueId As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strID As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal intIDCode As Integer) As String()
    Dim StrRet(2) As String
    Dim objManip As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strValuecurr As String
    Dim strCaptioncurr As String
    Dim strmsgcurr As String
    Dim strTBField As String
    Dim strtable As String
    Dim objError As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ' intIDCode picks both the DAL check and the caption field. Example: code 22 with a match puts
    ' the PrdID caption into the V023 text and returns "-1". With no match, the same caption goes
    ' into the V031 text and the result is "0".
    If ObjDAL.IsBrPrdAcctID(UniqueId, strBrId, strPrdId, strID, intIDCode) Then
      strtable = "DEP_tDupCertDetl"
      ' The caption's field follows intIDCode: 1 or 11 gives BrID, 2 or 22 gives PrdID, and 3 or 33
      ' gives AcctID. Any other code gives an empty field name. The same code goes to the DAL, so both
      ' sides must agree on it.
      strTBField = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
      strCaptioncurr = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strTBField)
      strValuecurr = objManip.FNReadResource("V023", strlang, "MSG")
      strmsgcurr = clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "-1"
      StrRet(1) = StrErrMsg
    Else
      strtable = "DEP_tDupCertDetl"
      strTBField = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
      strCaptioncurr = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strTBField)
      strValuecurr = objManip.FNReadResource("V031", strlang, "MSG")
      strmsgcurr = clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "0"
      StrRet(1) = StrErrMsg
    End If
    Return StrRet
  End Function
End Class
