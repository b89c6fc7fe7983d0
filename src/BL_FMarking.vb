' Checks an account, branch or product identifier through a data-layer lookup and turns the
' outcome into a localized validation message. Each function calls ObjDAL and reads the field
' caption for table DEP_tDupCertDetl from the ScrXmlCaption text. It fills a resource message with
' that caption and appends the result to the incoming message string, under code V023 when the
' lookup returns True or V031 when it returns False. ScrXmlCaption must be set before either
' function runs, because the caption comes from it. Both return an array whose slot 0 is "-1" for
' True or "0" for False, and whose slot 1 holds the appended message.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW


Public Class BL_FMarking

    ''' <summary>
    ''' One data-layer object per instance, shared by both functions for their lookups.
    ''' </summary>
    Private ObjDAL As New DAL_FMarking

#Region "Properties"
    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set

    End Property

    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set

    End Property
#End Region


#Region "Validation"
    ''' <summary>
    ''' StrErrMsg is passed ByVal, so the caller's variable is not changed; the appended text comes
    ''' back only in slot 1 of the result.
    ''' </summary>
    Public Function FnChkARCAcctID(ByVal UniqueId As String, ByVal BrnID As String, _
                                   ByVal PrdID As String, ByVal AcctID As String, _
                                   ByVal StrErrMsg As String, ByVal strlang As String, ByVal strOPRTN As String) As String()

        ' Upper bound 2 gives three slots, but only slots 0 and 1 are filled.
        Dim StrLclRet(2) As String
        Dim objStrManip As New FRW.TTDeveloper.StrManip
        Dim objxml As New FRW.TTXMLMessage.clsXMLMessage

        If (ObjDAL.IsARCAcctID(UniqueId, BrnID, PrdID, AcctID, strOPRTN)) Then

            Dim strTblName, strFiledname, strCaptionTag As String
            strTblName = "DEP_tDupCertDetl"
            strFiledname = "AcctID"
            strCaptionTag = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTblName, strFiledname)


            Dim strVal As String = objStrManip.FNReadResource("V023", strlang, "MSG")
            Dim errMsg As String
            ' When strOPRTN is "N", a fixed English text replaces the caption-filled resource
            ' message, while the message code stays V023.
            If strOPRTN = "N" Then
                errMsg = "Details Already Exist!"
            Else
                errMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptionTag, strVal)
            End If

            StrErrMsg = objxml.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", errMsg, "")

            StrLclRet(0) = "-1"
            StrLclRet(1) = StrErrMsg

        Else

            Dim strTblName, strFiledname, strCaptionTag As String
            strTblName = "DEP_tDupCertDetl"
            strFiledname = "AcctID"
            strCaptionTag = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTblName, strFiledname)


            Dim strVal As String = objStrManip.FNReadResource("V031", strlang, "MSG")
            Dim errMsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptionTag, strVal)

            StrErrMsg = objxml.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", errMsg, "")

            StrLclRet(0) = "0"
            StrLclRet(1) = StrErrMsg

        End If

        Return StrLclRet

    End Function

    ''' <summary>
    ''' intIDCode is passed to the lookup and also decides which field caption appears in the
    ''' message.
    ''' </summary>
    Public Function FnChk_BrdPrdAcct(ByVal UniqueId As String, ByVal strBrId As String, _
                              ByVal strPrdId As String, ByVal strID As String, _
                              ByVal StrErrMsg As String, _
                              ByVal strlang As String, _
                              ByVal intIDCode As Integer) As String()


        Dim StrLclRet(2) As String
        Dim objStrManip As New FRW.TTDeveloper.StrManip
        Dim objxml As New FRW.TTXMLMessage.clsXMLMessage

        Dim strTblName, strFiledname, strCaptionTag As String

        If ObjDAL.IsBrPrdAcctID(UniqueId, strBrId, strPrdId, strID, intIDCode) = True Then

            strTblName = "DEP_tDupCertDetl"
            ' Maps the code to a field name: 1 or 11 gives BrID, 2 or 22 gives PrdID, 3 or 33
            ' gives AcctID, and any other code gives an empty name. For example, intIDCode 22
            ' reads the PrdID caption.
            strFiledname = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strCaptionTag = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTblName, strFiledname)


            Dim strVal As String = objStrManip.FNReadResource("V023", strlang, "MSG")
            Dim errMsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptionTag, strVal)

            StrErrMsg = objxml.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", errMsg, "")

            StrLclRet(0) = "-1"
            StrLclRet(1) = StrErrMsg

        Else

            strTblName = "DEP_tDupCertDetl"
            ' The same mapping is repeated so the False branch shows the same field's caption,
            ' with code V031 instead of V023.
            strFiledname = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strCaptionTag = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, strTblName, strFiledname)


            Dim strVal As String = objStrManip.FNReadResource("V031", strlang, "MSG")
            Dim errMsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaptionTag, strVal)

            StrErrMsg = objxml.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", errMsg, "")

            StrLclRet(0) = "0"
            StrLclRet(1) = StrErrMsg

        End If

        Return StrLclRet


    End Function
#End Region

End Class
