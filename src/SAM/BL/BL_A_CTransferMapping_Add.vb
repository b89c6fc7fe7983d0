' Validates operation IDs and grid rows for account transfer mappings, sending every lookup to
' clsDAL_A_CTransferMapping_Add and turning each answer into a localized validation entry. Each
' single-value check calls one boolean DAL method. It appends V023 with status "-1" when the
' method returns True, and V031 with status "0" when it returns False, so slot 1 of the result
' always holds a message. The two grid checks unpack a grid stored as XML inside the screen's data
' XML and stop at the first row that fails. Captions come from ScrXmlCaption, which should be set
' before any check.
Imports System.Xml
Imports System.Data
Imports System.Data.DataRow
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.SAM.DAL
Imports WELNONO.SAM.DAL.clsDAL_A_CTransferMapping_Add
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip


Namespace SAM.BL
Public Class BL_A_CTransferMapping_Add

    ''' <summary>
    ''' Created with the instance and shared by every check, so all pass or fail outcomes come from
    ''' its boolean answers.
    ''' </summary>
    Private ObjDAL As New clsDAL_A_CTransferMapping_Add

    ''' <summary>
    ''' Passed to FnReadCaption with a table and field name to get the label that FnAssgnMsgParam
    ''' places into the resource text.
    ''' </summary>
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
    ''' Each call builds its own helpers and a new three-slot array, so results from separate calls
    ''' never share state, and slot 2 is left unset. StrErrMsg is ByVal, so the appended text
    ''' reaches the caller only through slot 1. For example, if IsoperationID returns True the
    ''' result is {"-1", text with V023}, and if it returns False the result is {"0", text with
    ''' V031}.
    ''' </summary>
    Public Function FnChkOperationID(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        ' Both branches use the OprtnID caption of SAM_tBusnsAcctTrfmapng and differ only in the
        ' resource code and the status string.
        If ObjDAL.IsoperationID(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function

    ''' <summary>
    ''' Same shape as FnChkOperationID, but the decision comes from IsOpCOm. The caption is still
    ''' the OprtnID field of SAM_tBusnsAcctTrfmapng.
    ''' </summary>
    Public Function FnChkComIDExist(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        If ObjDAL.IsOpCOm(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function

    ''' <summary>
    ''' Checks each grid row's AllowedOprtnID twice: first alone through FnValidHeadCode, then
    ''' paired with the header OprtnID through FnValidOption. The status starts at "-1" and stays
    ''' there only if every row passes, and an empty grid also returns "-1" with slot 1 unset. For
    ''' example, with rows X and Y, where X passes both checks and Y fails FnValidHeadCode, the
    ''' result is "0" with one V031 message for the AllowedOprtnID caption, and no later row is
    ''' read.
    ''' </summary>
    Public Function FnGridValidation(ByVal UniqueId As String, ByVal OprtnID As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim strOprtnID As String
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim strobj As String
        Dim ds, ds1, ds2 As DataSet
        ds = New DataSet
        ArrErrMsg(0) = "-1"
        ' DataXml holds a TBLCONTROL table whose first row stores the grid as XML text in
        ' OPGRD_GrdXml, so it is parsed twice. If TBLCONTROL is missing or has no rows, an
        ' exception is raised before any row is checked.
        ds = ObjTTdll.FnXMLToDS(DataXml, "")
        ds = ObjTTdll.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0)("OPGRD_GrdXml"), "")
        ds.Tables(0).TableName = "SAM_tBusnsAcctTrfMapng"
        Dim strMsgText, strcode, strFieldName, strRet, Strgridname, StrMsgTag As String
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            ' A missing AllowedOprtnID column raises an exception, and so does a DBNull cell,
            ' because CStr throws InvalidCastException on DBNull.
            strOprtnID = CStr(ds.Tables(0).Rows(i)("AllowedOprtnID"))
            If Not ObjDAL.FnValidHeadCode(UniqueId, strOprtnID) Then

                strcode = "V031"


                Dim strTblName As String = "SAM_tBusnsAcctTrfMapng"
                strFieldName = "AllowedOprtnID"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblName, strFieldName)

                strMsgText = ObjTTdll.FNReadResource(strcode, strlang, "MSG")
                ' FnAssgnMsgParam fills the caption into the V031 resource text, and
                ' FuncAppendMessage adds the result to the incoming StrErrMsg as a VALIDATION
                ' entry.
                StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, strcode, "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgText), "")
                ArrErrMsg(0) = "0"
                ArrErrMsg(1) = StrErrMsg
                ' Leaving the loop keeps the result to at most one message, and it also means the
                ' FnValidOption check never runs for a row that failed FnValidHeadCode.
                Exit For

            End If

            If Not ObjDAL.FnValidOption(UniqueId, OprtnID, strOprtnID) Then
                strcode = "V031"


                ' A failed pairing is labeled with the OprtnID caption of SAM_tBusnsOprtnMst, not
                ' with the grid column's caption.
                Dim strTblName As String = "SAM_tBusnsOprtnMst"
                strFieldName = "OprtnID"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblName, strFieldName)

                strMsgText = ObjTTdll.FNReadResource(strcode, strlang, "MSG")
                StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, strcode, "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgText), "")
                ArrErrMsg(0) = "0"
                ArrErrMsg(1) = StrErrMsg
                Exit For

            End If

        Next
        Return ArrErrMsg
    End Function

    ''' <summary>
    ''' Validates the charge-details grid the same way. Each row's PrdID goes to FnValidPrdID and
    ''' its PrdChrgID to FnValidPrdChrgID, stopping at the first failure with status "0" and one
    ''' V031 message. Both cells are read before either check, so a row missing either value throws
    ''' before it is validated. A grid where every row passes, or an empty grid, returns "-1".
    ''' </summary>
    Public Function FnGridValidChrBOLnk(ByVal UniqueId As String, ByVal PrdId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim strPrdId, strPrdchrgID As String
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim strobj As String
        Dim ds, ds1, ds2 As DataSet
        ds = New DataSet
        ArrErrMsg(0) = "-1"
        ds = ObjTTdll.FnXMLToDS(DataXml, "")
        ' The grid XML comes from the ChrgDetls_GrdXml column of the first TBLCONTROL row, which
        ' must exist.
        ds = ObjTTdll.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0)("ChrgDetls_GrdXml"), "")
        ds.Tables(0).TableName = "SAM_tChrgBOLnk"
        Dim strMsgText, strcode, strFieldName, strRet, Strgridname, StrMsgTag As String
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            strPrdId = CStr(ds.Tables(0).Rows(i)("PrdID"))
            strPrdchrgID = CStr(ds.Tables(0).Rows(i)("PrdChrgID"))
            ' A bad product ID is labeled with the PrdID caption of SAM_tChrgBOLnk. It is checked
            ' before the charge ID, so a row with both values bad reports only the product ID.
            If Not ObjDAL.FnValidPrdID(UniqueId, strPrdId) Then

                strcode = "V031"


                Dim strTblName As String = "SAM_tChrgBOLnk"
                strFieldName = "PrdID"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblName, strFieldName)

                strMsgText = ObjTTdll.FNReadResource(strcode, strlang, "MSG")
                StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, strcode, "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgText), "")
                ArrErrMsg(0) = "0"
                ArrErrMsg(1) = StrErrMsg
                Exit For

            End If
            If Not ObjDAL.FnValidPrdChrgID(UniqueId, strPrdchrgID) Then

                strcode = "V031"


                ' A bad charge ID is labeled with the PrdChrgID caption of SAM_tPrdChrgHdr.
                Dim strTblName As String = "SAM_tPrdChrgHdr"
                strFieldName = "PrdChrgID"
                StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblName, strFieldName)

                strMsgText = ObjTTdll.FNReadResource(strcode, strlang, "MSG")
                StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, strcode, "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, strMsgText), "")
                ArrErrMsg(0) = "0"
                ArrErrMsg(1) = StrErrMsg
                Exit For

            End If
        Next
        Return ArrErrMsg
    End Function


    ''' <summary>
    ''' Produces the same output shape as FnChkOperationID, but the decision comes from Isoperation:
    ''' True gives "-1" with V023, and False gives "0" with V031.
    ''' </summary>
    Public Function FnCheckOperationID(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        If ObjDAL.Isoperation(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function


    ''' <summary>
    ''' Same pattern, driven by IsoperationIDExists. V023 and "-1" follow a True answer.
    ''' </summary>
    Public Function FnChkOperationIDExixts(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        If ObjDAL.IsoperationIDExists(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function


    ''' <summary>
    ''' Same pattern, driven by IsOperationCheck with UniqueId and OprtnID.
    ''' </summary>
    Public Function Fnoperationvalidation(ByVal UniqueId As String, ByVal OprtnID As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        If ObjDAL.IsOperationCheck(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function

    ''' <summary>
    ''' Same pattern, driven by IsoperationIDValid. As in the other single-value checks, both
    ''' outcomes append a message, so callers must read slot 0 to tell them apart.
    ''' </summary>
    Public Function FnChkOperationIDValid(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim ArrErrMsg(0 To 2) As String
        Dim ObjBusinessLayer As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim ObjTXMLMSg As New clsXMLMessage
        Dim StrMsgText, strcode, StrRet, Strgridname, strFieldName, StrMsgTag, StrTblName As String
        If ObjDAL.IsoperationIDValid(UniqueId, OprtnID) Then

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V023", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "-1"
            ArrErrMsg(1) = StrErrMsg

        Else

            StrTblName = "SAM_tBusnsAcctTrfmapng"
            strFieldName = "OprtnID"
            StrMsgTag = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTblName, strFieldName)
            StrMsgText = ObjBusinessLayer.FNReadResource("V031", strlang, "MSG")
            StrErrMsg = ObjTXMLMSg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgTag, StrMsgText), "")
            ArrErrMsg(0) = "0"
            ArrErrMsg(1) = StrErrMsg

        End If

        Return ArrErrMsg

    End Function


End Class
End Namespace
