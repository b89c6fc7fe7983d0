' Returns a record-validation result as a string array holding a status and an optional message,
' and keeps the screen schema and caption XML strings. FnRecValdtn does not use its parameters.
' Its status comes only from the fields StrLclRet and strretval. In this class strretval is never
' reassigned from "-1", so the status is "1" when StrLclRet(0) equals 1 and "-1" otherwise.
#Region " IMPORT "
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.DBNull
Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW
Imports System.Xml.XPath
Imports System.Xml.Serialization

Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTValidateNotNull
Imports WELNONOFRW.FRW.TTSQLFactory
Imports WELNONOFRW.FRW.TTExceptionManager

Imports TTDataAccess.FRW.TTDataAccess

Imports WELNONO.DAL_SysAdmin

Imports WELNONO.DAL_SAMCommon


#End Region

Namespace BL_SysAdmin
Public Class BL_RefinUpload

#Region " DECLARATIONS "

  Private objDAL As New DAL_ECSUpload
  Private IntResult As Integer
  ''' <summary>
  ''' FnRecValdtn returns this field itself, so every call yields the same array, and slot 1 retains
  ''' any message an earlier call put there.
  ''' </summary>
  Private StrRet(2) As String
  Private StrLclRet(2) As String
  Private dsOM As DataSet
  Private colParam As Collection
  Private ColnEntVar() As Collection
  Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
  Private strerrmsg As String
  Private _ScrXmlSchema As String
  Private _ScrXmlCaption As String
  Private str As String
  Private CusId, Brid As String

  Private retval As String
  ''' <summary>
  ''' Set to "-1" at creation. FnRecValdtn reports "0" only if this differs from "-1".
  ''' </summary>
  Private strretval As String = "-1"
  Private intretval As Integer
  Private StrMsgParam As String
  Private strerrmsg1 As String
  Private strMnuId As String
  Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
  Private strcrtdby As String
  Private strcrtddt As String
  Private strlang As String
  Private mode As String
  Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
  Private objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
  Private objbnksysgen As New WELNONOGEN.clsWELNONOGEN


#End Region

#Region " FUNCTION TO VALIDATE THE RECORD "

  Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
    Try

      Dim ObjCCM As DAL_SAMCommon
      Dim blnIsLogicalCur, blnIsTransCur As Boolean
      Dim strLogicalCur, strTransCur, strPrdId, strBrId, strCntrlId, strLedId, strSubLedid As String

      dsOM = New DataSet
      ObjCCM = New DAL_SAMCommon

      ' StrLclRet(0) is compared numerically with 1 under late conversion, so "1" or "1.0" match.
      ' A match copies StrLclRet(1) into slot 1.
      If StrLclRet(0) = 1 Then
        StrRet(1) = StrLclRet(1)
        intretval = 1
      Else
        intretval = -1
      End If

      ' Example: a value numerically equal to 1 gives intretval 1 and status "1"; anything else
      ' gives status "-1".
      If intretval = -1 And strretval = "-1" Then
        StrRet(0) = "-1"
      ElseIf intretval = 1 And strretval = "-1" Then
        StrRet(0) = "1"
      Else
        StrRet(0) = "0"
      End If

      Return StrRet

    Catch ex As Exception

      ' Rethrows as is, preserving the stack trace.
      Throw

    End Try

  End Function

#End Region

#Region " Schema & Caption - ScrXmlSchema & ScrXmlCaption "

  Public Property ScrXmlSchema() As String
    Get
      Return _ScrXmlSchema
    End Get
    Set(ByVal Value As String)
      _ScrXmlSchema = Value
    End Set
  End Property

  Public Property ScrXmlCaption() As String
    Get
      Return _ScrXmlCaption
    End Get
    Set(ByVal Value As String)
      _ScrXmlCaption = Value
    End Set
  End Property
#End Region

End Class
End Namespace
