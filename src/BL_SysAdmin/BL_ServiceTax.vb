' Turns a stored DAL result pair into a status for the caller. FnRecValdtn creates a DataSet and a
' DAL_SAMCommon object, then reads StrLclRet, a field this method does not set. It writes the
' outcome into the StrRet field and returns that field. strretval is assigned only at its
' declaration in this class, so the status is "1" when StrLclRet(0) equals 1 and "-1" otherwise.
' ScrXmlSchema and ScrXmlCaption only store text.
Option Explicit On

Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
Imports THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
Imports TTDataAccess.FRW.TTDataAccess.DataAccess
Imports THEMEPROCBS.DAL_SysAdmin
Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTAuditLog.AuditLog
Imports THEMEPROCBS.DAL_CommonFunctions.DAL_SAMCommon
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Sql

Namespace BL_SysAdmin
Public Class BL_ServiceTax
    Private objDAL As New DAL_SweepInOut
    Private IntResult As Integer
    ''' <summary>
    ''' StrRet is an array field returned by reference, so every call hands back the same array.
    ''' Element 1 keeps its earlier value when the status is "-1".
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str, CusId, Brid As String
    Dim retval As String
    ''' <summary>
    ''' Every status branch below tests this against "-1". A "0" status needs a different value
    ''' here.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strMnuId, strcrtdby, strcrtddt, strlang, mode As String
    Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
        Try
            dsOM = New DataSet
            Dim objdisp As New DAL_SAMCommon
            ' The string is converted to a number for this comparison. Non-numeric text throws, and
            ' the Catch passes it on.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = -1
            End If

            ' Example: StrLclRet = {"1","msg"} sets intretval to 1 and returns {"1","msg"}.
            ' StrLclRet(0) = "2" sets intretval to -1 and returns status "-1".
            If intretval = -1 And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = 1 And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Within this class, only the two property accessors read _ScrXmlSchema and _ScrXmlCaption.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
    End Property
    Public Property ScrXmlCaption() As String
        Set(Value As String)
            _ScrXmlCaption = Value
        End Set
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
    End Property

End Class
End Namespace
