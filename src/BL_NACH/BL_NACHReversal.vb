Imports System
Imports System.Data.SqlClient
Imports System.Data

Namespace BL_NACH
    ''' <summary>
    ''' Each instance keeps its own parse results: after FnRecValdtn, dsOM and ColnEntVar hold the
    ''' data from the latest request until the next call replaces them.
    ''' </summary>
    Public Class BL_NACHReversal

        Dim IntResult As Integer
        ''' <summary>
        ''' Declared with upper bound 2, so it has three slots, 0 to 2. FnRecValdtn returns this
        ''' same array object on every call rather than a new one.
        ''' </summary>
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim acctid, prdid, Brid As String
        Dim retval As String
        Dim strretval As String = "-1"
        Dim intretval As Integer
        Dim dsOM, dshdr As DataSet
        Dim colParam As Collection
        Dim ColnEntVar() As Collection
        Dim objDAL As New WELNONO.SysAdmin_NACH.DAL_NACHReversal
        Dim objDAL1 As New WELNONO.SysAdmin_NACH.DAL_NACHReversal

        Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Dim strerrmsg, strLang As String
        Dim StrMsgParam, strerrmsg1 As String

        ''' <summary>
        ''' Parses the request XML into ColnEntVar and dsOM, then always returns "-1" in StrRet(0).
        ''' StrRet(1) is left untouched.
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

            Try
                ' A new DataSet is created on each call so tables from an earlier request are not
                ' mixed into the one parsed now.
                dsOM = New DataSet
                ' The schema set through ScrXmlSchema is passed to the parse, so set it before
                ' calling.
                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

                StrRet(0) = "-1"
                Return StrRet

            Catch ex As Exception
                ' A bare Throw rethrows the original exception with its stack trace intact, so a
                ' parse failure reaches the caller instead of the "-1" result.
                Throw
            End Try
        End Function

        Dim _ScrXmlCaption As String
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property
        ''' <summary>
        ''' FnRecValdtn reads this at call time, so a value changed between calls applies only from
        ''' the next parse on.
        ''' </summary>
        Private _ScrXmlSchema As String
        Private str As String
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property
    End Class
End Namespace
