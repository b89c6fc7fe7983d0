' Validates report-generation screen input one rule at a time. Each check asks the data-access
' object a yes/no question about an id or code and turns the answer into a string array. Element 0
' is the status, "-1" or "0". Element 1 is the caller's error text with a validation entry
' appended when one is produced, and element 2 is never set. Each entry is built the same way: a
' field label is read from the caption XML in _ScrXmlCaption, a resource message is read for the
' language code, and the two are merged. The caption XML is read by every message build, so it is
' expected to be set through ScrXmlCaption before any check runs.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Xml

Namespace SAM.BL
Public Class BL_ReportGeneration_Add
    ''' <summary>
    ''' A single data-access instance shared by every check in this class; each check makes one call
    ''' on it and branches on the Boolean it returns.
    ''' </summary>
    Private ObjDAL As New WELNONO.SAM.DAL.clsDAL_ReportGeneration_Add

    ''' <summary>
    ''' Caption XML from which each check looks up the label of the field it reports on, keyed by a
    ''' component name and a field name.
    ''' </summary>
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String

    ''' <summary>
    ''' Asks IsRptCode about the routine and report codes. Whichever way it answers, a message for
    ''' the RoutineRptCode field is appended, so callers must branch on Ret(0), not on whether
    ''' Ret(1) holds text. The function has no Public keyword, but members of a class default to
    ''' Public, so callers outside can still reach it.
    ''' </summary>
    Function FnChkOperationRptCode(ByVal UniqueId As String, ByVal RoutineRptCode As String, ByVal RptCode As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        ' True gives Ret = {"-1", text + V023 entry, Nothing}; False gives Ret = {"0", text + V031
        ' entry, Nothing}.
        If ObjDAL.IsRptCode(UniqueId, RoutineRptCode, RptCode) Then
            Compname = "FRW_tSchldRpts"
            FldName = "RoutineRptCode"
            ' Here the caption key joins the component name and CaptionFile with a bar, whereas
            ' FnChkPrdChrgID and the operation checks pass the component name alone.
            MethName = Compname + "|" + CaptionFile
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, MethName, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            ' StrErrMsg is passed ByVal, so the caller's own variable is unchanged; the combined
            ' text reaches the caller only through Ret(1).
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "FRW_tSchldRpts"
            FldName = "RoutineRptCode"
            MethName = Compname + "|" + CaptionFile
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, MethName, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Same shape as FnChkOperationRptCode, but asks IsValidRptCode and labels the message with the
    ''' RptCode field instead of RoutineRptCode.
    ''' </summary>
    Function FnChkValidRptCode(ByVal UniqueId As String, ByVal RoutineRptCode As String, ByVal RptCode As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        If ObjDAL.IsValidRptCode(UniqueId, RoutineRptCode, RptCode) Then
            Compname = "FRW_tSchldRpts"
            FldName = "RptCode"
            MethName = Compname + "|" + CaptionFile
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, MethName, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "FRW_tSchldRpts"
            FldName = "RptCode"
            MethName = Compname + "|" + CaptionFile
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, MethName, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Asks IsPrdChrgID about the caller type id and labels the message with the CallerTypeId field
    ''' of FRW_tBRuleLnk. True maps to "-1" with V023, and False maps to "0" with V031.
    ''' </summary>
    Function FnChkPrdChrgID(ByVal UniqueId As String, ByVal CallerTypeId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrErrText As String
        Dim FldName, FldMsg, Compname, FldCaption As String
        If ObjDAL.IsPrdChrgID(UniqueId, CallerTypeId) Then
            Compname = "FRW_tBRuleLnk"
            FldName = "CallerTypeId"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "FRW_tBRuleLnk"
            FldName = "CallerTypeId"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    '
    ' Purpose        : Check whether all the report codes in the grid are valid
    '
    Function FnGridValidation(ByVal UniqueId As String, ByVal RoutineRptCode As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim Ds As New DataSet
        Dim xmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrErrText As String
        Dim FldName, FldMsg, Compname, FldCaption As String
        ' Stays "-1" when every row passes, including an empty grid, and Ret(1) is then Nothing
        ' rather than a message.
        Ret(0) = "-1"
        ' Two-stage parse: the outer XML must hold a TBLCONTROL table with at least one row. Its
        ' RPTGRD_GrdXml column carries the grid as a second XML document, which replaces Ds. A
        ' missing table, an empty table or a missing column throws rather than returning a status.
        Ds = strgen.FnXMLToDS(DataXml, "")
        Ds = strgen.FnXMLToDS(CStr(Ds.Tables("TBLCONTROL").Rows(0).Item("RPTGRD_GrdXml")), "")
        Ds.Tables(0).TableName = "FRW_tReportMain"
        For index As Integer = 0 To Ds.Tables(0).Rows.Count - 1
            Dim ReportCode As String
            ' CStr throws InvalidCastException if the cell holds DBNull, so every grid row needs a
            ' ReportCode value.
            ReportCode = CStr(Ds.Tables(0).Rows(index).Item("ReportCode"))
            ' Stops at the first failing row, so at most one entry is appended. With rows A valid,
            ' B invalid and C invalid, the loop ends at B with Ret(0) = "0", and C is never
            ' checked.
            If Not ObjDAL.FnValidHeadCode(UniqueId, ReportCode) Then
                Compname = "FRW_tReportMain"
                FldName = "ReportCode"
                FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
                StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
                FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
                StrErrMsg = xmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
                Ret(0) = "0"
                Ret(1) = StrErrMsg
                Exit For
            End If
        Next
        Return Ret
    End Function
    '
    ' Purpose        : Check whether the Operation Id is already defined
    '
    Function FnCheckOperationID(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        If ObjDAL.Isoperation(UniqueId, OprtnID) Then
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    '
    ' Purpose        : Check whether the Operation Id is already defined
    '
    Function FnChkOperationIDExixts(ByVal UniqueId As String, ByVal OprtnID As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        If ObjDAL.IsoperationIDExists(UniqueId, OprtnID) Then
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' A third operation-id check with the same mapping, this time asking IsOperationCheck.
    ''' </summary>
    Public Function Fnoperationvalidation(ByVal UniqueId As String, ByVal OprtnID As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        If ObjDAL.IsOperationCheck(UniqueId, OprtnID) Then
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "SAM_tBusnsAcctTrfmapng"
            FldName = "OprtnID"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
            Ret(0) = "0"
            Ret(1) = StrErrMsg
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Setting this supplies the caption XML that every check above reads when it builds its
    ''' message.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared without an access keyword, which in a class still makes the property Public.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
