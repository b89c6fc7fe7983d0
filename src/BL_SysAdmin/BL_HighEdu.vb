Imports System.Data.SqlTypes
Imports System.Data
Namespace BL_SysAdmin


    ''' <summary>
    ''' Record check for this screen. The result depends only on StrLclRet and strretval held in
    ''' this instance.
    ''' </summary>
    Public Class BL_HighEdu
        ''' <summary>
        ''' These fields are per instance, so separate BL_HighEdu objects never share StrRet or the
        ''' intretval flag.
        ''' </summary>
        Dim objDAL As New WELNONO.DAL_SysAdmin.DAL_SweepInOut
        Dim IntResult As Integer
        ''' <summary>
        ''' Upper bound 2 gives three slots. The array is returned by reference, and only the
        ''' success branch writes StrRet(1). If the caller changes StrRet(1), the next call that
        ''' takes the failure branch hands that changed value back.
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
        ''' Initialised to "-1" and compared on every call. With this value, the result reduces to
        ''' "1" or "-1" according to StrLclRet(0).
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
        ''' <summary>
        ''' Returns StrRet with (0) as "1", "-1" or "0". On "1", (1) is copied from StrLclRet(1).
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

            Try

                dsOM = New DataSet
                ' A local DAL_SAMCommon instance that hides the objDAL field within this method.
                Dim objDAL As New DAL_SAMCommon



                ' StrLclRet(0) is a String, so this is a numeric comparison after conversion. "1"
                ' passes.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    ' Taken for any other numeric value. For example, "0" or "2" both give
                    ' intretval = -1 and so StrRet(0) = "-1". Non-numeric text throws
                    ' InvalidCastException at the comparison instead.
                    intretval = -1
                End If

                ' While strretval stays at its initial "-1", only the first two branches decide
                ' the result.
                If intretval = -1 And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    ' Reached only when strretval is not "-1". Both branches above set intretval
                    ' to 1 or -1, so this outcome does not depend on it.
                    StrRet(0) = "0"
                End If


                Return StrRet

            Catch ex As Exception
                ' A bare Throw keeps the original stack trace, so the caller sees whether the
                ' comparison or the DataSet creation failed.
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
    ''' <summary>
    ''' Same record check shape as BL_HighEdu, held in its own instance fields.
    ''' </summary>
    Public Class BL_LSWant
        ''' <summary>
        ''' Its objDAL field is a DAL_CoroacctUp, but FnRecValdtn declares a local objDAL that hides
        ''' it.
        ''' </summary>
        Dim objDAL As New WELNONO.DAL_SysAdmin.DAL_CoroacctUp
        Dim IntResult As Integer
        ''' <summary>
        ''' Three slots, 0 to 2. Slot 2 is never written in this class, so it stays Nothing.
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
        Private strretval As String = "-1"
        Private intretval As Integer
        Dim StrMsgParam As String
        Dim strerrmsg1, strMnuId As String
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim strcrtdby, strcrtddt, strlang, mode As String
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        ''' <summary>
        ''' StrRet(0) is "1" when StrLclRet(0) is 1, in which case StrRet(1) takes StrLclRet(1).
        ''' Otherwise it is "-1", given strretval is "-1".
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

            Try

                dsOM = New DataSet
                Dim objDAL As New DAL_SAMCommon



                ' String against number: VB converts StrLclRet(0) to a number before comparing.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    intretval = -1
                End If

                ' Worked example: StrLclRet = {"01", "B"} makes the comparison above true, so
                ' StrRet(0) = "1" and StrRet(1) = "B". StrLclRet = {"3", "B"} sets intretval to
                ' -1, which gives StrRet(0) = "-1" and leaves StrRet(1) as it was.
                If intretval = -1 And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    ' Gives "0" whatever StrLclRet(0) was, so strretval overrides the local result
                    ' once it is no longer "-1".
                    StrRet(0) = "0"
                End If


                Return StrRet

            Catch ex As Exception
                ' Rethrows unchanged. If the comparison fails, nothing is written on that call and
                ' StrRet keeps the previous call's values.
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
    ''' <summary>
    ''' Upload record check with the same result rules as the classes above.
    ''' </summary>
    Public Class BL_Micrupload
        ''' <summary>
        ''' Instances are independent, each holding its own StrRet array and intretval. Results
        ''' carry over only between calls on the same instance.
        ''' </summary>
        Dim objDAL As New WELNONO.DAL_SysAdmin.DAL_Micrupload
        Dim IntResult As Integer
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
        ''' The same "-1" starting value as the other classes, which lets the success and failure
        ''' branches decide the result.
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
        ''' <summary>
        ''' A "1" in StrLclRet(0) gives StrRet(0) = "1" and passes StrLclRet(1) through. Any other
        ''' value gives "-1" while strretval is "-1".
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

            Try

                ' A new empty DataSet replaces the previous one at the start of each call.
                dsOM = New DataSet
                Dim objDAL As New DAL_SAMCommon



                ' The comparison is numeric because StrLclRet(0) is converted from String.
                If StrLclRet(0) = 1 Then
                    ' Copied only on success. On failure, StrRet(1) keeps its prior content, which
                    ' is Nothing on a fresh instance.
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    ' Covers every numeric value other than 1, for example "-1" or "2".
                    intretval = -1
                End If

                If intretval = -1 And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    ' A result of "0" means strretval is no longer "-1". intretval plays no part
                    ' in choosing it.
                    StrRet(0) = "0"
                End If


                Return StrRet

            Catch ex As Exception
                ' A bare Throw keeps the original exception and its stack trace.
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
