Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBS.DAL_BankSetting
Imports System.Globalization

''' <summary>
''' Bank setting rules. Helper objects and working fields live per instance, and caption and schema
''' XML are set through the properties.
''' </summary>
Public Class BL_BankSetting

    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objBConfg As New THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
    Private objBLVldn As New clsBLBusnValidation
    Private objTTDepr As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' The True argument lets the Windows user's overrides for this culture apply when it is the
    ''' current user culture. Number and date formats read through it can therefore differ between
    ''' machines.
    ''' </summary>
    Private Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Private ObjDALComm As New DAL_SAMCommon
    Private objdal As New DAL_BankSetting
    Private objBSyGen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private _ScrXmlSchema As String

    ''' <summary>
    ''' Replaced with a new DataSet on each FnParsed call and shared, with ColnEntVar and strerrmsg,
    ''' between its two XML calls.
    ''' </summary>
    Private dsOM As DataSet
    Private DsRes As DataSet
    Private ColnEntVar() As Collection

    Private strerrmsg, strScrID, strOPRTN, strBusnDt As String
    ''' <summary>
    ''' StrRet is returned by reference, so every caller of FnParsed gets the same array and a later
    ''' call overwrites an earlier result.
    ''' </summary>
    Private StrRet(0 To 2), StrLclRet(0 To 2) As String

    Private strmode As String
    Private strerrmsg1 As String
    Private _ScrXmlCaption As String
    Private BlnResult As Boolean

    Private strrec(0 To 0) As String
    Private strcust(0 To 2) As String
    Private strrelivedt As String
    Private strOprtnID As String
    Private strAssetID As String
    Private StrcusBr As String
    Private strLang As String
    Private StrMsgParam As String
    Private StrFldNm As String
    Private StrtblNm As String
    Private strDDCNo As String
    Private strBusnsDt As String
    Private strMonth As String

    ''' <summary>
    ''' Holds the schema string that FnParsed hands to the XML parser, so it must be set before
    ''' either validation function is called.
    ''' </summary>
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
    ''' Passes only XMLStr on to FnParsed, so for the same XML it returns the same array as
    ''' FnRecordValdtion.
    ''' </summary>
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Return FnParsed(XMLStr)
    End Function

    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Return FnParsed(XMLStr)
    End Function

    Private Function FnParsed(ByVal XMLStr As String) As String()
        Try
            ' A fresh DataSet keeps tables from a previous request out of this parse.
            dsOM = New DataSet
            ' The same ColnEntVar, dsOM and strerrmsg go on to FuncSetXMLString, so whatever this
            ' call leaves in them shapes the returned string.
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Element 0 is always "-1" on a normal return, and element 1 carries the string from
            ' FuncSetXMLString.
            StrRet(0) = "-1"
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
