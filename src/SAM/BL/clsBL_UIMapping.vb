' Validates business-operation UI mapping screens through lookups on DAL.ClsCommon. FnChkValidDet
' checks the operation, option and settlement ids of each grid row, and FnKeyvaldtn checks the
' screen id of the header row. Each unpacks the screen XML, appends a localized message with the
' field's caption for every failed lookup, and repacks the XML with FuncSetXMLString. Both return
' a three-element array with "0" in element 0 when a message was added, "-1" otherwise, and the
' repacked XML in element 1.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.SAM.DAL.ClsCommon
Namespace SAM.BL
Public Class clsBL_UIMapping

    'Object for Error Handler
    Private objErr As New ErrorHandler
    'Objects for Data Layer and Business Layers
    Private objDAL As New DAL.clsDAL_UIMapping
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    'Object for Common Components
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objxml As New clsXMLMessage
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objttdev As New TTDeveloper.StrManip, objTDll As New TTDeveloper.StrManip
    Private strerrmsg, strscreen, strcrtdby, strcrtddt As String, intResult As Integer
    ''' <summary>
    ''' Context values, language, message buffer, working dataset and loop counter are instance
    ''' fields, so they remain set on the object between calls.
    ''' </summary>
    Private struniqueid, strMnuId, mode, strlang, strgridid As String, dsxml As DataSet, strid As String
    Private intA As Integer
    Private objdalcom As New DAL.ClsCommon
    Private _ScrXmlCaption As String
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
    ''' Setup is delegated to the data-layer object, and any exception is rethrown to the caller.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            'Call FuncInitComp of DAL
            objDAL.FuncInitComp()


        Catch
            'Bubble the exception to Intefrace Layer
            Throw
        Finally
        End Try
    End Function
    Public Function FnChkValidDet(strxml As String, struniqueid As String) As String()
        Try
            Dim vcolcnxml As Collection(), dsxmlscr As New DataSet, strmsg(2) As String, strmsgtext As String, stritemcaption, stritemmsg As String, strmsg1(2) As String
            Dim strmode As String
            ' The screen XML is unpacked with an empty schema string rather than ScrXmlSchema.
            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxmlscr, strerrmsg, "")


            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")
            strmode = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evOprtnTag")

            Dim strgridxml As String


            ' The grid XML is taken from the first column of the first row of the second table, so
            ' the screen data must yield at least two tables.
            strgridxml = dsxmlscr.Tables(1).Rows(0).Item(0)

            dsxml = objTDll.FnXMLToDS(strgridxml, "")
            '''''''''''''''''OprtnId Master Table'''''''''''''''''''''
            Dim stritemnew As String = "SAM_tBusnsOprtnMst", itmfield = "OprtnId"
            ' There are three passes over the same grid rows, one per id column, and each pass
            ' sets its own caption table and field. Every failing row adds its own V025 message,
            ' so two rows with an unknown OprtnId give two messages.
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                ' Each grid row must carry OprtnId, OptnID and SetlmntId columns, since a missing
                ' column makes the indexer throw.
                strgridid = dsxml.Tables(0).Rows(intA).Item("OprtnId")
                strmsg1 = objdalcom.Fn_sChkValidOperationId(struniqueid, strgridid)
                If strmsg1(0) = "0" Then
                    stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, stritemnew, itmfield)

                    strmsgtext = objttdev.FNReadResource("V025", strlang, "MSG")
                    stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", stritemmsg, "")
                    strmsg1(1) = strerrmsg
                    strmsg(0) = "0"
                End If
            Next
            '''''''''''''''''''''''''''''''''OptnID'''''''''''''''''''''''''''''''
            stritemnew = ""
            itmfield = ""
            stritemcaption = ""
            strmsgtext = ""

            ' The caption source is switched here so the next pass's messages name OptnID from
            ' SAM_tBusnsOprtnDetls.
            stritemnew = "SAM_tBusnsOprtnDetls"
            itmfield = "OptnID"

            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                strgridid = dsxml.Tables(0).Rows(intA).Item("OptnID")
                strmsg1 = objdalcom.Fn_sChkValidOptn(struniqueid, strgridid)
                If strmsg1(0) = "0" Then
                    stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, stritemnew, itmfield)

                    strmsgtext = objttdev.FNReadResource("V025", strlang, "MSG")
                    stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", stritemmsg, "")
                    strmsg1(1) = strerrmsg
                    strmsg(0) = "0"
                End If
            Next
            '''''''''''''''''SetlmntId''''''''''''
            stritemnew = ""
            itmfield = ""
            stritemcaption = ""
            strmsgtext = ""
            ' The caption source is switched here so the last pass's messages name SetlmntId from
            ' SAM_tBusnsSetlmntOptns.
            stritemnew = "SAM_tBusnsSetlmntOptns"
            itmfield = "SetlmntId"
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                strgridid = dsxml.Tables(0).Rows(intA).Item("SetlmntId")
                strmsg1 = objdalcom.Fn_sChkValidSetlmntId(struniqueid, strgridid)
                If strmsg1(0) = "0" Then
                    stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, stritemnew, itmfield)

                    strmsgtext = objttdev.FNReadResource("V025", strlang, "MSG")

                    stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", stritemmsg, "")
                    strmsg1(1) = strerrmsg
                    strmsg(0) = "0"
                End If
            Next

            stritemnew = ""
            itmfield = ""
            stritemcaption = ""
            strmsgtext = ""

            ' strmsg(0) is set only on a failed lookup; otherwise it stays Nothing, which compares
            ' unequal to "0" and yields "-1".
            If strmsg(0) = "0" Then
                strmsg(0) = "0"
            Else
                strmsg(0) = "-1"
            End If
            strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxmlscr, strerrmsg)

            Return strmsg

        Catch
            Throw
        End Try
    End Function
    ''' <param name="strxml">	strxml - XML String that holds Screen data as string </param>
    ''' <returns>strData() - String Array contains Error Information or 
    ''' Casting Information</returns>
    Public Function FnKeyvaldtn(struniqueid As String, strxml As String) As String()
        ' CREATING DATASET 

        Try
            ' Reads the menu, user, log date, language and operation tag from the context
            ' collection into fields. It then validates the ScrId in the first row of the
            ' SAM_tBusnsOprtnUIMapng table.
            Dim vcolcnxml As Collection(), dsxml As New DataSet, strmsg(2) As String, strmsgtext As String, stritemcaption As String, strmsg1(2) As String
            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxml, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evOprtnTag")
            Dim strscrid As String, stritem As String, itmfield As String
            strscrid = dsxml.Tables("SAM_tBusnsOprtnUIMapng").Rows(0).Item("ScrId")
            stritem = "SAM_tBusnsOprtnUIMapng"
            itmfield = "ScrId"
            ' strmsg receives the data-layer result directly, and a "0" in its element 0 appends
            ' V002 with the ScrId caption. The returned status and XML are built in strmsg1
            ' instead.
            strmsg = objdalcom.Fn_sChkValidScrId(struniqueid, strscrid)


            If strmsg(0) = "0" Then
                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, stritem, itmfield)

                strmsgtext = objTDll.FNReadResource("V002", strlang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objxml.FnAssgnMsgParam(stritemcaption, strmsgtext), "")
                strmsg(1) = strerrmsg
                strmsg1(0) = "0"
            End If

            ' The status follows the lookup result: "0" when the screen id check returned "0", and
            ' "-1" for anything else.
            If strmsg(0) = "0" Then
                strmsg1(0) = "0"
            Else
                strmsg1(0) = "-1"
            End If

            strmsg1(1) = objxml.FuncSetXMLString(vcolcnxml, dsxml, strerrmsg)
            Return strmsg1

        Catch
            Throw
        End Try
    End Function
End Class
End Namespace
