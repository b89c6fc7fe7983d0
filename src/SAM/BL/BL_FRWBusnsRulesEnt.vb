' Checks a rule identifier and the rows of a sub-rule grid against the database through a DAL
' object, reporting the results as localized validation messages. The single-value checks map the
' DAL's True to status "-1" with resource V023 and False to status "0" with V031, and both
' outcomes append a message built from the BRuleId caption. The grid methods unpack a grid XML
' nested in the first TBLCONTROL row and stop at the first failing row. When every row passes,
' they return status "-1" with no message. Every path that builds a message reads ScrXmlCaption,
' so it must be set first.
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Namespace SAM.BL
Public Class BL_FRWBusnsRulesEnt
    ''' <summary>
    ''' All lookups go through this one DAL instance, which is created with the object.
    ''' </summary>
    Private ObjDAL As New WELNONO.SAM.DAL.clsDAL_FRWBusnsRulesEnt

    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Caption XML that FnReadCaption searches for field labels. Assign it before calling any
    ''' check.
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
    ''' Passes BRuleId to Isproduct. True appends V023 and returns "-1", and False appends V031 and
    ''' returns "0". In both cases the message goes into a copy of StrErrMsg and reaches the caller
    ''' only in slot 1 of the three-slot array.
    ''' </summary>
    Function FnChkPrd(ByVal UniqueId As String, ByVal BRuleId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim BlnIsProduct As Boolean
        Dim StrErrText As String
        Dim StrFldName As String
        Dim StrFldCaption As String
        Dim StrFldMsg As String

        BlnIsProduct = ObjDAL.Isproduct(UniqueId, BRuleId)
        If BlnIsProduct = True Then
            Dim StrTableName As String = "FRW_tBusnsRulesEnt"
            StrFldName = "BRuleId"
            StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
            StrErrText = ObjStr.FNReadResource("V023", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", StrFldMsg)
            strArrRet(0) = "-1"
            strArrRet(1) = StrErrMsg

        Else
            Dim StrTableName As String = "FRW_tBusnsRulesEnt"
            StrFldName = "BRuleId"
            StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
            StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
            strArrRet(0) = "0"
            strArrRet(1) = StrErrMsg
        End If
        Return strArrRet
    End Function
    ''' <summary>
    ''' Uses the same mapping as FnChkPrd, with IsBruleID as the DAL test and the BRuleId caption in
    ''' both branches.
    ''' </summary>
    Function FnChkBruleID(ByVal UniqueId As String, ByVal BRuleId As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
        Dim strArrRet(2) As String
        Dim ObjStr As New StrManip
        Dim ObjXMLUt As New clsXMLMessage
        Dim IsBruleID As Boolean
        Dim StrErrText As String
        Dim StrFldName As String
        Dim StrFldCaption As String
        Dim StrFldMsg As String

        IsBruleID = ObjDAL.IsBruleID(UniqueId, BRuleId)
        If IsBruleID = True Then
            Dim StrTableName As String = "FRW_tBusnsRulesEnt"
            StrFldName = "BRuleId"
            StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
            StrErrText = ObjStr.FNReadResource("V023", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", StrFldMsg)
            strArrRet(0) = "-1"
            strArrRet(1) = StrErrMsg

        Else
            Dim StrTableName As String = "FRW_tBusnsRulesEnt"
            StrFldName = "BRuleId"
            StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
            StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
            StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
            StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
            strArrRet(0) = "0"
            strArrRet(1) = StrErrMsg
        End If
        Return strArrRet
    End Function

    ''' <summary>
    ''' Parses strXml, takes the inner grid XML from column GRDSubRules_GrdXml of the first
    ''' TBLCONTROL row, and runs two DAL checks on each row's SubRuleID: FnValidHeadCode and then
    ''' FnValidOption.
    ''' </summary>
    Function FnGridValidation(ByVal UniqueId As String, ByVal strXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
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
        Dim StrOptnType As String
        Dim StrSubRuleID As String
        Dim strHeadCode As String
        Dim StrVtext As String

        ' The status stays "-1" unless a row fails. If every row passes, slot 1 remains Nothing
        ' and the incoming StrErrMsg is not passed back.
        strArrRet(0) = "-1"

        DsCheck = ObjStr.FnXMLToDS(strXml, "")
        DsCheck = ObjStr.FnXMLToDS(DsCheck.Tables("TBLCONTROL").Rows(0).Item("GRDSubRules_GrdXml"))

        DsCheck.Tables(0).TableName = "FRW_tBusnssubRules"
        For NRow = 0 To DsCheck.Tables(0).Rows.Count - 1

            strHeadCode = DsCheck.Tables(0).Rows(NRow).Item("SubRuleID")
            ' Each row must have both a SubRuleID and an OptnType column, because these reads run
            ' before any check and throw if a column is missing.
            StrOptnType = DsCheck.Tables(0).Rows(NRow).Item("OptnType")
            StrSubRuleID = DsCheck.Tables(0).Rows(NRow).Item("SubRuleID")
            StrValue = DsCheck.Tables(0).Rows(NRow).Item("SubRuleID")

            ' Example: a SubRuleID that passes FnValidHeadCode but fails FnValidOption still gets
            ' one V031 message and status "0". Both failures produce identical text, so the caller
            ' cannot tell which check failed.
            If ObjDAL.FnValidHeadCode(UniqueId, StrSubRuleID) = False Then
                ' Captions for sub-rule messages come from the caption XML entry
                ' "FRW_BusnssubRules", which is a different name from the table name set above.
                StrTableName = "FRW_BusnssubRules"
                StrFldName = "SubRuleID"
                StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
                StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
                StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
                StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
                strArrRet(0) = "0"
                strArrRet(1) = StrErrMsg
                Exit For
            End If

            If ObjDAL.FnValidOption(UniqueId, StrSubRuleID) = False Then
                StrTableName = "FRW_BusnssubRules"
                StrFldName = "SubRuleID"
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
    ''' Reads the same GRDSubRules_GrdXml grid as FnGridValidation but tests each row's BRuleID with
    ''' FnValidPrdID. It stops at the first failure with a V031 message and status "0".
    ''' </summary>
    Function FnGridValidChrBOLnk(ByVal UniqueId As String, ByVal BRuleId As String, ByVal DataXml As String, ByVal StrErrMsg As String, ByVal strlang As String) As String()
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
        DsCheck = ObjStr.FnXMLToDS(DsCheck.Tables("TBLCONTROL").Rows(0).Item("GRDSubRules_GrdXml"))

        DsCheck.Tables(0).TableName = "FRW_tBusnsRulesEnt"
        For NRow = 0 To DsCheck.Tables(0).Rows.Count - 1
            StrValue = DsCheck.Tables(0).Rows(NRow).Item("BRuleID")
            ' The row must also have a PrdChrgID column, because this read runs before the check
            ' and throws if the column is absent.
            PrdChrgID = DsCheck.Tables(0).Rows(NRow).Item("PrdChrgID")
            If ObjDAL.FnValidPrdID(UniqueId, StrValue) = False Then
                StrTableName = "FRW_tBusnsRulesEnt"
                StrFldName = "BRuleID"
                StrFldCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrTableName, StrFldName)
                StrErrText = ObjStr.FNReadResource("V031", strlang, "MSG")
                StrFldMsg = clsXMLMessage.FnAssgnMsgParam(StrFldCaption, StrErrText)
                StrErrMsg = ObjXMLUt.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", StrFldMsg)
                strArrRet(0) = "0"
                strArrRet(1) = StrErrMsg
                Exit For
            End If
        Next
        ' Returns {"-1", Nothing, Nothing} when every row passes or the grid has no rows.
        Return strArrRet
    End Function

End Class
End Namespace
