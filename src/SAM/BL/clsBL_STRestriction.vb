' Validates screen data for menu time restrictions before it is saved. Each public validator
' unpacks the incoming screen XML with FuncGetXMLString and reads the browser language from the
' context collection. It then runs its checks, appends localized validation messages to strerrmsg,
' and repacks everything with FuncSetXMLString. The time checks work on a grid XML string inside
' the screen data, whose rows hold seven start/end pairs in columns 0 to 13. The menu checks ask
' clsDAL_STRestriction whether the menu id is valid or already used. Every validator returns a
' three-element array whose element 0 is "0" when at least one message was added and "-1"
' otherwise, with the repacked XML in element 1.
Imports System.Xml
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage


Namespace SAM.BL
Public Class clsBL_STRestriction
    'Screen Captions holding member variable
    Private _ScrXmlCaption As String
    'Screen Schema writing variables
    Private _ScrXmlSchema As String
    'Object for Error Handler
    Private objErr As New ErrorHandler
    'Objects for Data Layer and Business Layers
    Private objDAL As New clsDAL_STRestriction
    'Object for Common Components
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    'Object for IIF
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    'Object for Common Frame Work Components
    Private objttdev As New TTDeveloper.StrManip
    Private objtdll As New TTDeveloper.StrManip
    'Object for XML Messaging Components
    Private objxml As New clsXMLMessage
    Private P_CnStr As String
    ''' <summary>
    ''' Language, message buffer, working dataset and loop counter are instance fields, so values
    ''' from one call stay visible to the next call on the same object.
    ''' </summary>
    Private strlang As String, strerrmsg As String, P_strType As String, strscreenxml As String
    Private intA As Integer, dsxml As DataSet

    ''' <summary>
    ''' Function to FuncInitComp
    ''' </summary>
    ''' <returns>Nothing</returns>
    ''' <remarks>no parameters</remarks>
    Public Function FuncInitComp()
        Try

            ' Setup is delegated to the data-layer object; any exception is rethrown unchanged to
            ' the caller.
            objDAL.FuncInitComp()

        Catch
            'Bubble the exception to Intefrace Layer
            Throw
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Both arguments go straight to the data-layer select, and its string result is returned
    ''' unchanged.
    ''' </summary>
    Public Function FuncSelectDetails(UniqueId As String, GridData As String) As String
        Try
            Return objDAL.FuncSAM_sSelSTRest(UniqueId, GridData)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks that no start time in a grid row is later than its paired end time. Element 0 is "0"
    ''' with P016 appended when any pair is reversed, else "-1"; element 1 always holds the repacked
    ''' screen XML.
    ''' </summary>
    Public Function FnChkValidTime(strxml As String) As String()
        Try

            Dim vcolcnxml As Collection(), dsxmlscr As New DataSet, strmsg() As String = New String(2) {}
            Dim chkflg As String, strfrmt1 As String, strfrmt2 As String, strmsg1() As String = New String(2) {}, dtime1, dtime2 As Date

            'Read XML
            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxmlscr, strerrmsg, _ScrXmlSchema)

            'Read Language Code
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")

            Dim stritem As String, stritem1 As String

            ' The grid arrives as an XML string in the Address_GrdXml column of the first row of
            ' the second table, so the screen XML must yield at least two tables or indexing
            ' throws.
            stritem = dsxmlscr.Tables(1).Rows(0).Item("Address_GrdXml")
            dsxml = objtdll.FnXMLToDS(stritem, "")

            'XML Data insert in XML Format Convert xml elementtype

            stritem1 = objtdll.FnXMLInEltFrmt(dsxml)

            ' The parsed grid is rewritten by FnXMLInEltFrmt and parsed a second time; the check
            ' below reads only this second dataset.
            dsxml = objtdll.FnXMLToDS(stritem1, "")
            ' chkflg becomes "Y" once any row fails and is never reset within the call.
            chkflg = "N"
            ' If the grid has no ITEMDET rows, nothing is checked and no message is added.
            For intA = 0 To If(dsxml.Tables.Contains("ITEMDET"), dsxml.Tables("ITEMDET").Rows.Count, 0) - 1
                ' Columns are read in pairs (0,1), (2,3) through (12,13), which is seven start/end
                ' pairs per row. Each ITEMDET row therefore needs at least 14 columns holding text
                ' CDate can parse, otherwise CDate or the indexer throws.
                For intB = 0 To 12 Step 2
                    strfrmt1 = dsxml.Tables("ITEMDET").Rows(intA).Item(intB)
                    dtime1 = CDate(strfrmt1)
                    strfrmt2 = dsxml.Tables("ITEMDET").Rows(intA).Item(intB + 1)
                    dtime2 = CDate(strfrmt2)
                    ' The comparison is strict, so an equal start and end pass. For example, 10:00
                    ' in column 0 and 09:00 in column 1 flags the row. Exit For ends only this
                    ' row's pair loop, and later rows are still scanned.
                    If dtime1 > dtime2 Then
                        chkflg = "Y"
                        Exit For
                    End If
                Next
            Next
            ' P016 is appended once, however many rows fail.
            If chkflg = "Y" Then
                strmsg1(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P016", "VALIDATION", objttdev.FNReadResource("P016", strlang, "MSG"), "")
                strmsg(1) = strerrmsg
                strmsg(0) = "0"
            End If
            ' strmsg1(0) is set only when a failure was found, so this maps a failure to "0" and a
            ' clean grid to "-1".
            If strmsg1(0) = "0" Then
                strmsg(0) = "0"
            Else
                strmsg(0) = "-1"
            End If
            ' Element 1 is replaced with the repacked screen XML, which carries the accumulated
            ' messages.
            strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxmlscr, strerrmsg)
            Return strmsg

        Catch
            Throw
        End Try
    End Function
    '''-----------------------------------------------------------------------------------------
    '''    Function Purpose           :   To Validate the Time between the grid
    '''-----------------------------------------------------------------------------------------
    Public Function FnChkTimeExist(strxml As String) As String()
        ' The checks run in order. A grid that yields no table returns at once with V017.
        ' Otherwise, overlapping periods between any two rows add V026, and a reversed pair within
        ' a row adds P016; both messages can be reported together.
        Try
            Dim vcolcnxml As Collection(), dsxmlscr As New DataSet, strmsg() As String = New String(2) {}, strmsg1() As String = New String(2) {}, chkflg1 As String
            Dim dtime1, dtime2, dtime3, dtime4 As Date, chkflg As String
            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxmlscr, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")
            Dim stritem As String, stritem1 As String, stritem2 As String, stritem3 As String, stritem4 As String
            stritem = dsxmlscr.Tables(1).Rows(0).Item("Address_GrdXml")
            chkflg = "N"
            dsxml = objtdll.FnXMLToDS(stritem, "")
            'XML Data insert in XML Format Convert xml elementtype
            stritem4 = objtdll.FnXMLInEltFrmt(dsxml)
            dsxml = objtdll.FnXMLToDS(stritem4, "")
            ' When the reparsed grid yields no table, the method reports V017 and returns here
            ' without running the time checks.
            If dsxml.Tables.Count < 1 Then
                strmsg1(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                strmsg(1) = strerrmsg
                strmsg(0) = "0"
                If strmsg1(0) = "0" Then
                    strmsg(0) = "0"
                Else
                    strmsg(0) = "-1"
                End If
                strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxmlscr, strerrmsg)
                Return strmsg
            End If
            ' intA runs over every row but the last and intB+1 over each later row, so every pair
            ' of distinct rows is compared once. With three rows, the pairs are (0,1), (0,2) and
            ' (1,2).
            If dsxml.Tables(0).Rows.Count > 1 Then
                For intA = 0 To (dsxml.Tables(0).Rows.Count - 2)
                    For intB = intA To (dsxml.Tables(0).Rows.Count - 2)
                        ' Each of the seven column pairs is compared with the same column pair of
                        ' the other row. A clash in any pair sets the flag, and the loops keep
                        ' running to the end.
                        For intC = 0 To 12 Step 2
                            stritem1 = dsxml.Tables(0).Rows(intA).Item(intC)
                            dtime1 = CDate(stritem1)

                            stritem3 = dsxml.Tables(0).Rows(intA).Item(intC + 1)
                            dtime2 = CDate(stritem3)

                            stritem = dsxml.Tables(0).Rows(intB + 1).Item(intC)
                            dtime3 = CDate(stritem)
                            stritem2 = dsxml.Tables(0).Rows(intB + 1).Item(intC + 1)

                            dtime4 = CDate(stritem2)
                            ' Flags when each period starts before the other ends, so equal or
                            ' enclosing periods clash. Periods that only touch, such as
                            ' 09:00–10:00 and 10:00–11:00, are accepted.
                            If dtime1 < dtime4 And dtime3 < dtime2 Then
                                chkflg = "Y"
                            End If
                        Next
                    Next
                Next
            End If
            ' V026 is appended once, however many pairs clash.
            If chkflg = "Y" Then
                strmsg1(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V026", "VALIDATION", objttdev.FNReadResource("V026", strlang, "MSG"), "")
                strmsg(1) = strerrmsg
                strmsg(0) = "0"
            End If
            ' This is the same within-row check as in FnChkValidTime, but on the first table
            ' rather than one named ITEMDET. It uses its own flag, so V026 and P016 are reported
            ' independently.
            chkflg1 = "N"
            For intA = 0 To dsxml.Tables(0).Rows.Count - 1
                For intB = 0 To 12 Step 2
                    stritem1 = dsxml.Tables(0).Rows(intA).Item(intB)
                    dtime1 = CDate(stritem1)
                    stritem = dsxml.Tables(0).Rows(intA).Item(intB + 1)
                    dtime2 = CDate(stritem)
                    If dtime1 > dtime2 Then
                        chkflg1 = "Y"
                        Exit For
                    End If
                Next
            Next
            If chkflg1 = "Y" Then
                strmsg1(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P016", "VALIDATION", objttdev.FNReadResource("P016", strlang, "MSG"), "")
                strmsg(1) = strerrmsg
                strmsg(0) = "0"
            End If
            ' strmsg1(0) is "0" if either check failed, giving status "0"; a grid passing both
            ' checks gives "-1".
            If strmsg1(0) = "0" Then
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
    '''-----------------------------------------------------------------------------------------
    '''    Function Purpose           :   To Validate the menu id
    '''-----------------------------------------------------------------------------------------
    Public Function FnChkValidMenuBL(strxml As String, struniqueid As String) As String()
        ' CREATING DATASET 
        Try
            ' Validates the Menu_Id from the first row of the first screen table with two
            ' independent data-layer checks. A "0" from Fn_sIsValidMenuID appends V002, and a "0"
            ' from Fn_sMenuIDExists appends V084.
            Dim vcolcnxml As Collection(), dsxml As New DataSet, strmsg(2) As String, strmsg1(2) As String
            Dim strmsgtext, stritemcaption, stritemmsg As String
            Dim strMnuId As String
            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxml, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")
            strMnuId = dsxml.Tables(0).Rows(0).Item("Menu_Id")
            ' The table and field names are used only to look up the Menu_Id caption in
            ' ScrXmlCaption, which FnAssgnMsgParam inserts into the resource text.
            Dim strtblnm As String = "SAM_tScrTimeRstrct_h", itmfield = "Menu_Id"
            strmsg1 = objDAL.Fn_sIsValidMenuID(struniqueid, strMnuId)
            If strmsg1(0) = "0" Then
                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, strtblnm, itmfield)
                strmsgtext = objttdev.FNReadResource("V002", strlang, "MSG")
                stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", stritemmsg, "")
                strmsg1(1) = strerrmsg
                strmsg(0) = "0"
            End If
            ' strmsg1 is overwritten by the second check's result, so the two checks do not affect
            ' each other; only strmsg(0) records whether any message was added.
            strmsg1 = objDAL.Fn_sMenuIDExists(struniqueid, strMnuId)
            If strmsg1(0) = "0" Then

                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, strtblnm, itmfield)
                strmsgtext = objttdev.FNReadResource("V084", strlang, "MSG")
                stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V084", "VALIDATION", stritemmsg, "")
                strmsg1(1) = strerrmsg
                strmsg(0) = "0"
            End If
            ' strmsg(0) stays Nothing unless a message was added. Nothing compares unequal to "0",
            ' so a clean run returns "-1".
            If strmsg(0) = "0" Then
                strmsg(0) = "0"
            Else
                strmsg(0) = "-1"
            End If
            strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxml, strerrmsg)

            Return strmsg
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Combines two data-layer results on the Menu_Id. mnutype becomes "M" when Fn_sIsValidMenuID
    ''' returns "0", and strmenutag becomes "S" when Fn_sChkMenuIDExists returns "0".
    ''' </summary>
    Public Function FnChkValidMenuBLM(strxml As String, struniqueid As String) As String()
        ' CREATING DATASET 
        Try
            Dim vcolcnxml As Collection(), dsxml As New DataSet, strmsg(2) As String, strmsgtext, strmsg1(2) As String, strmsg2(2) As String
            Dim stritemcaption, stritemmsg As String
            Dim strmenutag As String, mnutype As String, strMnuId As String

            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxml, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")
            Dim strtblnm As String = "SAM_tScrTimeRstrct_h", itmfield = "Menu_Id"
            strMnuId = dsxml.Tables(0).Rows(0).Item("Menu_Id")
            strmsg1 = objDAL.Fn_sIsValidMenuID(struniqueid, strMnuId)
            If strmsg1(0) = "0" Then
                mnutype = "M"
            End If
            strmsg2 = objDAL.Fn_sChkMenuIDExists(struniqueid, strMnuId)
            If strmsg2(0) = "0" Then
                strmenutag = "S"
            End If
            ' Both flags set gives V002, and strmenutag alone gives V025. With strmenutag unset,
            ' no message is added whatever mnutype holds, since unset flags stay Nothing and
            ' compare unequal to "S" and "M".
            If strmenutag = "S" And mnutype = "M" Then
                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, strtblnm, itmfield)
                strmsgtext = objttdev.FNReadResource("V002", strlang, "MSG")
                stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", stritemmsg, "")
                strmsg1(1) = strerrmsg
                strmsg(0) = "0"

            ElseIf strmenutag = "S" Then
                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, strtblnm, itmfield)
                strmsgtext = objttdev.FNReadResource("V025", strlang, "MSG")
                stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", stritemmsg, "")
                strmsg1(1) = strerrmsg
                strmsg(0) = "0"
            End If
            If strmsg(0) = "0" Then
                strmsg(0) = "0"
            Else
                strmsg(0) = "-1"
            End If
            strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxml, strerrmsg)

            Return strmsg
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks a menu id passed by the caller instead of one read from the screen XML. The XML is
    ''' still unpacked to get the language and to build the repacked result.
    ''' </summary>
    Public Function FnChkMnuIDExists(Menu_Id As String, strxml As String, struniqueid As String) As String()
        ' CREATING DATASET 
        Try
            Dim vcolcnxml As Collection(), dsxml As New DataSet, strmsg(2) As String, strmsgtext, strmsg2(2) As String
            Dim stritemcaption, stritemmsg As String
            Dim strMnuId As String

            objxml.FuncGetXMLString(strxml, vcolcnxml, dsxml, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(vcolcnxml, "evUsrBrwLang")

            strMnuId = Menu_Id

            Dim strtblnm As String = "SAM_tScrTimeRstrct_h", itmfield = "Menu_Id"
            strmsg2 = objDAL.Fn_sMenuIDExists(struniqueid, strMnuId)

            ' A "0" from Fn_sMenuIDExists appends V023, with the Menu_Id caption inserted into the
            ' message.
            If strmsg2(0) = "0" Then

                stritemcaption = objxml.FnReadCaption(_ScrXmlCaption, strtblnm, itmfield)
                strmsgtext = objttdev.FNReadResource("V023", strlang, "MSG")
                stritemmsg = objxml.FnAssgnMsgParam(stritemcaption, strmsgtext)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", stritemmsg, "")
                strmsg2(1) = strerrmsg
                strmsg(0) = "0"
            End If

            ' The status comes straight from the data-layer result: "0" when V023 was added, "-1"
            ' otherwise.
            If strmsg2(0) = "0" Then
                strmsg(0) = "0"
            Else
                strmsg(0) = "-1"
            End If
            strmsg(1) = objxml.FuncSetXMLString(vcolcnxml, dsxml, strerrmsg)

            Return strmsg

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This schema string is handed to FuncGetXMLString by every validator in this class, so it
    ''' should be set before any validation call.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' The caption XML is searched by FnReadCaption to name the Menu_Id field inside menu
    ''' validation messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
