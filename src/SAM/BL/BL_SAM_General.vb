' Runs two separate validations on a record posted as framework XML, and each one returns a status
' array. Both methods parse the XML into the shared dsOM dataset and ColnEntVar collection. They
' read the browser language, add localized messages to StrErrMsg, and rebuild the outgoing XML
' from those same three fields. These are class fields, as is the returned StrLclRet, so
' concurrent calls on one instance would mix their data. Index 0 is "0" when a message was raised
' and "-1" when the flow may continue.
Imports WELNONO.DAL_SAM_General
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace SAM.BL
Public Class BL_SAM_General
    Dim dsOM As DataSet
    Dim DsRes As DataSet
    Dim ColnEntVar() As Collection
    Dim strLang As String = "en-US"
    Dim XMLSchema As String
    Dim StrErrMsg As String
    Dim strBusnDt As String
    Dim strOprBrID As String
    Dim strMnuID As String

    Dim StrRet(2) As String
    ''' <summary>
    ''' Returned by reference, so a later call on the same instance rewrites the array an earlier
    ''' caller received.
    ''' </summary>
    Dim StrLclRet(2) As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim objDAL As New DAL_SAM_General.DAL_SAM_General
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New WELNONO.clsDALBusnValidation
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    'Property for schema
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <returns>As String(), First Block StrLclRet(0) Check and into 0 Calling page redirect or -1 code flow</returns>
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()

        Try
            'dsom = DataSet(of Object and Method) created 
            StrLclRet(0) = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strMethod As String = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrID")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            ' Only the first row of SAM_tGeneral is checked; a missing table or row throws and the
            ' Catch rethrows it.
            Dim strCoCd As String = dsOM.Tables("SAM_tGeneral").Rows(0).Item("Code")
            Dim ObjDlcom As New DAL_SAMCommon
            Dim StrRet As String
            Dim varpos As Integer
            Dim strdyn_MsgParam As String
            Dim strdyn_ErrMsg As String


            ' This local StrRet hides the class-level array of the same name and holds the single
            ' status string from the existence check.
            StrRet = objDAL.FnIsCodeExists(strUnqID, strCoCd)
            ' When the existence check returns "0", V023 is raised with the caption of the Code
            ' field, and the status becomes "0".
            If (StrRet = "0") Then
                StrLclRet(0) = "0"
                strdyn_MsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tGeneral", "Code")
                strdyn_MsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strdyn_MsgParam, objTTDepr.FNReadResource("V023", strLang, "MSG"))
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strdyn_MsgParam)
                StrLclRet(1) = StrErrMsg

            Else
                StrLclRet(0) = "-1"

            End If
            ' Index 1 always ends as the rebuilt XML, carrying whatever messages StrErrMsg now
            ' holds.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function
    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try
            Dim varpos As Integer
            Dim dsGrid As DataSet
            Dim dsGridmsg As DataSet
            Dim strdyn_MsgParam As String
            Dim strdyn_ErrMsg As String
            Dim strTblNm As String
            Dim strMsgParam As String
            Dim strStrErrMsg As String
            Dim strMethod As String


            Dim DSTotxml As New DataSet
            Dim DSGridxml As New DataSet
            Dim DsRetXml As New DataSet
            StrLclRet(0) = "-1"

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strMethod = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' The total check runs only when GrdActDet_TotXml is non-empty; the fragment is
            ' wrapped in a NewDataSet root so it parses as a dataset.
            If dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdActDet_TotXml") <> "" Then
                DSTotxml = objTTDepr.FnXMLToDS("<NewDataSet>" & dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdActDet_TotXml") & "</NewDataSet>")
                ' The amounts are compared as Double after CDbl. So "1500" and "1500.00" match and
                ' add nothing, while "1500" against "1499.5" raises V024.
                If CDbl(dsOM.Tables("BRS_tBillsReceivDet").Rows(0).Item("InstrAmt")) <> CDbl(DSTotxml.Tables(0).Rows(0).Item("AMT")) Then
                    StrLclRet(0) = "0"
                    strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "BRS_tBillsReceivDet", "InstrAmt")
                    strMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strMsgParam, objTTDepr.FNReadResource("V024", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V024", "VALIDATION", strMsgParam)
                End If
            End If

            ' The grid XML always goes through a dataset round-trip and into the business
            ' validation, even if the total check failed, so both kinds of message can appear
            ' together.
            DSGridxml = objTTDepr.FnXMLToDS(dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdActDet_GrdXml"))
            StrRet = objDAL.Fn_SAM_sBusnsValdn(strUnqID, objTTDepr.FnDSToXML(DSGridxml))
            ' Here StrRet is the class-level array. Any first element other than "-1" means errors
            ' came back, with their rows as XML in element 1.
            If (StrRet(0) <> "-1") Then
                StrLclRet(0) = "0"
                strTblNm = "BRS_tBillsReceivDet"
                dsGridmsg = objTTDepr.FnXMLToDS(StrRet(1))
                ' Each returned row gives one message: the ERRORNO text with the CTRL caption from
                ' BRS_tBillsReceivDet, then a space and the row's VALUE.
                For varpos = 0 To dsGridmsg.Tables(0).Rows.Count - 1
                    strdyn_ErrMsg = objXMLMsg.FnGetMsg(dsGridmsg.Tables(0).Rows(varpos).Item("ERRORNO"), strLang, dsGridmsg.Tables(0).Rows(varpos).Item("CTRL"), strTblNm, ScrXmlCaption)
                    strdyn_ErrMsg = strdyn_ErrMsg + " " + dsGridmsg.Tables(0).Rows(varpos).Item("VALUE")
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsGridmsg.Tables(0).Rows(varpos).Item("ERRORNO"), "VALIDATION", strdyn_ErrMsg)
                Next
            End If
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function

End Class
End Namespace
