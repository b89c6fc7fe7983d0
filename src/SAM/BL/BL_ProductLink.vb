' Validates a product and the rows of its grid, reporting each failure as a localized validation
' message built from the caption XML held in ScrXmlCaption. FnChkPrd asks the DAL whether the
' product is known and returns "-1" with a V023 message on a match, or "0" with a V031 message
' otherwise. FnGridValidation unpacks the grid rows from the screen's data XML and checks each
' row's GL head and option type through the DAL. It stops at the first failure.
#Region " Imports"
Imports WELNONO.SAM.DAL
#End Region

Namespace SAM.BL
Public Class BL_ProductLink
#Region " Delaration"
  Dim ObjDAL As New WELNONO.SAM.DAL.ClsDAL_ProductLink

  Private _ScrXmlCaption As String
  Private _ScrXmlSchema As String
#End Region

#Region " Properties "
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

#Region " Functions "
#Region " FnChkPrd "
  ''' <summary>
  ''' StrErrMsg is passed ByVal, so the extended error text reaches the caller only through the
  ''' second slot. The third slot of the array is never filled.
  ''' </summary>
  Public Function FnChkPrd(ByVal UniqueId As String, ByVal PrdId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
    Dim StrRet(2) As String
    Dim objManip As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strValuecurr As String
    Dim strCaptioncurr As String
    Dim strmsgcurr As String
    Dim strTBName As String
    Dim strTBField As String
    Dim objError As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    If ObjDAL.Isproduct(UniqueId, PrdId) Then
      strTBName = "SAM_tPrdGlLnk"
      strTBField = "PrdId"
      strCaptioncurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTBName, strTBField)
      strValuecurr = objManip.FNReadResource("V023", strlang, "MSG")
      strmsgcurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      ' FuncAppendMessage returns the running error text with this message added, so the result
      ' replaces StrErrMsg.
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "-1"
      StrRet(1) = StrErrMsg
    Else
      strTBName = "SAM_tPrdGlLnk"
      strTBField = "PrdId"
      strCaptioncurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTBName, strTBField)
      strValuecurr = objManip.FNReadResource("V031", strlang, "MSG")
      strmsgcurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
      StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strmsgcurr, "")
      StrRet(0) = "0"
      StrRet(1) = StrErrMsg
    End If


    Return StrRet


  End Function
#End Region
#Region " FnGridValidation "
  Public Function FnGridValidation(ByVal UniqueId As String, ByVal PrdId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
    Dim I As Integer
    Dim objval As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strValuecurr As String
    Dim strCaptioncurr As String
    Dim strmsgcurr As String
    Dim strGLHeadId As String
    Dim strOptnType As String
    Dim strTBName As String
    Dim strTBField As String
    Dim objError As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim dsProductGLDtl As New DataSet
    Dim StrRet(2) As String
    ' "-1" is the result when no row fails.
    StrRet(0) = "-1"
    'Pick up the grid details from DataXml
    dsProductGLDtl = objval.FnXMLToDS(DataXml, "")
    ' The data XML is unpacked twice. Its TBLCONTROL table must have a first row whose
    ' DataGrid_GrdXml column holds the grid as XML, and that inner XML is parsed again to get the
    ' rows. A missing TBLCONTROL table or an empty one throws here.
    dsProductGLDtl = objval.FnXMLToDS(dsProductGLDtl.Tables.Item("TBLCONTROL").Rows(0).Item("DataGrid_GrdXml"), "")
    dsProductGLDtl.Tables(0).TableName = "SAM_tPrdGlLnk"
    ' Rows are checked in order, GL head before option type, and Exit For stops at the first bad
    ' value, so at most one message is appended. Example: if row 0 passes and row 1 has an unknown
    ' GLHeadId, the result is "0" with the GLHeadId caption in a V031 message, and later rows are
    ' not checked. An empty grid returns "-1" with slot 1 left Nothing.
    For I = 0 To dsProductGLDtl.Tables(0).Rows.Count - 1

      strGLHeadId = dsProductGLDtl.Tables(0).Rows(I).Item("GLHeadId")
      strOptnType = dsProductGLDtl.Tables(0).Rows(I).Item("OptnType")

      If Not ObjDAL.FnValidHeadCode(UniqueId, strGLHeadId) Then
        strTBName = "SAM_tPrdGlLnk"
        strTBField = "GLHeadId"
        strCaptioncurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTBName, strTBField)
        strValuecurr = objval.FNReadResource("V031", strlang, "MSG")
        strmsgcurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
        StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strmsgcurr, "")
        StrRet(0) = "0"
        StrRet(1) = StrErrMsg
        Exit For
      End If
      ' Reached only when the GL head passed, so a row with both values bad reports only the GL
      ' head.
      If Not ObjDAL.FnValidOption(UniqueId, strOptnType) Then
        strTBName = "SAM_tPrdGlLnk"
        strTBField = "OptnType"
        strCaptioncurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTBName, strTBField)
        strValuecurr = objval.FNReadResource("V031", strlang, "MSG")
        strmsgcurr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptioncurr, strValuecurr)
        StrErrMsg = objError.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strmsgcurr, "")
        StrRet(0) = "0"
        StrRet(1) = StrErrMsg
        Exit For
      End If

    Next

    Return StrRet
  End Function
#End Region
#End Region

End Class
End Namespace
