Imports WELNONO.SAM.DAL
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTDirectoryServices
Imports THEMEPROCBS.THEMEPROCBSGEN
'Class 		        : 	clsBL_UserRightsAssign
'Function 	        : 	Validation For Assign User Rights

Namespace SAM.BL
''' <summary>
''' Validates user rights records. It returns the same array shape as the user screens: slot 0 is
''' "-1" or "0" and slot 1 holds the messages.
''' </summary>
Public Class clsBL_UserRightsAssign
    Private objComm As New ClsCommon
    Private ObjtDll As New StrManip
    Private ObjXMLMsg As New clsXMLMessage
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN


    '=== XML Schema Revision History ======================================================================
    '    2011.07.11    SR-2      
    '=====================================================================================================
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Instance fields shared by all methods, so one instance should not run two validations at
    ''' once.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim ds As New Data.DataSet
    Dim StrLang As String
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim StrtblNm, StrFldNm As String
    Dim StrMsgParam As String
    Dim StrErrMsg1 As String
    Dim P_strType As String
    Private _ScrXmlCaption As String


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
    'Start-Function to check the User Right Assign Record

    'Description-This function validates the menu id and user id.

    Public Function FnRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim StrErr() As String = New String(3) {}
            Dim StrMnuId As String
            Dim StrUserId As String
            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            ' This screen's XML uses the column name "UserId". Only the first row is read.
            StrMnuId = ds.Tables(0).Rows(0).Item("MnuId")
            StrUserId = ds.Tables(0).Rows(0).Item("UserId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrErr(0) = "-1"
            If Not isValidUserId(UniqueId, StrUserId) Then
                StrErr(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "UserId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            If Not isValidMenuId(UniqueId, StrMnuId) Then
                StrErr(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If
            StrErr(1) = strerrmsg
            Return StrErr
        Catch
            Throw
        End Try
    End Function

    'End-Function to CheckA the User Right Assign Record

    'Start-Function to validate the User Rights Assign Records

    'Description-The function pick the necessary user inputs from the xml and validates the datas.

    Public Function FnViewRecordValidation(ByVal UniqueId As String, ByVal Strxml As String) As String()
        Try
            Dim StrErr() As String = New String(3) {}
            Dim StrMnuId As String
            Dim StrUserId As String
            ObjXMLMsg.FuncGetXMLString(Strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            StrMnuId = ds.Tables(0).Rows(0).Item("MnuId")
            StrUserId = ds.Tables(0).Rows(0).Item("UserId")
            StrLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrErr(0) = "-1"

            ' The results are kept because they decide whether the access failure is reported.
            Dim blnUserId As Boolean = isValidUserId(UniqueId, StrUserId)

            If Not blnUserId Then
                StrErr(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "UserId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If

            Dim blnMenuId As Boolean = isValidMenuId(UniqueId, StrMnuId)

            If Not blnMenuId Then
                StrErr(0) = "0"
                StrtblNm = "Table"
                StrFldNm = "MnuId"
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                StrErrMsg1 = ObjtDll.FNReadResource("V002", StrLang, "MSG")
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, StrErrMsg1))
            End If

            ' And does not short-circuit, so isValidMenuAccessId runs on every call. Only the P019
            ' message depends on blnUserId and blnMenuId.
            If blnUserId And blnMenuId And Not isValidMenuAccessId(UniqueId, StrMnuId, StrUserId) Then
                StrErr(0) = "0"
                strerrmsg = ObjXMLMsg.FuncAppendMessage(strerrmsg, "P019", "PROCESS", ObjtDll.FNReadResource("P019", StrLang, "MSG"))
            End If

            StrErr(1) = strerrmsg

            Return StrErr

        Catch
            Throw
        End Try
    End Function
    'End-Function to validate the User Rights Assign Records

    'Start-Function to validate the user id is present or not

    'Description-The function used to validate the user id as per the DMT_Tmt_DefRPTGrpLvlUserMDF table.if the userId 
    '           is present this function will return true otherwise false.

    Private Function isValidUserId(ByVal UniqueId As String, ByVal UserId As String) As Boolean
        Try
            Dim ds As New DataSet()
            ds = ObjtDll.FnXMLToDS(objComm.FuncApprovedUserInfo(UniqueId, UserId))
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    'End-Function to validate the user id is present or not. 

    'Start-Function to validate the menu id is present or not

    'Description-The function used to validate the menu id as per the CMT_tmt_defmnumdf table.if the menu id 
    '           is present this function will return true otherwise false.

    Private Function isValidMenuId(ByVal UniqueId As String, ByVal MenuId As String) As Boolean
        Try
            Dim StrErr() As String = New String(3) {}
            StrErr = objComm.Fn_sChkValidMenuId(UniqueId, MenuId)
            If StrErr(0) = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    'End-Function to validate the menu id is present or not

    'Start-Function to check the User Access Id Exist In DMT_TMT_DefRPTGrpLvlUserACCMDF table

    'Description-This function is used to validate the user access id. This takes three parameters
    '             which are to validate the dmt_tmt_defrptgrplvlacccrimdf table.

    '215-FnApprovedRecords-Is a function used to validate menu id and user id from the
    '                       DMT_TMT__DEFRPTGRPLVLUSERACCMDF table.

    Private Function isValidMenuAccessId(ByVal UniqueId As String, ByVal MenuId As String, ByVal UserId As String) As Boolean
        Try
            Dim ObjDAl As New ClsDAL_UserPrivilages
            Return ObjDAl.FnApprovedRecords(UniqueId, MenuId, UserId)
        Catch ex As Exception
            Throw
        End Try
    End Function

    'End-Function to to check the User Access Id Exist In DMT_TMT_DefRPTGrpLvlUserACCMDF table

End Class
End Namespace
