Imports System.Data.SqlTypes
Imports System.Data
Namespace BL_SysAdmin


    ''' <summary>
    ''' Upload record check. The outcome comes only from StrLclRet and strretval, which are fields
    ''' of this instance.
    ''' </summary>
    Public Class BL_FutureMarkingUpld
        Dim objDAL As New WELNONO.DAL_SysAdmin.DAL_FutureMarkingUpld
        Dim IntResult As Integer
        ''' <summary>
        ''' Three slots, 0 to 2, and the same array is returned on every call. StrRet(1) is written
        ''' only when StrLclRet(0) is 1, so a later failing call still carries the old value. For
        ''' example, a first call with StrLclRet = {"1", "A"} returns {"1", "A", Nothing}, and a
        ''' second with StrLclRet(0) = "0" returns {"-1", "A", Nothing}.
        ''' </summary>
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim dsOM As DataSet
        Dim colParam As Collection
        Dim ColnEntVar() As Collection
        Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Private strerrmsg As String
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private str As String
        Private CusId As String
        Private Brid As String
        Private retval As String
        ''' <summary>
        ''' Starts as "-1". FnRecValdtn returns "0" only when this holds some other value.
        ''' </summary>
        Private strretval As String = "-1"
        Private intretval As Integer
        Dim StrMsgParam As String
        Dim strerrmsg1, strMnuId As String
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim strcrtdby, strcrtddt, strlang, mode As String
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

            Try

                dsOM = New DataSet
                ' This local hides the objDAL field for the rest of the method, so any use of
                ' objDAL below refers to the DAL_SAMCommon instance.
                Dim objDAL As New DAL_SAMCommon



                ' StrLclRet(0) is a String, so comparing it with 1 converts it to a number. "1"
                ' and "1.0" both match.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    ' Reached for any other number, such as "0", "2" or "-1". A string that can't
                    ' be read as a number, such as "abc", raises InvalidCastException at the
                    ' comparison instead, and the Catch rethrows it.
                    intretval = -1
                End If

                ' With strretval at its initial "-1", StrRet(0) is "1" when StrLclRet(0) was 1 and
                ' "-1" otherwise.
                If intretval = -1 And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If


                Return StrRet

            Catch ex As Exception
                ' Rethrows with the original stack trace. No result array is returned in that
                ' case.
                Throw
            End Try
        End Function

        Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property
    End Class
End Namespace
