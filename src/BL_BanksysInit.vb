' Checks branch-related keys on screen input. Each public function parses the incoming XML into
' the colResult collection and a DataSet through objxml.FuncGetXMLString, reads one key from the
' first row of the first table, and asks objDAL to check it. When the DAL answers "0", it appends
' a localized validation message to strerrmsg. Each function returns an array whose element 0 is
' "0" for a failed check and "-1" otherwise, and whose element 1 is the XML rebuilt by
' FuncSetXMLString. colResult, strerrmsg and strlang are fields shared by all three functions.
' FnKeyvaldtn and FnChkBranch read _ScrXmlSchema, and FnChkBranch also reads _ScrXmlCaption, so
' set those properties before calling them.
Option Explicit On

Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Public Class BL_BanksysInit
    Private objErr As New ErrorHandler
    Private objDAL As New DAL_BanksysInit
    Private P_CnStr As String
    Private P_strType As String
    Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim _ScrXmlSchema As String
    Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private objttdev As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private DSObj As DataSet
    Private objds As DataSet
    Private DRSQL As SqlDataReader
    Private DROLE As OleDbDataReader
    ''' <summary>
    ''' Filled by FuncGetXMLString and read by FnRtnEntColValue for entries such as evUsrId and
    ''' evUsrBrwLang.
    ''' </summary>
    Private colResult() As Collection
    Private colParam As Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngloop As Long
    ''' <summary>
    ''' Message text built up by FuncAppendMessage and passed to FuncSetXMLString. None of the
    ''' functions here clear it before use.
    ''' </summary>
    Private strerrmsg As String
    Dim strscreen, strcrtdby, strcrtddt, strlang, mode As String
    Dim intResult As Integer
    Dim _ScrXmlCaption As String

    ''' <summary>
    ''' Checks the BrID of the first data row through Fn_sSelBrName. The DataSet must hold at least
    ''' one table and row, and a DBNull BrID makes CStr throw. Any exception is rethrown to the
    ''' caller.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim DSObj As DataSet
            Dim retval As Integer
            Dim strerr As String
            Dim strchkbranch As String
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ColMsgParam As Collection
            Dim Brid As String

            DSObj = New DataSet
            objxml.FuncGetXMLString(strxml, colResult, DSObj, strerrmsg, _ScrXmlSchema)
            Brid = CStr(DSObj.Tables(0).Rows(0).Item("BrID"))
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            StrLclRet = objDAL.Fn_sSelBrName(struniqueid, Brid)
            ' For example, a "0" from Fn_sSelBrName appends V012 in the user's language and gives
            ' status "0". Any other value, such as "1", leaves strerrmsg unchanged and gives "-1".
            If StrLclRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"))
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' Element 1 is overwritten here on every path, so any appended message reaches the
            ' caller only through strerrmsg inside this XML.
            StrRet(1) = objxml.FuncSetXMLString(colResult, DSObj, strerrmsg)
            Return StrRet

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes the unique id first and the XML second, the reverse of the other two functions. It
    ''' parses without ScrXmlSchema.
    ''' </summary>
    Public Function FnHlevelvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim DSObj As DataSet
            Dim retval As Integer
            Dim strerr As String
            Dim strchkbranch As String
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ColMsgParam As Collection
            Dim strHLevel As String
            DSObj = New DataSet
            objxml.FuncGetXMLString(strxml, colResult, DSObj, strerrmsg, "")
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strHLevel = CStr(DSObj.Tables(0).Rows(0).Item("HLevel"))
            ' Same status rule as FnKeyvaldtn: "0" from Fn_sSelHlevelBr yields V012 and status
            ' "0", anything else "-1".
            StrLclRet = objDAL.Fn_sSelHlevelBr(struniqueid, strHLevel)
            If StrLclRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"))
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colResult, DSObj, strerrmsg)

            Return StrRet
        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Checks BrID through Fn_schkBranch. On a "0" it builds message V023 around the caption that
    ''' ScrXmlCaption gives for field BrId of SAM_tBrMst.
    ''' </summary>
    Public Function FnChkBranch(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim DSObj As DataSet
            Dim retval As Integer
            Dim Struserid, strerr, strchkbranch As String
            Dim StrRet(2), StrLclRet(2) As String
            Dim StrResult As String
            Dim ColMsgParam As Collection
            Dim strCaption, StrMsg, Strmsgparam As String
            Dim strBrId As String
            Dim DTObj As DataTable
            DSObj = New DataSet
            objxml.FuncGetXMLString(strxml, colResult, DSObj, strerrmsg, _ScrXmlSchema)
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strBrId = CStr(DSObj.Tables(0).Rows(0).Item("BrID"))
            Dim Table As String = "SAM_tBrMst"
            Dim field As String = "BrId"
            StrLclRet = objDAL.Fn_schkBranch(struniqueid, strBrId)
            If StrLclRet(0) = "0" Then
                ' FnAssgnMsgParam places this caption into the V023 resource text, so the message
                ' names the field the way the screen labels it.
                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Table, field)
                StrResult = objttdev.FNReadResource("V023", strlang, "MSG")
                StrMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrResult)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsg)
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colResult, DSObj, strerrmsg)

            Return StrRet
        Catch
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Set(Value As String)
            _ScrXmlCaption = Value
        End Set
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
    End Property
    Public Property ScrXmlSchema() As String
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
    End Property
End Class
