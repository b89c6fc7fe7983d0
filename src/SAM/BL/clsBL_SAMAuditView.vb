#Region "Namespace"
Imports WELNONO.SAM.DAL
Imports THEMEPROCBSFRW.FRW.DALCommon
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports System.Resources



#End Region
Namespace SAM.BL
''' <summary>
''' Business checks for the audit view screen. Language and the running error message are instance
''' fields, so one instance serves one request at a time.
''' </summary>
Public Class clsBL_SAMAuditView

#Region "Variables"
    Private objErr As New ErrorHandler      'Error Handling object Initialised
    Private objDAL As New clsDAL_SAMAuditView       'Class Instance Initialised
    Private P_CnStr As String   'Connection String
    Private _ScrXmlSchema As String   'Variable Executes the Schema
    Private P_strType As String 'Variable to to store XML Value
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS        'Class Instance Initialised
    Private objxml As New clsXMLMessage     'Class Instance Initialised
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN      'Class Instance Initialised
    Private objttdev As New StrManip        '    Class Instance Initialised
    Private strerrmsg As String     'Variable to Store error message contained in the XML object Document
    Private strscreen As String   'Variable Decalared to Store the Screen
    Private strcrtdby As String   'Variable Decalared to Store the value of created by
    Private strcrtddt As String   'Variable Decalared to Store the value of created date
    Private intResult As Integer  'Variable Decalared to Store the result of data set
    Private struniqueid As String   'Variable Decalared to Unique Variables
    Private _ScrXmlCaption As String   'Variable to Store the screen's caption XML
    Private strMnuId As String     'Variable Decalared to Menu ID
    Private mode As String  'Variable to Pass the Operation
    Private strlang As String   'Variable to PAss Language Values
#End Region


#Region "BL Function To avoid the execution of user interface functions"
    ''*****************************************************************************
    ''Function Name		    : FuncInitComp																			
    ''Type			        : Function																							
    ''Purpose		        : to avoid the execution of user interface functions										
    ''Module	    		: Corporate Actions														
    ''Screen                : DEC_sCA_VIEW
    ''Arguments				                
    ''Date of Creation	    : 18-Jan-2010																									
    ''Modification Log	    : Description of modifications made									
    ''         No.	       Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FuncInitComp()
        ' Forwards to the DAL initialiser; any exception is rethrown unchanged with its stack
        ' trace.
        Try
            objDAL.FuncInitComp()
            Exit Function
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "BL Function To select Audit details "
    ''*****************************************************************************
    ''Function Name		    : FuncSelectDetails																		
    ''Type			        : Function																							
    ''Purpose		        : Function To select Audit details							
    ''Module	    		: CA															
    ''Screen                : BR_sAuditList
    ''Arguments				: UniqueId,values   
    ''Date of Creation	    : 18-Jan-2010																								
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal strBrId As String, ByVal strBrName As String, ByVal strBusnsDt As String) As String
        ''Unused Code
    End Function
#End Region

#Region "Function to check AuditView criteria BL"
    ''*****************************************************************************
    ''Function Name		    : FnChkValidAuditBL																		
    ''Type			        : Function																							
    ''Purpose		        : Function to select the FnChkValidAuditBL												
    ''Module	    		: CA														
    ''Screen                : BR_sAuditList
    ''Arguments				: strxml,struniqueid   
    ''Date of Creation	    : 18-Jan-2010																									
    ''Modification Log	    : Description of modifications made									
    ''         No.	Date   Desc of Change   Author                               
    ''*****************************************************************************
    Public Function FnChkValidAuditBL(ByVal strxml As String, ByVal struniqueid As String) As String()
        ' Returns a three-slot array. Element 0 is "0" when the check failed and "-1" when it
        ' passed. Element 1 carries the reply XML with any appended message.
        Dim ocolEntity() As Collection
        Dim intRes As Integer
        Dim strUserId As String
        Dim strResId As String
        Dim DsRes As DataSet
        Dim strRet(2) As String
        DsRes = New DataSet
        Dim ObjAud(2) As String
        Try
            strRet(0) = "-1"
            ' ScrXmlSchema must be set before this call, because the request XML is parsed against
            ' it into the entity collection and DsRes.
            objxml.FuncGetXMLString(strxml, ocolEntity, DsRes, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ocolEntity, "evUsrBrwLang")
            ' Only the first row of SAM_tAudit is read. A missing or empty table throws, and a
            ' DBNull value fails the conversion to String.
            strUserId = DsRes.Tables("SAM_tAudit").Rows(0).Item("UserId")
            strResId = DsRes.Tables("SAM_tAudit").Rows(0).Item("ResId")
            ' The request passes if either UserId or ResId is given. V017 is added, in the user's
            ' browser language, only when both are empty.
            If Len(strUserId) < 1 And Len(strResId) < 1 Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                strRet(1) = strerrmsg
                strRet(0) = "0"
            End If
            ' Folds any status other than "0" into "-1", so callers see just these two codes.
            If strRet(0) = "0" Then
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
#End Region

#Region "Schema Properties"
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Schema used to parse every incoming request; set it before calling the checks.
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
