' Runs server-side checks on a branch record submitted as XML. Each check parses the XML into a
' dataset and a collection of environment values, reads one key from the first data row, and asks
' the branch data-access object about it. When the answer is "0", it appends a localised
' validation message. Every check returns a string array: element 0 is "0" when a message was
' added and "-1" otherwise, and element 1 is the XML rebuilt from the parsed data and the message
' text. Set ScrXmlSchema and ScrXmlCaption before calling the checks that read them.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONO.SAM.DAL
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess.FRW.clsiRecord

Namespace SAM_BL
Public Class clsBL_BranchEntity
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New SAM.DAL.clsDAL_BranchEntity
    Dim P_CnStr As String
    Dim P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Private _ScrXmlSchema As String
    Dim objxml As New clsXMLMessage
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    ''' <summary>
    ''' Environment values parsed from the request XML. Each check refills it, then reads entries
    ''' such as the browser language tag from it.
    ''' </summary>
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    ''' <summary>
    ''' Validation message text that is passed into the XML parser and extended by
    ''' FuncAppendMessage. Because it is a field, it stays on the instance between checks.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim mode As String
    ''' <summary>
    ''' Shared by every check on this instance; each check reads it from evUsrBrwLang.
    ''' </summary>
    Dim strlang As String
    Private _ScrXmlCaption As String
#Region "Branch Key Value Validation"
    ''' <summary>
    ''' Checks the value in the BrID column of the first row. Example: if Fn_sSelBrName returns
    ''' element 0 = "0", V012 is appended and the result is {"0", rebuilt XML}; any other value
    ''' gives {"-1", rebuilt XML}. The dataset needs at least one table with one row, or the row
    ''' lookup throws.
    ''' </summary>
    Function FnKeyvaldtn(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim ds As New DataSet
            Dim StrRet(2), StrLclRet(2) As String
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            Dim strbrid As String = ds.Tables(0).Rows(0)("BrID")
            StrLclRet = objDAL.Fn_sSelBrName(struniqueid, strbrid)
            If StrLclRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' This replaces the element 1 value set above, so callers receive XML built from the
            ' dataset, the environment collection and the message text, not the raw message.
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function
#End Region
#Region "Checking filed lvl"
#End Region
#Region "Branch entity Checking "

#End Region
#Region "Head level Validation "
    ''' <summary>
    ''' Same flow as FnKeyvaldtn, but keyed on the HLevel column and checked through
    ''' Fn_sSelHlevelBr. The parser gets an empty schema instead of ScrXmlSchema. The screen, user,
    ''' date, language and operation tag are also copied into instance fields.
    ''' </summary>
    Function FnHlevelvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet
            Dim StrLclRet(2), StrRet(2), strhlevel As String
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, "")
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strhlevel = ds.Tables(0).Rows(0)("HLevel")
            StrLclRet = objDAL.Fn_sSelHlevelBr(struniqueid, strhlevel)
            If StrLclRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "Parent branch validation"

#End Region

#Region "Check branch existing in WELNONOM_BrMst"
    ''' <summary>
    ''' Checks BrID through Fn_schkBranch. On a "0" answer it builds V023 from the caption of field
    ''' BrId in table SAM_tBrMst, read from ScrXmlCaption and merged into the V023 resource text, so
    ''' the message names the field by its caption.
    ''' </summary>
    Function FnChkBranch(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim ds As New DataSet
            Dim StrRet(2), StrLclRet(2), strbrid As String
            Dim StrFldNm, StrtblNm, StrMsgParam, strerrmsg1 As String
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strbrid = ds.Tables(0).Rows(0)("BrID")
            StrtblNm = "SAM_tBrMst"
            StrFldNm = "BrId"
            StrLclRet = objDAL.Fn_schkBranch(struniqueid, strbrid)
            If StrLclRet(0) = "0" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V023", strlang, "MSG")
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam, "")
                ' The message goes into StrLclRet(1). The caller still gets it, because element 1
                ' of the result comes from the rebuilt XML below.
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "Accessor"
    ''' <summary>
    ''' Caption XML that FnChkBranch reads to label the BrId field in its V023 message.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Schema passed to the XML parser by FnKeyvaldtn and FnChkBranch; FnHlevelvaldtn passes an
    ''' empty schema instead.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
#End Region
End Class
End Namespace
