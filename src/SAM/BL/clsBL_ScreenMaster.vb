#Region "Namespace"
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WELNONO.SAM.DAL
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
#End Region
Namespace SAM.BL
''' <summary>
''' Checks for the screen master: whether a screen ID exists and is approved, and whether a screen
''' or product ID in the request is valid. Language, mode and the running message are instance
''' fields, so one instance serves one request at a time.
''' </summary>
Public Class clsBL_ScreenMaster
    'EventLog and Errorlog
#Region "Varaiales"
    Dim objErr As New ErrorHandler      'Error Handling object Initialised
    Dim objDAL As New clsDAL_ScreenMaster       'Class Instance Initialised
    Dim P_CnStr As String   'Connection String
    Dim _ScrXmlSchema As String    'Variable Executes the Schema
    Dim P_strType As String 'Variable to to store XML Value
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS        'Class Instance Initialised
    Dim objxml As New clsXMLMessage         'Class Instance Initialised
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN  'Class Instance Initialised
    Dim objttdev As New StrManip    'Class Instance Initialised
    Dim DSObj As Data.DataSet
    Dim objds As Data.DataSet
    Dim DRSQL As SqlDataReader  ' Used to Read the Values of sql Values
    Dim DROLE As OleDb.OleDbDataReader  'Used to Read the Values of role Values
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim objdalcom As New ClsCommon
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Dim strerrmsg As String     'Variable to Store error message contained in the XML object Document
    Dim strscreen As String   'Variable Decalared to Store the Screen
    Dim strcrtdby As String   'Variable Decalared to Store the value of created by
    Dim strcrtddt As String   'Variable Decalared to Store the value of created date
    Dim intResult As Integer  'Variable Decalared to Store the result of data set
    Dim struniqueid As String   'Variable Decalared to Unique Variables
    Dim mode As String  'Variable to Pass the Operation
    Dim strlang As String   'Variable to PAss Language Values
    Private _ScrXmlCaption As String   'Function to Execute Schema With Value

#End Region

#Region "BL Function To avoid the execution of user interface functions"
    ''*****************************************************************************
    ''Function Name		    : FuncInitComp																			
    ''Type			        : Function																							
    ''Purpose		        : to avoid the execution of user interface functions								
    ''Module	    		: Attributes														
    ''Screen                : SM_sSAM_ScrAuth
    ''Arguments				                
    ''Date of Creation	    : 18-Jan-2010																						
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FuncInitComp()
        ' Forwards to the DAL initialiser; exceptions are rethrown unchanged.
        Try
            objDAL.FuncInitComp()
            Exit Function
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "BL function Screen ID"
    ''*****************************************************************************
    ''Function Name		    : FnViewRecordValidation									
    ''Parameter				: UniqueId,Strxml,struniqueid	
    ''Purpose		        : to check given scree id is  new or existing		
    ''Date of Creation	    : 18-Jan-2010																							
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FnViewRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        ' Element 0 is "0" when the screen is unknown or unapproved, else "-1". Element 1 holds
        ' the raw accumulated message, not reply XML. Elements 2 and 3 stay Nothing.
        Dim ColArray() As Collection
        Try
            Dim DsScreen As New DataSet        ' Holds Dataset 
            Dim ArrRec(3) As String
            Dim Flag As Boolean
            Dim ScrId As String

            objxml.FuncGetXMLString(Strxml, ColArray, DsScreen, strerrmsg, _ScrXmlSchema)
            ' Reads ScrId from the first row of the first table, whatever that table is named; a
            ' request with no rows throws here.
            ScrId = DsScreen.Tables(0).Rows(0).Item("ScrId")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColArray, "evUsrBrwLang")

            ' Starts as passed; each failing check below sets it to "0".
            ArrRec(0) = "-1"
            Flag = IsScreenId(UniqueId, ScrId)            'Function Call

            ' An unknown screen gets V002 with the ScrId caption of SAM_tScrMst.
            If Flag = False Then                          'Check wheater screen is new or existing
                ArrRec(0) = "0"
                Dim tablename As String
                tablename = "SAM_tScrMst"
                Dim strFLDNm As String
                Dim strerrmsg1 As String
                Dim StrMsgParam As String
                strFLDNm = "ScrId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tablename, strFLDNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgParam, "")
            End If

            ' VB And evaluates both sides, so IsValidScreenId queries the DAL even when Flag is
            ' False. The Flag test only stops a second message for a screen already reported as
            ' unknown.
            If Flag = True And IsValidScreenId(UniqueId, ScrId) = False Then  'Check wheater screen is already approved 2nd layer to delete,authorize,view Unapproved record
                ArrRec(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P019", "PROCESS", objttdev.FNReadResource("P019", strlang, "MSG"), "")
            End If

            ArrRec(1) = strerrmsg
            Return ArrRec
        Catch

            Throw
        End Try
    End Function

    ''*****************************************************************************
    ''Function Name		    : IsScreenId										   
    ''Parameter				: uniqueid,Strxml,struniqueid
    ''Purpose		        : to check a new screen with the given id		
    ''Date of Creation	    : 18-Jan-2010																							
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Private Function IsScreenId(ByVal UniqueId As String, ByVal ScrId As String) As Boolean
        ' The caller reads False as no screen with this ID. A fresh DAL instance is used rather
        ' than the shared objDAL.
        Try
            Dim objSmrDAl As New clsDAL_ScreenMaster
            Return objSmrDAl.FnRecords(UniqueId, ScrId)       ''Function Call
        Catch Ex As Exception
            Throw
        End Try

    End Function

    ''*****************************************************************************
    ''Function Name		    : IsValidScreenId										   
    ''Parameter				: uniqueid,Strxml,struniqueid
    ''Purpose		        : to check screen  id already approved		
    ''Date of Creation	    : 18-Jan-2010																							
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Private Function IsValidScreenId(ByVal UniqueId As String, ByVal ScrId As String) As Boolean
        ' The caller reads False as the screen not yet approved, which raises P019.
        Try
            Dim objSmrDAl As New clsDAL_ScreenMaster
            Return objSmrDAl.FnApprovedRecords(UniqueId, ScrId)       ''Function Call
        Catch Ex As Exception
            Throw
        End Try

    End Function

#End Region

#Region "BL function to select Screen Master details"
    ''*****************************************************************************
    ''Function Name		    : FuncSelectDetails																		
    ''Type			        : Function																							
    ''Purpose		        : Function To select Screen Master details							
    ''Module	    		: ScreenMaster													
    ''Screen                : SM_sSAM_ScrAuth
    ''Arguments				: UniqueId,values   
    ''Date of Creation	    : 18-Jan-2010																			
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author               
    ''*****************************************************************************
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal values As String) As String
        ' Passes the request straight to the DAL and returns its string unchanged.
        Try
            ''Function Call
            Return objDAL.FuncSAM_sSelScrMstDet(uniqueid, values)
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "BL Schema function"

    ''' <summary>
    ''' Schema used to parse every incoming request; set it before calling any check.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''*****************************************************************************
    ''Function Name		    : FnChkScreen																		
    ''Type			        : Function																							
    ''Purpose		        : To check given screen								
    ''Module	    		: Attribute														
    ''Screen                : SC_sAssetDet 
    ''Arguments				: strxml,struniqueid   
    ''Date of Creation	    : 18-Jan-2010																								
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FnChkScreen(ByVal StrUniqueId As String, ByVal strxml As String) As String()
        ' Element 0 is "0" when Fn_schkAsset reports "0" for the screen ID, else "-1". Element 1
        ' is the reply XML with any V023 message.
        Dim ocolEntity() As Collection
        Dim intRes As Integer
        Dim strScrId As String
        Dim DsRes As DataSet
        Dim strRet(2) As String
        Dim StrFldNm As String
        DsRes = New DataSet
        Dim ObjScr(2) As String
        Dim StrMsgParam As String
        Dim strerrmsg1 As String
        Dim StrtblNm As String
        Try
            objxml.FuncGetXMLString(strxml, ocolEntity, DsRes, strerrmsg, _ScrXmlSchema)
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evOprtnTag")
            ' Column lookup falls back to a case-insensitive match, so ScrID finds a ScrId column.
            ' Only the first row of the first table is read.
            strScrId = DsRes.Tables(0).Rows(0).Item("ScrID")

            ''strRet is the holding variable for function return value
            StrtblNm = "SAM_tScrMst"
            StrFldNm = "ScrId"
            ObjScr = objDAL.Fn_schkAsset(StrUniqueId, strScrId)
            If ObjScr(0) = "0" Then
                strRet(0) = "0"
                intResult = 0
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V023", strlang, "MSG")
                StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam, "")
                ObjScr(1) = strerrmsg
            End If
            ' Status follows ObjScr(0) directly, so a "0" from the DAL means failure here.
            If ObjScr(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If
            ''*** Send output back on pRetXML in the XML format
            strRet(1) = objxml.FuncSetXMLString(ocolEntity, DsRes, strerrmsg)
            Return strRet
        Catch
            Throw
        End Try

    End Function

    ''*****************************************************************************
    ''Function Name		    : FnKeyvaldtn																		
    ''Type			        : Function																							
    ''Purpose		        : To check given product is exist or not already
    ''Module	    		: Attribute														
    ''Screen                : SC_sAssetDet 
    ''Arguments				: strxml,struniqueid   
    ''Date of Creation	    : 18-Jan-2010																								
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FnKeyvaldtn(ByVal StrUniqueId As String, ByVal strxml As String) As String()
        ' Validates the screen ID for most modes and the product ID for NC and GC. Element 0 is
        ' "0" on failure and "-1" otherwise; element 1 is the reply XML.
        Dim ocolEntity() As Collection
        Dim intRes As Integer
        Dim strScrId As String
        Dim DsRes As DataSet
        Dim strRet(2) As String
        Dim StrFldNm As String
        DsRes = New DataSet
        Dim ObjScr(2) As String
        Dim StrCombKey As String
        Dim strchk As String
        Dim StrMsgParam As String
        Dim strerrmsg1 As String
        Dim StrtblNm As String
        Try
            objxml.FuncGetXMLString(strxml, ocolEntity, DsRes, strerrmsg, _ScrXmlSchema)
            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evOprtnTag")
            ' An empty or unknown operation tag also takes this branch, so such a request must
            ' carry a ScrId in SAM_tScrMst.
            If mode <> "NC" And mode <> "GC" Then
                strScrId = DsRes.Tables("SAM_tScrMst").Rows(0).Item("ScrId")
                StrtblNm = "SAM_tScrMst"
                StrFldNm = "ScrId"
                ObjScr = objdalcom.Fn_sChkValidScrId(StrUniqueId, strScrId)
                If ObjScr(0) = "0" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                    StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgParam, "")
                    ObjScr(1) = strerrmsg
                    strRet(0) = "0"
                End If
            ElseIf mode = "GC" Or mode = "NC" Or mode = "MC" Then
                strScrId = ""
                ' The product ID is read from the PrdID column of SAM_tScrMst and checked through
                ' strScrId, which is reused to hold it.
                strScrId = DsRes.Tables("SAM_tScrMst").Rows(0).Item("PrdID")
                StrtblNm = "SAM_tScrMst"
                StrFldNm = "PrdID"
                ObjScr = objdalcom.Fn_sChkvalidProduct(StrUniqueId, strScrId)
                If ObjScr(0) = "0" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                    StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgParam, "")
                    ObjScr(1) = strerrmsg
                    strRet(0) = "0"
                End If
            End If
            ' A "0" in the first element from either DAL check marks failure; any other value
            ' passes.
            If ObjScr(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If
            ''*** Send output back on pRetXML in the XML format
            strRet(1) = objxml.FuncSetXMLString(ocolEntity, DsRes, strerrmsg)
            Return strRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Field labels for the validation messages are read from this caption XML; set it before any
    ''' check that reports a field.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
#End Region

End Class
End Namespace
