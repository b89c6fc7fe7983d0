' Validates business-operation-level entries by checking parsed XML through clsDAL_OprtnLvls for
' existing keys and for accounts on a defaulters list. Methods return small string arrays where
' slot 0 "-1" means pass and "0" means fail; FnRecValdtn instead puts "1" in slot 0 for a key the
' lookup reports. ScrXmlSchema must be set before FnRecValdtn and FnChkDefaulterlst parse their
' input. ScrXmlCaption supplies the field captions in defaulter messages. strerrmsg, the message
' buffer, is a class field shared by the methods.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTResourceDataProvider
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTUnAuthorized
Imports WELNONO.SAM.DAL
Namespace SAM.BL
Public Class clsBL_OprtnLvls
    Dim IntResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New clsDAL_OprtnLvls
    Dim objXMLMsg As New clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private intretval As Integer
    Private str As String
    Dim dshdr As New DataSet
    Dim ds As New DataSet
    Dim strScrID, strUsrID As String
    Dim strUnqid As String
    Dim strLogdt As String
    Dim strmode As String
    Dim objthedll As New StrManip
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' The key is the branch from the first row of SAM_tBusnsOprtnLvls plus the screen and
    ''' operation from the first row of SAM_tBusnsOprtnUIMapng. The strUnqid parameter shadows the
    ''' field of the same name.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            Dim strScreenId, strOprtnid, StrScrRet, strRecMode As String
            strRecMode = "-1"
            StrLclRet(0) = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Dim strBrId As String = dsOM.Tables("SAM_tBusnsOprtnLvls").Rows(0).Item("BrID")
            strScreenId = dsOM.Tables("SAM_tBusnsOprtnUIMapng").Rows(0).Item("ScrId")
            strOprtnid = dsOM.Tables("SAM_tBusnsOprtnUIMapng").Rows(0).Item("OprtnId")
            StrRet = objDAL.FnChkKeyFldExist(strUnqid, strBrId, strScreenId, strOprtnid)
            If StrRet(0) = "1" Then
                StrScrRet = "0"
            Else
                StrScrRet = "-1"
            End If
            ' strRecMode is fixed at "-1", so the result reduces to this: slot 0 is "1" when
            ' FnChkKeyFldExist put "1" there (DAL "1" gives StrScrRet "0", which gives "1"), and
            ' "-1" for any other value.
            If strRecMode = "-1" And StrScrRet = "0" Then  ''for add duplicate check
                StrRet(0) = "1"
            ElseIf strRecMode = "-1" And StrScrRet = "-1" Then  ''for modify validation initial
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            ' Returns the DAL's array with only slot 0 replaced, so the other slots stay as the
            ' DAL set them. The array is also kept in the StrRet field.
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Collects the grid rows marked "NI", sends them with the customer ID to FnChkActid, and turns
    ''' each reported failure into a VALIDATION message.
    ''' </summary>
    Public Function FnChkDefaulterlst(ByVal strUnqid As String, ByVal XMLstr As String) As String()
        Try
            ' These locals shadow the class fields of the same names, so the parsed entity
            ' collection and the returned array belong to this call only.
            Dim ColnEntVar() As Collection
            Dim dsDEFAULTERLST As New DataSet
            Dim strerrval, strstatus, StrMsg, Strcustid, strgrpId, struid As String
            Dim ArrVal(2) As String
            Dim tblnm As String
            Dim strXml, strXmlVal As String
            Dim StrLclRet(2) As String
            Dim rowDs As DataRow
            Dim dsval, dsgrd, DSTBLDEFAULTERLST1 As New DataSet
            Dim intloop, intcolcount, introwcount As Integer
            Dim intchkloop As Integer
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsDEFAULTERLST, strerrmsg, ScrXmlSchema)
            Strcustid = dsDEFAULTERLST.Tables(0).Rows(0).Item("CusID")
            tblnm = "LON_tDefaultersList"
            ' Grid rows arrive as XML text in the GDefaulterLst_GrdXml column of TBLCONTROL. Empty
            ' text skips the check and passes.
            strXmlVal = dsDEFAULTERLST.Tables("TBLCONTROL").Rows(0).Item("GDefaulterLst_GrdXml")

            If strXmlVal <> "" Then
                dsval = objthedll.FnXMLToDS(strXmlVal)
                ' Precondition: if the grid XML yields any table, one of them must be named
                ' ITEMDET and have a GrdRecStatus column.
                If dsval.Tables.Count > 0 Then
                    dsgrd.Tables.Add("ITEMDET")
                    strXml = ""
                    For introwcount = 0 To dsval.Tables("ITEMDET").Rows.Count - 1
                        For intcolcount = 0 To dsval.Tables("ITEMDET").Columns.Count - 1
                            ' Columns are copied into the one-row scratch table only while on the
                            ' first source row. If ITEMDET has no rows, the loop never runs and
                            ' strXml ends as an empty NewDataSet.
                            If introwcount = 0 Then
                                dsgrd.Tables("ITEMDET").Columns.Add(dsval.Tables("ITEMDET").Columns(intcolcount).ColumnName)
                            End If
                            ' Only rows marked "NI" are copied. Each one overwrites the single
                            ' scratch row field by field rather than adding a new row.
                            If dsval.Tables("ITEMDET").Rows(introwcount).Item("GrdRecStatus") = "NI" Then
                                If dsgrd.Tables("ITEMDET").Rows.Count < 1 Then
                                    rowDs = dsgrd.Tables("ITEMDET").NewRow
                                    dsgrd.Tables("ITEMDET").Rows.Add(rowDs)
                                End If
                                dsgrd.Tables("ITEMDET").Rows(0).Item(intcolcount) = dsval.Tables("ITEMDET").Rows(introwcount).Item(intcolcount)
                            End If
                        Next
                        ' Each NI row is serialized on its own. For example, three rows with
                        ' statuses NI, X, NI produce two fragments, appended in order.
                        If dsval.Tables("ITEMDET").Rows(introwcount).Item("GrdRecStatus") = "NI" Then
                            strXml = strXml & objthedll.FnXMLInAttrFrmt(dsgrd)
                        End If
                    Next
                    ' Each fragment carries its own NewDataSet wrapper. Stripping all of them and
                    ' wrapping once gives a single root holding every NI row.
                    strXml = Replace(strXml, "<NewDataSet>", "")
                    strXml = Replace(strXml, "</NewDataSet>", "")
                    strXml = "<NewDataSet>" & strXml & "</NewDataSet>"
                    ArrVal = objDAL.FnChkActid(strUnqid, strXml, Strcustid)
                Else
                    ArrVal(0) = "-1"
                End If
                ' A "1" from FnChkActid means slot 1 holds XML of failures, one row per failing
                ' entry with ERRORNO, CTRL and VALUE.
                If ArrVal(0) = "1" Then
                    DSTBLDEFAULTERLST1 = objthedll.FnXMLToDS(ArrVal(1))
                    For intchkloop = 0 To DSTBLDEFAULTERLST1.Tables(0).Rows.Count - 1
                        ' The message is looked up in fixed "en-US". The AcctID caption and the
                        ' row's VALUE are then appended, so each failure reads as message,
                        ' caption, value.
                        StrMsg = objXMLMsg.FnGetMsg(DSTBLDEFAULTERLST1.Tables(0).Rows(intchkloop).Item("ERRORNO"), "en-US", DSTBLDEFAULTERLST1.Tables(0).Rows(intchkloop).Item("CTRL"), tblnm, _ScrXmlCaption)

                        StrMsg = StrMsg & " " & clsXMLMessage.FnReadCaption(ScrXmlCaption, tblnm, "AcctID")
                        StrMsg = StrMsg + " " + DSTBLDEFAULTERLST1.Tables(0).Rows(intchkloop).Item("VALUE")
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, DSTBLDEFAULTERLST1.Tables(0).Rows(intchkloop).Item("ERRORNO"), "VALIDATION", StrMsg)
                    Next
                    ArrVal(0) = "0"
                    ArrVal(1) = strerrmsg
                End If
            Else
                ArrVal(0) = "-1"
            End If
            ' Only the defaulter-hit path sets ArrVal(0) to "0". Empty grid XML, or any FnChkActid
            ' result other than "1", yields "-1".
            If ArrVal(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = strerrmsg
            ' Slot 1 ends up holding the result of FuncSetXMLString over the parsed entity
            ' collection, the dataset and the message buffer.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDEFAULTERLST, strerrmsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses DetailXML, so malformed XML raises through the rethrow. On success, slot 0 is always
    ''' "-1" and slot 1 stays Nothing.
    ''' </summary>
    Public Function FnGridvalidation(ByVal UniqueId As String, ByVal DetailXML As String) As String()
        Dim StrLclRet(2), strerrval As String
        Dim dsVal As New DataSet
        Dim ObjDll As New StrManip
        Dim objMsg As New clsXMLMessage
        StrLclRet(0) = "-1"
        Try

            dsVal = ObjDll.FnXMLToDS(DetailXML)
            StrLclRet(0) = "-1"
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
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

End Class
End Namespace
