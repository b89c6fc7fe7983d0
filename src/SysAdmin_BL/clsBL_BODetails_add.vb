' Validates business-operation branch profile data sent as XML, using the data-access object for
' branch and operation lookups and localised resource messages for failures. FnKeyFiledValdtion
' checks the operating branch and operation id according to the operation tag. FnGridValidation
' checks each settlement id in an embedded grid, and FnRecordValdtion checks the branch and
' operation id pair. Each returns a string array whose element 0 is "0" on failure and "-1" on
' success; element 1 holds message text, rebuilt XML, or nothing after a passing grid check. The
' parsed dataset, the environment collection and several working strings are instance fields, so
' each call overwrites what the previous one left.
Imports System.Globalization
Imports WELNONO.SAM.DAL
Imports WELNONO.WELNONOGEN
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper.StrManip

Namespace SysAdmin_BL
Public Class clsBL_BODetails_add
    Private _ScrXmlSchema As String
    Dim dsOM As DataSet
    Dim DsRes As DataSet
    Dim ColnEntVar() As Collection
    Dim strerrmsg As String
    Dim strMnuId, strOPRTN, strOprtngBrId As String
    ''' <summary>
    ''' Result arrays are fields shared by the methods on this instance. FnRecordValdtion declares
    ''' its own local StrRet instead.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2), strmode, strerrmsg1 As String
    Dim _ScrXmlCaption As String
    Dim strrec(0), strcust(2), strrelivedt, strOprtnID As String
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim StrcusBr, strLang, StrMsgParam, StrFldNm, StrtblNm As String
    Dim strDDCNo As String
    Dim objdal As New WELNONO.SAM.DAL.clsDAL_BODetails_Add
    Dim objBSyGen As New clsWELNONOGEN
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objBLVldn As New clsBLBusnValidation
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Private ObjDALComm As New DAL_SAMCommon
    Private BlnResult As Boolean
    ''' <summary>
    ''' strerrmsg and strlang are by-value parameters that hide the fields of the same names, so the
    ''' messages and language used here stay local. The incoming language is replaced by
    ''' evUsrBrwLang before use.
    ''' </summary>
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal XMLStr As String, ByVal strerrmsg As String, ByVal strlang As String) As String()

        Try
            Dim _StrRet(0) As String
            Dim strbrid As String
            ' Starts as a pass; any failing check below sets it to "0".
            StrLclRet(0) = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            strMnuId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' strOprtngBrId holds OprtngBrid, the same value as StrcusBr, and both go to the DAL.
            strOprtngBrId = dsOM.Tables(0).Rows(0)("OprtngBrid")

            strmode = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            strbrid = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrcusBr = dsOM.Tables(0).Rows(0)("OprtngBrid")
            ' Checks the operating branch against the evBrId environment value and the menu id. A
            ' false result adds V012 and marks the record as failed.
            BlnResult = ObjDALComm.FnIsValidBrId(strUnqID, strOprtngBrId, strbrid, strMnuId)
            If BlnResult = False Then
                StrLclRet(0) = "0"
                StrMsgParam = objTTDepr.FNReadResource("V012", strlang, "MSG")
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", StrMsgParam, "")
            End If
            strOprtngBrId = dsOM.Tables(0).Rows(0)("OprtngBrid")
            strOprtnID = dsOM.Tables(0).Rows(0)("OprtnId")
            ' Mode "N" always returns from this block, with raw message text rather than rebuilt
            ' XML in element 1. A "1" from FnBrchChk gives V023 with status "0". Anything else
            ' gives V031 with status "0". A failed V012 check shows only as a message here, not in
            ' the status.
            If strmode = "N" Then
                _StrRet = objdal.FnBrchChk(strUnqID, strOprtngBrId, strOprtnID, StrcusBr)
                If _StrRet(0) = "1" Then
                    StrtblNm = "Sam_tBusnsOprtnBrchProfile"
                    StrFldNm = "OprtnId"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTTDepr.FNReadResource("V023", strlang, "MSG")
                    StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam, "")
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    Return StrRet
                Else
                    StrtblNm = "Sam_tBusnsOprtnBrchProfile"
                    StrFldNm = "OprtnId"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "Sam_tBusnsOprtnBrchProfile", StrFldNm)
                    strerrmsg1 = objTTDepr.FNReadResource("V031", strlang, "MSG")
                    StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V031", "VALIDATION", StrMsgParam, "")
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    Return StrRet
                End If
            End If
            ' For tags M and V, an empty element 0 from FnBrchChk adds V002, labelled with the
            ' OprtnId caption.
            If strmode = "M" Or strmode = "V" Then

                _StrRet = objdal.FnBrchChk(strUnqID, strOprtngBrId, strOprtnID, StrcusBr)

                If _StrRet(0) = "" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "Sam_tBusnsOprtnBrchProfile", "OprtnId")
                    strerrmsg1 = objTTDepr.FNReadResource("V002", strlang, "MSG")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    StrLclRet(0) = "0"
                End If
            End If
            If strmode = "V" Or strmode = "M" Then
                ' The string is compared with the number 0, so "-1" passes and "0" does not. V017
                ' is therefore looked for, with a second FnBrchChk call, only when no earlier
                ' check failed.
                If StrLclRet(0) <> 0 Then
                    strrec = objdal.FnBrchChk(strUnqID, strOprtngBrId, strOprtnID, StrcusBr)
                    If strrec(0) = "" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objTTDepr.FNReadResource("V017", strlang, "MSG"), "")
                        StrLclRet(0) = "0"
                    End If
                End If
            End If
            ' Example: tag M, valid branch, FnBrchChk returns "" gives V002 and status "0"; a
            ' non-empty answer keeps "-1". Tags other than N, M and V reach here after only the
            ' V012 check.
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the outer XML, then parses the grid XML held in the BoBrchprofileDetls_GrdXml column
    ''' of the first TBLCONTROL row into dsOM, replacing the dataset left by other calls. There is
    ''' no Try block, so parse or missing-column errors reach the caller directly.
    ''' </summary>
    Public Function FnGridValidation(ByVal UniqueId As String, ByVal Xmlstr As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strres(2) As String
        Dim ds As New DataSet
        Dim StrMsgParam, strerrmsg1 As String
        Dim flag As Boolean = True
        strres(0) = "-1"

        dsOM = objTTDepr.FnXMLToDS(Xmlstr, "")

        dsOM = objTTDepr.FnXMLToDS(dsOM.Tables("TBLCONTROL").Rows(0)("BoBrchprofileDetls_GrdXml"), "")

        dsOM.Tables(0).TableName = "sam_tbusnssetlmntoptns"
        Dim HId, StrtblNm, StrFldNm As String

        ' Stops at the first settlement id that FnValidHeadCode rejects. Example: with rows A and
        ' B where only B is rejected, the result is {"0", message with the SetlmntId caption and
        ' V031}. With no rows, or all ids accepted, the result is {"-1", Nothing}.
        For i As Integer = 0 To dsOM.Tables(0).Rows.Count - 1
            HId = dsOM.Tables(0).Rows(i)("SetlmntId")

            If objdal.FnValidHeadCode(UniqueId, HId) = False Then

                StrtblNm = "sam_tbusnssetlmntoptns"
                StrFldNm = "SetlmntId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objTDll.FNReadResource("V031", strlang, "MSG")
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                strres(0) = "0"
                strres(1) = StrErrMsg
                Return strres
            End If
        Next i
        Return strres
    End Function
    ''' <summary>
    ''' Reads OprtngBrid and OprtnId from the first row and passes them to FnChkValidID, giving the
    ''' branch id twice: once as the branch and once as the customer branch.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Dim StrRet(2) As String
        Dim strbrid As String
        Dim _StrRet(0) As String

        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            XMLStr = dsOM.Tables("TBLCONTROL").Rows(0)("GRDSubRules_GrdXml")
            strbrid = dsOM.Tables(0).Rows(0)("OprtngBrid")
            strOprtnID = dsOM.Tables(0).Rows(0)("OprtnId")
            StrcusBr = dsOM.Tables(0).Rows(0)("OprtngBrid")
            _StrRet = objdal.FnChkValidID(strUnqID, strbrid, strOprtnID, StrcusBr)

            ' Any answer other than "0" counts as a failure. For example, "1" adds V002 and sets
            ' status "0", while "0" gives "-1".
            If _StrRet(0) <> "0" Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tBusnsOprtnBrchProfile", "OprtnId")
                StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgParam, "")
                StrRet(0) = "0"
                StrRet(1) = strerrmsg
            Else
                StrRet(0) = "-1"
            End If
            ' Element 1 always ends as the rebuilt XML, replacing the message text stored above.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema passed to the XML parser by FnKeyFiledValdtion and FnRecordValdtion.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set

    End Property
    ''' <summary>
    ''' Caption XML used to label the OprtnId and SetlmntId fields in the V002, V023 and V031
    ''' messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set

    End Property
End Class
End Namespace
