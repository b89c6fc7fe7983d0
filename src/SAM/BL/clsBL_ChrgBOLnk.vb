' Validates links between charges and business operations for a screen, building localized
' VALIDATION messages. Each check calls a clsDAL_ChrgBOLnk test, reads a field caption from
' ScrXmlCaption and a resource message in the given language, and appends the message to the text
' passed in. It returns a three-slot array: slot 0 "-1" or "0" and slot 1 the new message text.
' Because StrErrMsg is passed ByVal, callers must take the appended text from slot 1.
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace SAM.BL
Public Class clsBL_ChrgBOLnk

    Dim ObjDAL As New clsDAL_ChrgBOLnk
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String

#Region " Properties "
    Public Property ScrXmlCaption() As String
        Get
            Return Me._ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlCaption = Value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return Me._ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlSchema = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' When Isgetproduct is true, adds V023 and sets "-1"; otherwise adds V031 and sets "0". Both
    ''' branches build a message, so slot 1 always has text.
    ''' </summary>
    Public Function FngetPrd(ByVal UniqueId As String, ByVal PrdId As String, ByVal PrdChrgID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrPrmt As String()
        Dim objManip As New TTDeveloper.StrManip
        Dim objerr As New TTXMLMessage.clsXMLMessage
        Dim StrMsg, StrFldNm, StrTblNm, StrMsgParam As String

        ReDim ArrPrmt(2)
        If ObjDAL.Isgetproduct(UniqueId, PrdId, PrdChrgID) = True Then

            StrTblNm = "SAM_tPrdGlLnk"
            StrFldNm = "PrdID"

            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "-1"
            ArrPrmt(1) = StrErrMsg
        Else
            StrTblNm = "SAM_tPrdGlLnk"
            StrFldNm = "PrdID"
            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "0"
            ArrPrmt(1) = StrErrMsg
        End If
        Return ArrPrmt

    End Function

    ''' <summary>
    ''' Same branching as FngetPrd but using Isproduct. The optional flag picks the caption field:
    ''' True names PrdID, False (the default) names PrdChrgID.
    ''' </summary>
    Public Function FnChkPrd(ByVal UniqueId As String, ByVal PrdId As String, ByVal PrdChrgID As String, ByVal StrErrMsg As String, ByVal strlang As String, Optional ByVal blnPrdIdChk As Boolean = False) As String()
        Dim ArrPrmt As String()
        Dim objManip As New TTDeveloper.StrManip
        Dim objerr As New TTXMLMessage.clsXMLMessage
        Dim StrMsg, StrFldNm, StrTblNm, StrMsgParam As String

        ReDim ArrPrmt(2)
        If ObjDAL.Isproduct(UniqueId, PrdId, PrdChrgID) = True Then

            StrTblNm = "SAM_tPrdGlLnk"
            ' IIf returns Object; the chosen field name is converted back to String on assignment.
            StrFldNm = IIf(blnPrdIdChk = True, "PrdID", "PrdChrgID")

            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "-1"
            ArrPrmt(1) = StrErrMsg
        Else
            StrTblNm = "SAM_tPrdGlLnk"
            StrFldNm = IIf(blnPrdIdChk = True, "PrdID", "PrdChrgID")
            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "0"
            ArrPrmt(1) = StrErrMsg
        End If
        Return ArrPrmt

    End Function
    ''' <summary>
    ''' Tests the product charge id alone against SAM_tChrgBOLnk: true gives V023 and "-1", false
    ''' gives V031 and "0", each with the PrdChrgID caption.
    ''' </summary>
    Public Function FnChkPrdChrgID(ByVal UniqueId As String, ByVal PrdChrgId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrPrmt As String()
        Dim objManip As New TTDeveloper.StrManip
        Dim objerr As New TTXMLMessage.clsXMLMessage
        Dim StrMsg, StrFldNm, StrTblNm, StrMsgParam As String

        ReDim ArrPrmt(2)
        If ObjDAL.IsPrdChrgID(UniqueId, PrdChrgId) = True Then
            StrTblNm = "SAM_tChrgBOLnk"
            StrFldNm = "PrdChrgID"

            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "-1"
            ArrPrmt(1) = StrErrMsg
        Else
            StrTblNm = "SAM_tChrgBOLnk"
            StrFldNm = "PrdChrgID"
            StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
            StrMsg = objManip.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
            ArrPrmt(0) = "0"
            ArrPrmt(1) = StrErrMsg
        End If
        Return ArrPrmt

    End Function
    ''' <summary>
    ''' Checks each charge grid row: the ChargeId must pass FnValidChrgID and the ChrgBOID must pass
    ''' FnValidChrgBOID. It stops at the first failure, so at most one V031 message is added.
    ''' </summary>
    Public Function FnGridValidChrBOLnk(ByVal UniqueId As String, ByVal PrdId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal strOprtn As String) As String()
        Dim ArrPrmt(2) As String
        Dim objManip As New TTDeveloper.StrManip
        Dim objerr As New TTXMLMessage.clsXMLMessage
        Dim StrMsg, StrFldNm, StrTblNm, StrMsgParam As String
        Dim dsChrgDetls As DataSet
        Dim intcount As Integer
        ' Stays "-1" when every row passes, and slot 1 then stays Nothing.
        ArrPrmt(0) = "-1"
        Dim strscrid, strChrgdesc, strBoChrgID, strCHrgID As String

        dsChrgDetls = New DataSet
        dsChrgDetls = objManip.FnXMLToDS(DataXml, "")
        ' The control table holds the grid as nested XML in ChrgDetls_GrdXml, so the outer DataSet
        ' is replaced by the parsed grid.
        dsChrgDetls = objManip.FnXMLToDS(dsChrgDetls.Tables("TBLCONTROL").Rows(0)("ChrgDetls_GrdXml"), "")
        dsChrgDetls.Tables(0).TableName = "SAM_tChrgBOLnk"

        ' The second rename wins; the table keeps the name SAM_tChargeEntity for the loop.
        dsChrgDetls.Tables(0).TableName = "SAM_tChargeEntity"
        For intcount = 0 To dsChrgDetls.Tables(0).Rows.Count - 1
            strBoChrgID = dsChrgDetls.Tables(0).Rows(intcount)("ChrgBOID")
            strCHrgID = dsChrgDetls.Tables(0).Rows(intcount)("ChargeId")
            ' The charge id is tested before the link id, so a row failing both reports only the
            ' ChargeId caption.
            If ObjDAL.FnValidChrgID(UniqueId, strCHrgID) = False Then

                StrTblNm = "SAM_tChargeEntity"
                StrFldNm = "ChargeId"
                StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
                StrMsg = objManip.FNReadResource("V031", strlang, "MSG")

                StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
                ArrPrmt(0) = "0"
                ArrPrmt(1) = StrErrMsg
                Exit For
            End If
            If ObjDAL.FnValidChrgBOID(UniqueId, strBoChrgID) = False Then
                StrTblNm = "SAM_tChrgBOLnk"
                StrFldNm = "ChrgBOID"
                StrMsgParam = objerr.FnReadCaption(_ScrXmlCaption, StrTblNm, StrFldNm)
                StrMsg = objManip.FNReadResource("V031", strlang, "MSG")

                StrErrMsg = objerr.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", objerr.FnAssgnMsgParam(StrMsgParam, StrMsg), "")
                ArrPrmt(0) = "0"
                ArrPrmt(1) = StrErrMsg
                ' Exit For keeps slot 0 at "0" and slot 1 holding only the message for the first
                ' failing row.
                Exit For
            End If
        Next
        Return ArrPrmt
    End Function


End Class
End Namespace
