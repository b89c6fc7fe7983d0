' Validates an upload record and holds the caption and schema XML for an upload screen's business
' layer. FnRecValdtn takes its outcome from class fields rather than from its arguments. StrLclRet
' supplies a status and a message, and strretval selects between the codes. It hands back the
' shared StrRet array with the status code in element 0. The two properties only store and return
' strings.
Imports System.Collections.ObjectModel
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Object
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_SysAdmin
Imports WELNONO.WELNONOGEN
Namespace BL_SysAdmin
Public Class BL_ROIUpload

    Private objDAL As New DAL_ECSUpload
    Private IntResult As Integer
    ''' <summary>
    ''' Each array has upper bound 2, so it holds three elements, indices 0 to 2.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New clsXMLMessage
    Dim strerrmsg, strerrmsg1 As String
    Dim strMnuId As String
    Dim StrMsgParam As String
    Dim CusId As String
    Dim Brid As String
    Dim str As String
    Dim retval As String
    ''' <summary>
    ''' Starts at "-1"; FnRecValdtn reports "0" only when this holds some other value.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim objxml As New clsXMLMessage
    Dim strcrtdby, strcrtddt As String, strlang As String
    Private mode As String
    Dim objdb As New DataAccess
    Dim objthedll As New StrManip
    Dim objbnksysgen As New clsWELNONOGEN

    Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
        Dim Retval As Boolean
        Dim StrMsgParam As String
        Dim Err As System.Exception
        Dim StrSuccCd As String
        Dim errTyp As String, CaptionFile As String
        Try
            dsOM = New DataSet
            Dim objMISGENDAL As New DAL_SAMCommon
            ' When the first element of StrLclRet equals 1, its message slot is copied into
            ' StrRet(1) and intretval becomes 1; otherwise intretval becomes -1 and StrRet(1)
            ' keeps whatever an earlier call left there.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = -1
            End If
            ' Mapping: intretval -1 with strretval "-1" gives "-1", and intretval 1 with strretval
            ' "-1" gives "1". Any other strretval gives "0". The array returned is the field
            ' itself, so a later call overwrites what an earlier caller holds.
            If (intretval = -1 And strretval = "-1") Then
                StrRet(0) = "-1"
                Return StrRet
            ElseIf (intretval = 1 And strretval = "-1") Then
                StrRet(0) = "1"
                Return StrRet
            Else
                StrRet(0) = "0"
                Return StrRet
            End If
        Catch Err
            ' A bare Throw passes the exception on with its original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Plain get and set over _ScrXmlSchema, with no checks on assignment.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Private _ScrXmlSchema As String

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Private _ScrXmlCaption As String

End Class
End Namespace
