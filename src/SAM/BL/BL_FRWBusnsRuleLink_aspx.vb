' Checks identifiers against the database through a DAL object and turns each yes/no answer into a
' status and a localized validation message. Every message is built the same way: the field
' caption is read from the caption XML in ScrXmlCaption, filled into a resource text, and appended
' to the incoming message under the VALIDATION type. Each method returns a string array with a
' status string ("-1" or "0") in element 0 and the message text built so far in element 1. The
' grid methods unpack a grid XML that sits inside a TBLCONTROL row, check it row by row, and stop
' at the first failure.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml


Imports TTUtils.CV
Imports TTUtils
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Xml.XPath
Imports THEMEPROCBSFRW.FRW.TTFileLog
Imports THEMEPROCBSFRW.FRW.TTLookupMap
Imports THEMEPROCBSFRW.FRW.TTSession

Namespace SAM.BL
''' <summary>
''' The only state is the DAL instance and the two XML strings, so the same instance can run any
''' number of checks in any order once ScrXmlCaption is set.
''' </summary>
Public Class BL_FRWBusnsRuleLink_aspx

    ''' <summary>
    ''' Every database lookup in this class goes through this one DAL instance, which is created
    ''' with the object.
    ''' </summary>
    Private ObjDAL As New WELNONO.SAM.DAL.clsDAL_FRWBusnsRuleLink_aspx

    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Caption XML that FnReadCaption searches by table and field name for the label put into each
    ''' message. Assign it before calling any check, because every path that builds a message reads
    ''' it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return Me._ScrXmlCaption
        End Get
        Set(ByVal value As String)
            Me._ScrXmlCaption = value
        End Set
    End Property
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return Me._ScrXmlSchema
        End Get
        Set(ByVal value As String)
            Me._ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Passes all three identifiers to IsCallerType. Both outcomes append a message, so callers
    ''' must test element 0 rather than whether message text came back.
    ''' </summary>
    Function FnChkCallerType(ByVal UniqueId As String, ByVal CallerType As String, ByVal CallerTypeId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        ' A bound of 2 gives three slots. Only slot 0 (status) and slot 1 (message) are filled,
        ' and slot 2 stays Nothing.
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim Result As Boolean
        Dim StrErrText As String
        Dim StrCallerTypeFld As String
        Dim StrCallerTypeIdFld As String
        Dim StrCallerTypeCaption As String
        Dim StrCallerTypeIdCaption As String
        Dim StrMsg As String
        Dim StrFldMsg As String
        Dim StrTableName As String
        Dim StrColumnNames As String
        Dim StrColumnValues As String
        Dim StrWhereCond As String
        Dim StrComnValue As String

        ' True selects resource V023 and status "-1", and False selects V031 and status "0".
        ' Example: if IsCallerType returns False, the CallerType caption is filled into the V031
        ' text, appended under code V031, and the array returns as {"0", message, Nothing}.
        Result = ObjDAL.IsCallerType(UniqueId, CallerType, CallerTypeId)
        If Result = True Then
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeFld = "CallerType"
            StrCallerTypeIdFld = "CallerTypeId"
            StrCallerTypeCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeFld)
            StrCallerTypeIdCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeIdFld)
            StrErrText = ObjStr.FNReadResource("V023", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeCaption, StrErrText)
            ' StrErrMsg is passed ByVal, so the appended text reaches the caller only through
            ' strArrRet(1) and never through the argument.
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", StrFldMsg)
            strArrRet(0) = "-1"
            strArrRet(1) = StrErrMsg
        Else
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeFld = "CallerType"
            StrCallerTypeIdFld = "CallerTypeId"
            StrCallerTypeCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeFld)
            StrCallerTypeIdCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeIdFld)
            StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
            strArrRet(0) = "0"
            strArrRet(1) = StrErrMsg
        End If
        Return strArrRet
    End Function
    ''' <summary>
    ''' Follows the same True/V023/"-1" and False/V031/"0" mapping as FnChkCallerType but asks
    ''' IsValidCallerTypeID. In both branches the message names the CallerType caption.
    ''' </summary>
    Function FnChkValidCallerTypeID(ByVal UniqueId As String, ByVal CallerType As String, ByVal CallerTypeId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim Result As Boolean
        Dim StrErrText As String
        Dim StrCallerTypeFld As String
        Dim StrCallerTypeIdFld As String
        Dim StrCallerTypeCaption As String
        Dim StrCallerTypeIdCaption As String
        Dim StrMsg As String
        Dim StrFldMsg As String
        Dim StrTableName As String
        Dim StrColumnNames As String
        Dim StrColumnValues As String
        Dim StrWhereCond As String
        Dim StrComnValue As String


        Result = ObjDAL.IsValidCallerTypeID(UniqueId, CallerType, CallerTypeId)
        If Result = True Then
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeFld = "CallerType"
            StrCallerTypeCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeFld)
            StrErrText = ObjStr.FNReadResource("V023", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", StrFldMsg)
            strArrRet(0) = "-1"
            strArrRet(1) = StrErrMsg
        Else
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeFld = "CallerType"
            StrCallerTypeIdFld = "CallerTypeId"
            StrCallerTypeCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeFld)
            StrCallerTypeIdCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeIdFld)
            StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
            strArrRet(0) = "0"
            strArrRet(1) = StrErrMsg
        End If
        Return strArrRet
    End Function
    ''' <summary>
    ''' Checks only the caller type id, using IsPrdChrgID. The message carries the CallerTypeId
    ''' caption, with True giving V023 and "-1" and False giving V031 and "0".
    ''' </summary>
    Function FnChkPrdChrgID(ByVal UniqueId As String, ByVal CallerTypeId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim ISPrdChrgID As Boolean
        Dim StrErrText As String
        Dim StrCallerTypeIdFld As String
        Dim StrCallerTypeIdCaption As String
        Dim StrMsg As String
        Dim StrFldMsg As String
        Dim StrTableName As String
        Dim StrColumnNames As String
        Dim StrColumnValues As String
        Dim StrWhereCond As String
        Dim StrComnValue As String


        ISPrdChrgID = ObjDAL.IsPrdChrgID(UniqueId, CallerTypeId)
        If ISPrdChrgID = True Then
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeIdFld = "CallerTypeId"
            StrCallerTypeIdCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeIdFld)
            StrErrText = ObjStr.FNReadResource("V023", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeIdCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", StrFldMsg)
            strArrRet(0) = "-1"
            strArrRet(1) = StrErrMsg
        Else
            StrTableName = "FRW_tBRuleLnk"
            StrCallerTypeIdFld = "CallerTypeId"
            StrCallerTypeIdCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrCallerTypeIdFld)
            StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrCallerTypeIdCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
            strArrRet(0) = "0"
            strArrRet(1) = StrErrMsg
        End If
        Return strArrRet
    End Function
    ''' <summary>
    ''' Unpacks XML in two levels: DataXml is parsed, column GRDBRDetails_GrdXml of the first
    ''' TBLCONTROL row holds a second XML string, and the first table of that inner XML is the grid
    ''' whose BruleId values are checked.
    ''' </summary>
    Function FnGridValidation(ByVal UniqueId As String, ByVal CallerType As String, ByVal CallerTypeId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim CPrdId As String
        Dim NRow As Integer
        Dim Strfields As String
        Dim DsCheck As New DataSet
        Dim StrValue As String
        Dim [CType] As String
        Dim TFields As String
        Dim CTypeId As String
        Dim StrTableName As String
        Dim StrFldName As String
        Dim StrTableCaption As String
        Dim StrFldCaption As String
        Dim StrErrText As String
        Dim StrFldMsg As String

        ' The status starts as success and changes only when a row fails. With no rows or all rows
        ' valid, the result is {"-1", Nothing, Nothing} and the incoming StrErrMsg is not passed
        ' back.
        strArrRet(0) = "-1"

        DsCheck = ObjStr.FnXMLToDS(DataXml, "")
        ' If the TBLCONTROL table or that column is missing, or the table has no rows, this line
        ' raises an exception instead of producing a status.
        DsCheck = ObjStr.FnXMLToDS(DsCheck.Tables("TBLCONTROL").Rows(0).Item("GRDBRDetails_GrdXml"))

        DsCheck.Tables(0).TableName = "FRW_tBRuleLnk"
        ' Example: with three rows where the second BruleId fails FnValidHeadCode, row one passes,
        ' row two appends one V031 message and sets "0", and Exit For leaves row three unchecked.
        For NRow = 0 To DsCheck.Tables(0).Rows.Count - 1
            ' The cell is converted implicitly to String, so a DBNull value raises an exception
            ' instead of failing validation.
            StrValue = DsCheck.Tables(0).Rows(NRow).Item("BruleId")

            If ObjDAL.FnValidHeadCode(UniqueId, StrValue) = False Then
                StrTableName = "FRW_tBRuleLnk"
                StrFldName = "BruleId"
                StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
                StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
                StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
                StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
                strArrRet(0) = "0"
                strArrRet(1) = StrErrMsg
                Exit For
            End If
        Next
        Return strArrRet
    End Function
    ''' <summary>
    ''' Uses the same two-level XML unpacking as FnGridValidation but reads column ChrgDetls_GrdXml.
    ''' It then checks each row's PrdID with FnValidPrdID and its PrdChrgID with FnValidPrdChrgID.
    ''' </summary>
    Function FnGridValidChrBOLnk(ByVal UniqueId As String, ByVal PrdId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim CPrdId As String
        Dim NRow As Integer
        Dim Strfields As String
        Dim DsCheck As New DataSet
        Dim StrValue As String
        Dim [CType] As String
        Dim TFields As String
        Dim CTypeId As String
        Dim StrTableName As String
        Dim StrFldName As String
        Dim StrTableCaption As String
        Dim StrFldCaption As String
        Dim StrErrText As String
        Dim StrFldMsg As String
        Dim PrdChrgID As String

        strArrRet(0) = "-1"

        DsCheck = ObjStr.FnXMLToDS(DataXml, "")
        DsCheck = ObjStr.FnXMLToDS(DsCheck.Tables("TBLCONTROL").Rows(0).Item("ChrgDetls_GrdXml"))

        DsCheck.Tables(0).TableName = "SAM_tChrgBOLnk"
        For NRow = 0 To DsCheck.Tables(0).Rows.Count - 1
            ' Both cells are read before either check, so a row that lacks either column throws
            ' before anything is validated.
            StrValue = DsCheck.Tables(0).Rows(NRow).Item("PrdID")
            PrdChrgID = DsCheck.Tables(0).Rows(NRow).Item("PrdChrgID")
            ' PrdID is tested first. If it fails, Exit For skips that row's PrdChrgID check, so
            ' each call appends at most one message.
            If ObjDAL.FnValidPrdID(UniqueId, StrValue) = False Then
                StrTableName = "SAM_tChrgBOLnk"
                StrFldName = "PrdID"
                StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
                StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
                StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
                StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
                strArrRet(0) = "0"
                strArrRet(1) = StrErrMsg
                Exit For
            End If
            If ObjDAL.FnValidPrdChrgID(UniqueId, PrdChrgID) = False Then
                ' This caption is looked up under SAM_tPrdChrgHdr rather than the grid's
                ' SAM_tChrgBOLnk, so the caption XML needs an entry for that table as well.
                StrTableName = "SAM_tPrdChrgHdr"
                StrFldName = "PrdChrgID"
                StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
                StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
                StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
                StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
                strArrRet(0) = "0"
                strArrRet(1) = StrErrMsg
                Exit For
            End If
        Next
        Return strArrRet
    End Function



End Class
End Namespace
