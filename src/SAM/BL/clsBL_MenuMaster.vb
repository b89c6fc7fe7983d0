' Validates menu-master input for a screen. It parses the submitted XML into a DataSet, reads the
' menu and screen IDs from the first row of its first table, and checks them through ClsCommon and
' ClsDAL_MenuMaster. Each public method returns a four-slot string array: slot 0 is "-1" for pass
' and "0" for fail, and slot 1 carries the accumulated message XML. Callers must set ScrXmlSchema
' before validating, because parsing uses it. The V002 messages also take a field caption from
' ScrXmlCaption. The parsed data, the language and the message buffer are class fields shared by
' every call on one instance.
Imports WELNONO.SAM.DAL
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTResourceDataProvider
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports System.Xml
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports System.Data.SqlClient


Namespace SAM.BL
Public Class CLsBL_MenuMaster
    ''' <summary>
    ''' Supplies the menu and screen lookups that the private helpers map to True or False.
    ''' </summary>
    Dim objComm As New ClsCommon
    Dim ObjtDll As New StrManip
    Dim ObjXMLMsg As New clsXMLMessage
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    ''' <summary>
    ''' Passed to FuncGetXMLString on every call to shape how the incoming XML is parsed.
    ''' </summary>
    Private _ScrXmlSchema As String
    Dim ColnEntVar() As Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' Holds per-call working values. StrLang comes from the evUsrBrwLang entry of the parsed
    ''' entity collection and picks the language of the resource messages.
    ''' </summary>
    Private StrLang, strerrmsg, strscreen, strcrtdby, strcrtddt, StrtblNm, StrFldNm, StrMsgParam, StrErrMsg1 As String
    Private P_strType As String
    Private _ScrXmlCaption As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Treats the record's HLevel value as a menu ID and its ScrId as a screen ID. Both checks
    ''' always run, so a record that fails both returns "0" with two V002 messages, one captioned
    ''' for HLevel and one for ScrId.
    ''' </summary>
    Public Function FnRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim strMenuId As String
            Dim StrArrVal(3) As String
            ' Parsing fills ds and ColnEntVar. The reads below assume table 0 has at least one row
            ' with the named columns; otherwise indexing throws and the Catch rethrows to the
            ' caller.
            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)
            strMenuId = ds.Tables(0).Rows(0).Item("HLevel")
            Dim strScrId As String = ds.Tables(0).Rows(0).Item("ScrId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Starts as pass; any failing check below sets it to "0".
            StrArrVal(0) = "-1"
            If Not isValidMenuId(UniqueId, strMenuId) Then
                StrArrVal(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "HLevel"
                ' The caption for Table/HLevel is substituted into the V002 resource text, so the
                ' message names the field that failed.
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            If Not isValidScreenId(UniqueId, strScrId) Then
                StrArrVal(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "ScrId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            StrArrVal(1) = strerrmsg
            Return StrArrVal
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The condition is the reverse of FnRecordValidation. V002 is added when isValidMenuId returns
    ''' True, which happens whenever Fn_sChkValidMenuId does not put "0" in slot 0. A menu ID the
    ''' lookup accepts is therefore reported here.
    ''' </summary>
    Public Function FnMenuValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim strMenuId As String
            Dim StrArrVal(3) As String
            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)
            strMenuId = ds.Tables(0).Rows(0).Item("MnuId")
            Dim strScrId As String = ds.Tables(0).Rows(0).Item("ScrId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrArrVal(0) = "-1"
            If isValidMenuId(UniqueId, strMenuId) Then
                StrArrVal(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            StrArrVal(1) = strerrmsg
            Return StrArrVal
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow as FnMenuValidation, but the V002 message is added when the lookup does return
    ''' "0", via isValidMenuId_Mod.
    ''' </summary>
    Public Function FnMenuValidation_Mod(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim strMenuId As String
            Dim StrArrVal(3) As String
            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)
            strMenuId = ds.Tables(0).Rows(0).Item("MnuId")
            Dim strScrId As String = ds.Tables(0).Rows(0).Item("ScrId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrArrVal(0) = "-1"
            If Not isValidMenuId_Mod(UniqueId, strMenuId) Then
                StrArrVal(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            StrArrVal(1) = strerrmsg
            Return StrArrVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Existence is checked first. And does not short-circuit, so approval is queried even for an
    ''' unknown ID, but P019 is only added for a found ID, so at most one of V002 or P019 is returned.
    ''' </summary>
    Public Function FuncApprovedMenuId(ByVal UniqueId As String, ByVal StrXml As String) As String()
        Dim isFound As Boolean
        Dim strMenuId As String
        Dim objAccClsDAL As ClsDAL_MenuMaster
        Dim StrArrVal() As String
        Dim strscreenid As String
        Try
            ReDim StrArrVal(3)
            objAccClsDAL = New ClsDAL_MenuMaster
            ObjXMLMsg.FuncGetXMLString(StrXml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)
            strMenuId = ds.Tables(0).Rows(0).Item("MnuId")
            strscreenid = ds.Tables(0).Rows(0).Item("ScrId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrArrVal(0) = "-1"
            isFound = isValidMenuId(UniqueId, strMenuId)
            If Not isFound Then
                StrArrVal(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            If isFound = True And objAccClsDAL.FuncApprovedMenuId(UniqueId, strMenuId) = False Then
                StrArrVal(0) = "0"
                ' The P019 text comes straight from the resource with no field caption
                ' substituted, unlike the V002 messages.
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjtDll.FNReadResource("P019", StrLang, "MSG"))
            End If
            StrArrVal(1) = strerrmsg
            Return StrArrVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only "-1" in slot 0 of Fn_sChkApprovedScrId's result counts as valid, so "0", "1" or any
    ''' other value fails.
    ''' </summary>
    Private Function isValidScreenId(ByVal UniqueId As String, ByVal ScreenId As String) As Boolean
        Try
            Dim StrArrVal(3) As String
            StrArrVal = objComm.Fn_sChkApprovedScrId(UniqueId, ScreenId)
            If StrArrVal(0) = "-1" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This is the opposite mapping to isValidScreenId. Only "0" counts as invalid, so "-1", "1" or
    ''' any other value from Fn_sChkValidMenuId is treated as valid.
    ''' </summary>
    Private Function isValidMenuId(ByVal UniqueId As String, ByVal MenuId As String) As Boolean
        Try
            Dim StrArrVal(3) As String
            StrArrVal = objComm.Fn_sChkValidMenuId(UniqueId, MenuId)
            If StrArrVal(0) = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Calls the same lookup with the same mapping as isValidMenuId, so both return the same result
    ''' for the same arguments.
    ''' </summary>
    Private Function isValidMenuId_Mod(ByVal UniqueId As String, ByVal MenuId As String) As Boolean
        Try
            Dim StrArrVal(3) As String
            StrArrVal = objComm.Fn_sChkValidMenuId(UniqueId, MenuId)
            If StrArrVal(0) = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
