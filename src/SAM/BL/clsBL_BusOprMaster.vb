' Validates requests from the business-operation master screen and reports problems as localized
' VALIDATION messages. The XML checks parse the request into a collection array and a DataSet and
' read the envelope values (menu, user, log date, browser language, operation tag). They then run
' ClsCommon lookups and append messages to the shared field strerrmsg. Most checks return a
' three-slot array: slot 0 is "0" when a check failed and "-1" when all passed, and slot 1 is the
' request XML rebuilt by FuncSetXMLString with the gathered messages. Set ScrXmlSchema and
' ScrXmlCaption before calling the checks that read them.
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace SAM.BL
Public Class clsBL_BusOprMaster

    Dim objErr As ErrorHandler = New ErrorHandler
    Dim objDAL As New clsDAL_BusOprMaster
    Dim P_CnStr As String
    Private _ScrXmlSchema As String

    Dim P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objttdev As New TTDeveloper.StrManip
    Dim objTDll As New TTDeveloper.StrManip
    ''' <summary>
    ''' Message buffer for the whole instance: checks append to it with FuncAppendMessage and embed
    ''' it in the XML they return, so its content can depend on earlier calls on the same instance.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer

    Dim strMnuId As String
    ''' <summary>
    ''' Holds the evOprtnTag of the latest parsed request; FnChkExists branches on it as "N", "M" or
    ''' "V".
    ''' </summary>
    Dim mode As String
    Dim strlang As String
    Dim strgridid As String
    Dim dsxml As DataSet
    Dim strid As String
    Dim intA As Integer
    Dim objdalcom As New ClsCommon
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private _ScrXmlCaption As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    ''' <summary>
    ''' Checks the operation id in the first row of the first table against what the operation tag
    ''' expects: M or V needs the lookup to succeed, while N rejects the lookup result "-1". Parsing
    ''' uses ScrXmlSchema, and captions come from ScrXmlCaption.
    ''' </summary>
    Public Function FnChkExists(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim arr() As Collection
        Dim ds As DataSet
        Dim intapp As Integer
        Dim strapplvl As String
        Dim strarr() As String
        Dim stroprid As String
        Dim arrpar() As String
        Dim strapriorid As String

        Try
            ds = New DataSet()
            ReDim arrpar(2)
            ReDim strarr(2)

            objxml.FuncGetXMLString(strxml, arr, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(arr, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arr, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arr, "evOprtnTag")
            ' Throws if the parsed DataSet has no table or the table has no row.
            stroprid = ds.Tables(0).Rows(0)("OprtnId")
            StrtblNm = "SAM_tBusnsOprtnMst"
            StrFldNm = "OprtnId"
            ' The lookup result replaces the three-slot array made by ReDim; only slot 0 is
            ' inspected.
            arrpar = objdalcom.Fn_sChkValidOperationId(struniqueid, stroprid)
            ' Modify or view needs an operation id the lookup accepts: a "0" result adds message
            ' V002, filled with the OprtnId caption.
            If (mode = "M" Or mode = "V") Then
                If (arrpar(0) = "0") Then

                    StrMsgParam = objxml.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objxml.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    arrpar(1) = strerrmsg
                    arrpar(0) = "0"
                End If
            ElseIf (mode = "N") Then
                ' For a new record, a "-1" lookup result adds V023 and returns "0" at once,
                ' skipping the final branch below.
                If (arrpar(0) = "-1") Then
                    StrMsgParam = objxml.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V023", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", objxml.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    arrpar(1) = strerrmsg
                    arrpar(0) = "0"
                    strarr(0) = "0"
                    strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
                    Return strarr
                End If
            End If
            ' Worked cases: mode "M" with lookup "0" returns "0"; mode "N" with lookup "0" falls
            ' to the Else branch and returns "-1"; any other mode with lookup "0" also returns
            ' "0".
            If arrpar(0) = "0" And mode <> "N" Then
                strarr(0) = "0"
                strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
                Return strarr
            Else
                strarr(0) = "-1"
                ' Clears the caption and message work fields so the next call on this instance
                ' does not see them.
                StrtblNm = ""
                StrFldNm = ""
                StrMsgParam = ""
                strerrmsg1 = ""
                stroprid = ""
                strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
                Return strarr
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks that the product id on the operation is valid. A lookup result of "0" adds V002 with
    ''' the PrdID caption and gives slot 0 "0"; any other result gives "-1". Slot 1 always holds the
    ''' rebuilt XML.
    ''' </summary>
    Public Function FnChkvalidproduct(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim arr() As Collection
        Dim ds As DataSet
        Dim intapp As Integer
        Dim strapplvl As String
        Dim strarr() As String
        Dim strprdid As String
        Dim arrpar() As String
        Dim strapriorid As String


        Try
            ds = New DataSet()
            ReDim strarr(2)
            ReDim arrpar(2)

            objxml.FuncGetXMLString(strxml, arr, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(arr, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arr, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arr, "evOprtnTag")
            ' Looks the table up by name, so the parsed request must contain a table called
            ' SAM_tBusnsOprtnMst with at least one row.
            strprdid = ds.Tables("SAM_tBusnsOprtnMst").Rows(0)("PrdID")
            StrtblNm = "SAM_tBusnsOprtnMst"
            StrFldNm = "PrdID"
            arrpar = objdalcom.Fn_sChkvalidBOProduct(struniqueid, strprdid)
            If arrpar(0) = "0" Then
                StrMsgParam = objxml.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objxml.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                arrpar(1) = strerrmsg
                arrpar(0) = "0"
            End If
            If arrpar(0) = "0" Then

                strarr(0) = "0"
            Else
                strarr(0) = "-1"
            End If
            strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
            Return strarr

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills a "|"-separated message with captions in turn. Example: caption "X" and message "a|b"
    ''' give "a Xb". There is no space before the last message part.
    ''' </summary>
    Public Shared Function FnAssgnMsgParam(ByVal StrCaption As String, ByVal StrMsg As String) As String
        Try

            Dim strViewList As String
            ' The four-letter prefix plus the space are removed again by the Mid and Trim below,
            ' so they never reach the result.
            StrMsg = "TEST " & StrMsg
            Dim StrMsgsplit() As String = StrMsg.Split("|")
            Dim StrFldNm() As String = StrCaption.Split("|")
            Dim intCnt As Integer
            For intCnt = 0 To StrFldNm.Length - 1
                If strViewList = "" Then
                    strViewList = StrMsgsplit(intCnt) & " " & StrFldNm(intCnt)
                Else
                    strViewList = strViewList & " " & StrMsgsplit(intCnt) & " " & StrFldNm(intCnt)
                End If
            Next
            ' After the loop intCnt equals the number of captions, so the message needs one more
            ' "|" part than the caption has, or this index throws.
            strViewList = strViewList & StrMsgsplit(intCnt)
            ' Mid starts at the fifth character, which drops "TEST" and keeps the space; Trim
            ' removes that space.
            strViewList = Mid(strViewList, 5, Len(strViewList) - 4).Trim
            Return strViewList
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs every detail check and keeps going after failures, so several messages can build up.
    ''' The checks are the operation id (only in mode MC), the operation type, each GL head and
    ''' option type in OperationDetails, and each settlement id in SettlementDetails. Parsing uses
    ''' no schema.
    ''' </summary>
    Public Function FnChkValidDet(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim arr() As Collection
        Dim ds As DataSet
        Dim strmode As String
        Dim intop As Integer
        Dim strarr() As String

        Dim _msg As String

        Dim arrPar() As String
        Dim strscreen As String
        Dim straction As String
        Dim strid As String
        Try
            ds = New DataSet()
            ReDim arrPar(2)
            ReDim strarr(2)
            objxml.FuncGetXMLString(strxml, arr, ds, strerrmsg, "")
            strlang = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrBrwLang")
            strmode = objWELNONOGEN.FnRtnEntColValue(arr, "evOprtnTag")

            ' In MC mode the operation id must pass Fn_sChkValidOperationId, or message V012 is
            ' added.
            If strmode = "MC" Then
                strid = ds.Tables(0).Rows(0)("OprtnId")
                arrPar = objdalcom.Fn_sChkValidOperationId(struniqueid, strid)
                If arrPar(0) = "0" Then
                    _msg = objttdev.FNReadResource("V012", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", _msg, "")
                    strarr(1) = strerrmsg
                    strarr(0) = "0"

                End If
            End If
            strid = ""
            ' The operation type always comes from row 0 of the first table, whatever the mode.
            strid = ds.Tables(0).Rows(0)("OprtnTypeID")
            arrPar = objdalcom.Fn_sChkValidOperationType(struniqueid, strid)
            If arrPar(0) = "0" Then
                _msg = objttdev.FNReadResource("V008", strlang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", _msg, "")
                strarr(1) = strerrmsg
                strarr(0) = "0"
            End If
            strid = ""
            ' OperationDetails in row 0 of the second table is itself an XML grid; each of its
            ' rows is checked for GLHeadId.
            strid = ds.Tables(1).Rows(0)("OperationDetails")
            dsxml = objTDll.FnXMLToDS(strid, "")
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                strgridid = dsxml.Tables(0).Rows(intA)("GLHeadId")
                arrPar = objdalcom.Fn_sChkValidGLHead(struniqueid, strgridid)
                If arrPar(0) = "0" Then
                    _msg = objttdev.FNReadResource("V009", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", _msg, "")
                    strarr(1) = strerrmsg
                    strarr(0) = "0"
                End If
            Next
            strid = ""
            ' The same OperationDetails XML is parsed again so its rows can be checked for
            ' OptnTypeId.
            strid = ds.Tables(1).Rows(0)("OperationDetails")
            dsxml = objTDll.FnXMLToDS(strid, "")
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                strgridid = dsxml.Tables(0).Rows(intA)("OptnTypeId")
                arrPar = objdalcom.Fn_sChkValidOptnTy(struniqueid, strgridid)
                If arrPar(0) = "0" Then
                    _msg = objttdev.FNReadResource("V010", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V010", "VALIDATION", _msg, "")
                    strarr(1) = strerrmsg
                    strarr(0) = "0"
                End If
            Next
            strid = ""
            ' SettlementDetails is a separate XML grid whose rows must carry SetlmntId.
            strid = ds.Tables(1).Rows(0)("SettlementDetails")
            dsxml = objTDll.FnXMLToDS(strid, "")
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                strgridid = dsxml.Tables(0).Rows(intA)("SetlmntId")
                arrPar = objdalcom.Fn_sChkValidSetlmntId(struniqueid, strgridid)
                If arrPar(0) = "0" Then
                    _msg = objttdev.FNReadResource("V011", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", _msg, "")
                    strarr(1) = strerrmsg
                    strarr(0) = "0"
                End If
            Next
            ' strarr(0) starts as Nothing, so it only equals "0" if some check set it; otherwise
            ' it becomes "-1".
            If strarr(0) = "0" Then
                strarr(0) = "0"
            Else
                strarr(0) = "-1"
            End If
            ' Overwrites the message text stored in slot 1 by the checks; the messages are still
            ' carried inside the rebuilt XML.
            strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
            Return strarr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Combines the operation-id check (V012) with the product check (V002 with the PrdID caption).
    ''' It returns "0" if either fails, and parses without a schema.
    ''' </summary>
    Public Function FnOprIdchk(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim arr() As Collection
        Dim ds As DataSet
        Dim intapp As Integer
        Dim strapplvl As String
        Dim strarr() As String
        Dim stroprid As String
        Dim arrpar() As String
        Dim strapriorid As String

        Try
            ds = New DataSet()
            ReDim arrpar(2)
            ReDim strarr(2)

            objxml.FuncGetXMLString(strxml, arr, ds, strerrmsg, "")
            strscreen = objWELNONOGEN.FnRtnEntColValue(arr, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arr, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(arr, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arr, "evOprtnTag")
            stroprid = ds.Tables(0).Rows(0)("OprtnId")

            arrpar = objdalcom.Fn_sChkValidOperationId(struniqueid, stroprid)


            If arrpar(0) = "0" Then

                ' V012 is added as read from the resource, with no caption inserted.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"), "")
                strarr(1) = strerrmsg
                strarr(0) = "0"
            End If
            stroprid = ""
            stroprid = ds.Tables("SAM_tBusnsOprtnMst").Rows(0)("PrdID")
            StrtblNm = "SAM_tBusnsOprtnMst"
            StrFldNm = "PrdID"
            ' This reassigns arrpar, so the operation-id result survives only in strarr(0); the
            ' combined test below reads both.
            arrpar = objdalcom.Fn_sChkvalidBOProduct(struniqueid, stroprid)
            If arrpar(0) = "0" Then
                StrMsgParam = objxml.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objxml.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                arrpar(1) = strerrmsg
                arrpar(0) = "0"
            End If


            ' Example: operation id fails and product passes, so strarr(0) is "0" and the result
            ' is "0"; both pass and the result is "-1".
            If arrpar(0) = "0" Or strarr(0) = "0" Then
                strarr(0) = "0"
            Else
                strarr(0) = "-1"
            End If
            strarr(1) = objxml.FuncSetXMLString(arr, ds, strerrmsg)
            Return strarr
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' DetailXML is parsed, so XML that cannot be parsed throws. Otherwise slot 0 is always "-1"
    ''' and slot 1 stays Nothing.
    ''' </summary>
    Public Function FnGridvalidation(ByVal UniqueId As String, ByVal DetailXML As String) As String()
        Dim strarr(2) As String
        Dim dsdetail As DataSet
        Dim objmanip As New TTDeveloper.StrManip
        Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
        dsdetail = New DataSet()
        Dim intcount As Integer
        strarr(0) = "-1"
        Try
            dsdetail = objmanip.FnXMLToDS(DetailXML, "")
            strarr(0) = "-1"
            Return strarr
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Schema passed to FuncGetXMLString by FnChkExists and FnChkvalidproduct; the other checks
    ''' pass an empty schema.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return Me._ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Caption source for FnReadCaption, which supplies the field names put into V002 and V023
    ''' messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return Me._ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
