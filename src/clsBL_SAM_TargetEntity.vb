#Region "Namespace"
Imports System.DirectoryServices
Imports THEMEPROCBSFRW.FRW.CBS_Config
Imports THEMEPROCBSFRW.FRW.DALCommon
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Globalization
#End Region

''' <summary>
''' Key and record checks for monthly branch targets. Results and messages are held in instance
''' fields that are reused between calls, so each method resets what it relies on.
''' </summary>
Public Class clsBL_SAM_TargetEntity

#Region "Global Variable"

    Private objTxn As New DAComCon              'Class Instance for transaction
    Private objBConfg As New CBS_Config                  'Class Instance for  property variable Connection String
    Private objBLVldn As New clsBLBusnValidation     'Class Instance for clsBLBusnValidation Class
    Private objTTDepr As New StrManip  'Class Instance for StrManip Class
    Private objXMLMsg As New clsXMLMessage              ''Class Instance for clsXmlMessage Class
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Dim ObjDALComm As New DAL_SAMCommon
    Dim objdal As New clsDAL_SAM_TargetEntity
    Dim objBSyGen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN ''Class Instance for clsTHEMEPROCBSGEN Class
    Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private _ScrXmlSchema As String     'Variable to execute XML string
    Private dsOM As Data.DataSet
    Private DsRes As DataSet        'Data set used to get value from gridview
    Private ColnEntVar() As Collection
    Private strerrmsg As String     'Variable used for error message
    Private strScrID As String      'Variable used for Screen ID
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private strmode As String       'Variable used for mode
    Private strerrmsg1 As String    'Variable used for Error msg
    Private _ScrXmlCaption As String    'Variable to call XML Caption
    Private BlnResult As Boolean
    Private strrec(0) As String
    Private strcust(2) As String
    Private strrelivedt As String   'Variable used for relived date
    Private strOprtnID As String    'Variable used operator ID
    Private strAssetID As String    'Variable used for asset ID
    Private StrcusBr As String      'Variable used for BR ID
    Private strLang As String       'Variable used for language
    Private StrMsgParam As String   'This is used to get the message
    Private StrFldNm As String      'This is used to get the fields value
    Private StrtblNm As String      'This is used to get table name
    Private strDDCNo As String      'This is used to DDN No
    Private strBusnsDt As String    'This is used to get the business date
    Private strMonth As String      'This is used to get Month

#End Region
#Region "Public Function"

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

    '******************************************************************************
    '
    'Function              : FnKeyFiledValdtion
    'Parameter             : 
    'Purpose               : This is used to validate key field details
    'Arguments             : 
    'Returns               : 
    'Date of Creation      : Jul-4-2011
    'Modification Log      :
    '
    ' *****************************************************************************
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Try
            Dim strTargetID As String
            Dim strCurAcctID As String
            Dim ArrRec(0) As String
            Dim strMnuID As String
            Dim strBrId As String
            Dim StrUsrBrId As String
            ' The status array is a field shared with earlier calls, so it is reset to "-1"
            ' (passed) before any check runs.
            strLclRet(0) = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            ' Only the first row of SAM_tTargetEnt is read; a missing table or row throws before
            ' any check.
            strTargetID = dsOM.Tables("SAM_tTargetEnt").Rows(0).Item("TargetID")
            ' strmode and strOPRTN both hold evOprtnTag.
            strmode = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            StrUsrBrId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBrId = dsOM.Tables("SAM_tTargetEnt").Rows(0).Item("BrId")
            ' The branch must be valid for the user's own branch and menu. On failure the method
            ' returns at once with strLclRet, its element 1 the V012 message, skipping the mode
            ' checks and the reply XML build.
            BlnResult = ObjDALComm.FnIsValidBrId(strUnqID, strBrId, StrUsrBrId, strMnuID)
            If BlnResult = False Then
                strLclRet(0) = "0"
                StrMsgParam = objTTDepr.FNReadResource("V012", strLang, "MSG")
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", StrMsgParam, "")
                strLclRet(1) = strerrmsg
                Return strLclRet
            End If
            ' For a new record (N), FnValidCheck returning "1" means the target already exists, so
            ' V023 is raised with the Month caption.
            If strmode = "N" Then
                ArrRec = objdal.FnValidCheck(strUnqID, strTargetID)
                If ArrRec(0) = "1" Then
                    StrFldNm = "Month"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "INS_tTargetEnt", StrFldNm)
                    strerrmsg1 = objTTDepr.FNReadResource("V023", strLang, "MSG")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    strLclRet(0) = "0"
                End If
            End If
            ' For M and V the target must already exist; an empty first element from FnValidCheck
            ' raises V002.
            If strmode = "M" Or strmode = "V" Then
                ArrRec = objdal.FnValidCheck(strUnqID, strTargetID)
                If ArrRec(0) = "" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "INS_tTargetEnt", "Month")
                    strerrmsg1 = objTTDepr.FNReadResource("V002", strLang, "MSG")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    strLclRet(0) = "0"
                End If
            End If
            ' Copies the local status into StrRet, the array actually returned.
            If strLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ''*** Send output back on pRetXML in the XML format
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function

    '******************************************************************************
    '
    'Function              : FnRecordValdtion
    'Parameter             : 
    'Purpose               : This function  is used to Record validation
    'Arguments             : 
    'Returns               : 
    'Date of Creation      : Jul-4-2011
    'Modification Log      :
    '
    ' *****************************************************************************
    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Try
            Dim StrStDt As String, StrBrId As String, StrID As String
            Dim StrFldNm As String, StrClntId As String
            Dim StrBusDate As String
            Dim StrRetPra(2) As String
            Dim RetStr(0) As String
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Both branch arguments come from the branch column and both month and business-date
            ' arguments from BusnsDt. DataTable column lookup falls back to a case-insensitive
            ' match, so BrId and BrID resolve to the same column.
            StrBrId = dsOM.Tables("INS_tTargetEnt").Rows(0).Item("BrId")
            strMonth = dsOM.Tables("INS_tTargetEnt").Rows(0).Item("BusnsDt")
            strBusnsDt = dsOM.Tables("INS_tTargetEnt").Rows(0).Item("BusnsDt")
            StrcusBr = dsOM.Tables("INS_tTargetEnt").Rows(0).Item("BrID")


            RetStr = objdal.FnChkValidID(strUnqID, StrBrId, strBusnsDt, strMonth, StrcusBr)
            ' Status codes invert here. FnChkValidID returning "0" means valid and yields "-1".
            ' Any other value yields "0" with a V002 message on the BusnsDt caption; for example,
            ' DAL "1" gives the caller "0".
            If RetStr(0) <> "0" Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "INS_tTargetEnt", "BusnsDt")
                StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgParam, "")
                RetStr(0) = "0"
                RetStr(1) = strerrmsg
            Else
                RetStr(0) = "-1"
            End If

            ''*** Send output back on pRetXML in the XML format
            RetStr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
            Return RetStr
        Catch
            Throw
        End Try
    End Function
#End Region
End Class
