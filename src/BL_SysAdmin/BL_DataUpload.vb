' Computes a record-validation status from flags stored on the instance and keeps screen schema
' and caption strings in two properties. FnRecValdtn turns StrLclRet(0) into intretval, either 1
' or -1. It then looks up the pair intretval and strretval in a small table and writes "-1", "1"
' or "0" into StrRet(0). StrRet is a field, so every call returns and overwrites the same array.
Imports System.Data

Imports System.DirectoryServices
Imports System.Xml.XPath
Imports THEMEPROCBSFRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.THEMEPROCBSGEN

Namespace BL_SysAdmin

    Public Class BL_DataUpload

        Private objDAL As New DAL_SysAdmin.DAL_DataUpload
        Private IntResult As Integer
        ''' <summary>
        ''' Returned by reference from FnRecValdtn. Slot 1 is set only on the "1" path, so on other
        ''' paths it keeps whatever the previous call left there.
        ''' </summary>
        Private StrRet() As String = New String(2) {}
        Private StrLclRet() As String = New String(2) {}
        Private dsOM As DataSet
        Private colParam As Collection
        Private ColnEntVar() As Collection
        Private objXMLMsg As New TTXMLMessage.clsXMLMessage
        Private strerrmsg As String
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private str As String
        Private CusId As String
        Private Brid As String
        Private retval As String
        ''' <summary>
        ''' Initial "-1" selects the "-1" or "1" outcome in FnRecValdtn; any other value forces "0".
        ''' </summary>
        Private strretval As String = "-1"
        Private intretval As Integer
        Private StrMsgParam As String
        Private strerrmsg1 As String
        Private strMnuId As String
        Private objxml As New TTXMLMessage.clsXMLMessage
        Private strcrtdby As String
        Private strcrtddt As String
        Private strlang As String
        Private mode As String

        Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Private objthedll As New FRW.TTDeveloper.StrManip
        Private objbnksysgen As New clsTHEMEPROCBSGEN

        Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()


            Try

                dsOM = New DataSet

                Dim DAL As New DAL_SAMCommon
                Dim strlang As String


                ' StrLclRet(0) is a string, and comparing it with 1 converts it to a number. An
                ' unset slot counts as 0 and takes the Else path, while text that is not a number
                ' throws.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1


                Else


                    intretval = -1

                End If
                ' Traced: intretval 1 with strretval "-1" gives "1"; intretval -1 with strretval
                ' "-1" gives "-1"; everything else gives "0".
                If intretval = -1 And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If

                Return StrRet

            Catch Excp As Exception


                ' A bare Throw keeps the exception's stack trace intact for the caller.
                Throw


            End Try


        End Function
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
    End Class
End Namespace
