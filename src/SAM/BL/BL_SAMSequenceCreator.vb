' Validates sequence-creator screen input one rule at a time against a DAL_SAMSequenceCreator
' instance. Single-value checks map a True answer to status "-1" with a V023 entry, and a False
' answer to "0" with a V031 entry. Grid checks parse a nested grid XML and stop at the first
' failing row. Every result is a three-slot string array: status in element 0, the caller's error
' text plus any new entry in element 1, and element 2 unset. Message labels come from the caption
' XML set through ScrXmlCaption, and resource text comes from the given language code.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Xml

Namespace SAM.BL
Public Class BL_SAMSequenceCreator
    ''' <summary>
    ''' Shared by all checks; each check makes one yes/no call on it.
    ''' </summary>
    Private ObjDAL As New WELNONO.SAM.DAL.DAL_SAMSequenceCreator

    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    '
    ' Purpose        : Check whether the sequence purpose is already defined
    '
    Function FnChkOperationID(ByVal UniqueId As String, ByVal Purpose As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        ' True gives {"-1", text + V023 entry, Nothing}; False gives {"0", text + V031 entry,
        ' Nothing}.
        If ObjDAL.IsoperationID(UniqueId, Purpose) Then
            Compname = "SAM_tSeqInitial"
            FldName = "Purpose"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            ' The caller's StrErrMsg is ByVal and stays unchanged; only Ret(1) carries the
            ' appended text.
            Ret(1) = StrErrMsg
        Else
            Compname = "SAM_tSeqInitial"
            FldName = "Purpose"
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
    ''' Same caller-type check as in the report-generation class, but it asks this class's own DAL.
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
    ' Purpose        : Check whether all the locations in the grid are valid
    '
    Function FnGridValidation(ByVal UniqueId As String, ByVal Purpose As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim Ds As New DataSet
        Dim xmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrErrText As String
        Dim FldName, FldMsg, Compname, FldCaption As String
        ' Stays "-1" when every row passes, including when the grid is empty, and Ret(1) is then
        ' Nothing.
        Ret(0) = "-1"
        Ds = strgen.FnXMLToDS(DataXml, "")
        ' The outer XML must contain a TBLCONTROL table with a first row; its GRDItems_GrdXml
        ' column holds the grid XML, which is parsed again to replace Ds.
        Ds = strgen.FnXMLToDS(CStr(Ds.Tables("TBLCONTROL").Rows(0).Item("GRDItems_GrdXml")), "")
        Ds.Tables(0).TableName = "SAM_tSeqInitial"
        For index As Integer = 0 To Ds.Tables(0).Rows.Count - 1
            Dim Location As String
            ' CStr throws on a DBNull cell, so each row needs a Location value.
            Location = CStr(Ds.Tables(0).Rows(index).Item("Location"))
            ' The first invalid location sets "0" and ends the loop, so later rows are never
            ' checked and only one entry is appended.
            If Not ObjDAL.FnValidHeadCode(UniqueId, Location) Then
                Compname = "SAM_tSeqInitial"
                FldName = "Location"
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
    ' Purpose        : Check whether the product and charge IDs in the grid are valid
    '
    Function FnGridValidChrBOLnk(ByVal UniqueId As String, ByVal PrdId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim Ds As New DataSet
        Dim xmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrErrText As String
        Dim FldName, FldMsg, Compname, FldCaption As String
        ' "-1" means no row failed; it also covers an empty grid, where Ret(1) stays Nothing.
        Ret(0) = "-1"
        Ds = strgen.FnXMLToDS(DataXml, "")
        ' The grid arrives as XML inside the ChrgDetls_GrdXml column of TBLCONTROL's first row, so
        ' the outer document is parsed first and then that inner string.
        Ds = strgen.FnXMLToDS(CStr(Ds.Tables("TBLCONTROL").Rows(0).Item("ChrgDetls_GrdXml")), "")
        Ds.Tables(0).TableName = "SAM_tChrgBOLnk"
        For index As Integer = 0 To Ds.Tables(0).Rows.Count - 1
            Dim RowPrdID, PrdChrgID As String
            ' Both cells are read before either check, so a DBNull in either column throws even if
            ' the other value would fail validation first.
            RowPrdID = CStr(Ds.Tables(0).Rows(index).Item("PrdID"))
            PrdChrgID = CStr(Ds.Tables(0).Rows(index).Item("PrdChrgID"))
            ' The product id is checked before the charge id. A row with an invalid product
            ' reports PrdID and stops, and its charge id is not checked. A row with a valid
            ' product and an invalid charge reports PrdChrgID.
            If Not ObjDAL.FnValidPrdID(UniqueId, RowPrdID) Then
                Compname = "SAM_tChrgBOLnk"
                FldName = "PrdID"
                FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
                StrErrText = strgen.FNReadResource("V031", strlang, "MSG")
                FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
                StrErrMsg = xmlMessage.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", FldMsg, "")
                Ret(0) = "0"
                Ret(1) = StrErrMsg
                Exit For
            ElseIf Not ObjDAL.FnValidPrdChrgID(UniqueId, PrdChrgID) Then

                ' The label comes from SAM_tPrdChrgHdr, not from the SAM_tChrgBOLnk name given to
                ' the grid table, so the caption XML needs a PrdChrgID entry under that component.
                Compname = "SAM_tPrdChrgHdr"
                FldName = "PrdChrgID"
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
    ' Purpose        : Check whether the sequence purpose already exists
    '
    Function FnChkOperationIDExixts(ByVal UniqueId As String, ByVal Purpose As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()

        Dim StrMsg As String
        Dim XmlMessage As New clsXMLMessage
        Dim Ret(2) As String
        Dim strgen As New StrManip
        Dim StrSuccMsg, StrErrText As String
        Dim FldName, FldMsg, CaptionFile, MethName, Compname, FldCaption As String
        If ObjDAL.IsoperationIDExists(UniqueId, Purpose) Then
            Compname = "SAM_tSeqInitial"
            FldName = "Purpose"
            FldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Compname, FldName)
            StrErrText = strgen.FNReadResource("V023", strlang, "MSG")
            FldMsg = clsXMLMessage.FnAssgnMsgParam(FldCaption, StrErrText)
            StrErrMsg = XmlMessage.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", FldMsg, "")
            Ret(0) = "-1"
            Ret(1) = StrErrMsg
        Else
            Compname = "SAM_tSeqInitial"
            FldName = "Purpose"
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
    ''' The caption XML read by every message build in this class; set it before calling any check.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
