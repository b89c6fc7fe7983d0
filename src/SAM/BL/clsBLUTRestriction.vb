' Validates user IDs and weekly time-slot grids for user time restrictions, and passes two
' selection queries straight through to the data layer. Each check parses the incoming screen XML
' through objxml into a collection and a DataSet. It then takes the browser language from that
' collection, asks objDAL about the user ID, and appends localized validation messages to the
' shared strerrmsg field. Results come back as a three-slot string array: slot 0 is "0" when a
' message was added and "-1" otherwise, slot 1 is the XML rebuilt from the collection, DataSet and
' messages, and slot 2 is left unset. ScrXmlSchema and ScrXmlCaption are read on every check, so
' they should be set before any check runs.
Option Strict Off
Option Explicit On
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Xml.Schema
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports WELNONO.SAM.DAL
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTSQLCommon
Namespace SAM.BL
Public Class clsBLUTRestriction
    Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Data-access object; every database lookup and both selection queries go through it.
    ''' </summary>
    Private objDAL As New clsDALUTRestriction

    Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    ''' <summary>
    ''' objttdev reads localized message text by code and language, while objtdll converts the time
    ''' grid XML to and from a DataSet.
    ''' </summary>
    Private objttdev As New StrManip
    Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objtdll As New StrManip
    ''' <summary>
    ''' Time grid parsed in FnChkTimeExist; as a field it keeps the last grid checked on this
    ''' instance.
    ''' </summary>
    Private dsxml As DataSet
    ''' <summary>
    ''' Caption source passed to FnReadCaption, so messages name the UsrId field in the screen's own
    ''' wording.
    ''' </summary>
    Private _ScrXmlCaption As String
    Private P_CnStr As String
    Private P_strType As String

    ''' <summary>
    ''' Schema passed to FuncGetXMLString when each check parses its input XML.
    ''' </summary>
    Private _ScrXmlSchema As String
    Private mode As String
    ''' <summary>
    ''' Language read from the evUsrBrwLang column on each check and used to choose the resource
    ''' text.
    ''' </summary>
    Private strlang As String
    ''' <summary>
    ''' Message list shared by every check on this instance: it is handed to FuncGetXMLString,
    ''' extended by FuncAppendMessage and folded into the returned XML.
    ''' </summary>
    Private strerrmsg As String
    ''' <summary>
    ''' Outer row index for the loops in FnChkTimeExist; being a field, it is instance state rather
    ''' than a local.
    ''' </summary>
    Private intA As Integer

    ''' <summary>
    ''' Forwards initialisation to the data layer and returns Nothing, because the function never
    ''' assigns a result.
    ''' </summary>
    Public Function FuncInitComp() As Object
        Try
            Call objDAL.FuncInitComp()
        Catch
            Throw
        End Try
    End Function
    

    ''' <summary>
    ''' Checks the given user ID with Fn_sIsValidUsrId and adds message V002 when the data layer
    ''' answers "0".
    ''' </summary>
    Public Function FnChkValidUsrId(ByVal UsrId As String, ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim arrstr(2) As String

            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String

            ' Fills objColl and ds from the screen XML; the language is read from objColl below,
            ' and the returned XML is rebuilt from both.
            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            struser = UsrId
            strTable = "SAM_tUsrTimeRstrct_h"
            columnName = "UsrId"
            ' The data layer returns an array whose first slot is "0" when the user ID fails the
            ' check.
            arrInput = objDAL.Fn_sIsValidUsrId(struniqueid, struser)

            If arrInput(0) = "0" Then

                ' The caption of the UsrId column is put into the V002 text through
                ' FnAssgnMsgParam.
                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V002", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerr, "")
                arrInput(1) = strerrmsg
                arrstr(0) = "0"

            End If

            ' Status follows the data-layer answer: "0" for a failed check, "-1" for a passing
            ' one.
            If arrInput(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            ' Slot 1 carries the rebuilt screen XML with any appended messages, whatever the
            ' outcome.
            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)

            Return arrstr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same flow as FnChkValidUsrId, but it asks Fn_sUsrIdExists and reports V023 when the data
    ''' layer answers "0".
    ''' </summary>
    Public Function FnChkUsrIdExists(ByVal UsrId As String, ByVal strxml As String, ByVal struniqueid As String) As String()
        Try
            Dim arrstr(2) As String
            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String

            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            struser = UsrId
            strTable = "SAM_tUsrTimeRstrct_h"
            columnName = "UsrId"
            arrInput = objDAL.Fn_sUsrIdExists(struniqueid, struser)

            If arrInput(0) = "0" Then

                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V023", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerr, "")
                arrInput(1) = strerrmsg
                arrstr(0) = "0"

            End If

            If arrInput(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)

            Return arrstr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs both user ID checks for the ID in the first row of the first parsed table and can
    ''' append V002 and V084 together.
    ''' </summary>
    Public Function FnChkValidUsrIDBL(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try

            Dim arrstr(2) As String

            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String
            Dim struserid As String
            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            ' Needs at least one parsed table with a row holding UsrId; otherwise the indexing
            ' throws and the exception is rethrown.
            struserid = CType(ds.Tables(0).Rows(0)("UsrId"), String)
            strTable = "SAM_tUsrTimeRstrct_h"
            columnName = "UsrId"
            arrInput = objDAL.Fn_sIsValidUsrId(struniqueid, struserid)

            If arrInput(0) = "0" Then

                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V002", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerr, "")

                arrInput(1) = strerrmsg
                arrstr(0) = "0"

            End If


            ' Runs even when the first check failed, so both messages can be reported in one pass.
            arrInput = objDAL.Fn_sUsrIdExists(struniqueid, struserid)

            If arrInput(0) = "0" Then

                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V084", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V084", "VALIDATION", strerr, "")

                arrInput(1) = strerrmsg
                arrstr(0) = "0"

            End If

            ' arrstr(0) starts as Nothing, and Nothing = "0" is False in Visual Basic, so a result
            ' that no check touched becomes "-1".
            If arrstr(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)

            Return arrstr

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the unique ID and values straight to the data layer and returns its string unchanged.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal values As String) As String
        Try
            Return objDAL.FuncSAM_sSelUTRest(UniqueId, values)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Read by every check when it parses the screen XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Read by FnReadCaption when a message needs the UsrId caption.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Like FnChkValidUsrIDBL, but the V002 text is used without a caption, and the existence
    ''' failure reports V023 instead of V084.
    ''' </summary>
    Public Function FnChkValidUSRBL(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try

            Dim arrstr(2) As String

            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String
            Dim struserid As String
            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            struserid = CType(ds.Tables(0).Rows(0)("UsrId"), String)
            arrInput = objDAL.Fn_sIsValidUsrId(struniqueid, struserid)

            If arrInput(0) = "0" Then

                ' No caption is inserted here, so the V002 text is appended exactly as read from
                ' the resources.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objttdev.FNReadResource("V002", strlang, "MSG"), "")
                arrstr(1) = strerrmsg
                arrstr(0) = "0"

            End If

            arrInput = objDAL.Fn_sUsrIdExists(struniqueid, struserid)
            strTable = "SAM_tUsrTimeRstrct_h"
            columnName = "UsrId"
            If arrInput(0) = "0" Then

                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V023", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerr, "")
                arrInput(1) = strerrmsg
                arrstr(0) = "0"

            End If

            If arrstr(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)

            Return arrstr

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Raises V002 only when the ID fails Fn_sIsValidUsrId and Fn_sChkUSRIDExists also answers "0".
    ''' The second answer alone gives V017, and the first alone gives no message and a "-1" status.
    ''' </summary>
    Public Function FnChkValidUSRBLM(ByVal strxml As String, ByVal struniqueid As String) As String()
        Try

            Dim strtook As String
            Dim strOrgtook As String
            Dim arrstr(2) As String

            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim arrtInput(2) As String
            Dim arrdInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String
            Dim struserid As String
            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            strTable = "SAM_tUsrTimeRstrct_h"
            columnName = "UsrId"
            struserid = CType(ds.Tables(0).Rows(0)("UsrId"), String)
            arrtInput = objDAL.Fn_sIsValidUsrId(struniqueid, struserid)

            If arrtInput(0) = "0" Then

                ' Marks that the validity check answered "0".
                strOrgtook = "M"
            End If

            arrdInput = objDAL.Fn_sChkUSRIDExists(struniqueid, struserid)

            If arrdInput(0) = "0" Then
                ' Marks that the Fn_sChkUSRIDExists check answered "0".
                strtook = "S"

            End If

            ' Both flags start as Nothing, which compares unequal to "S" and "M", so an unset flag
            ' never matches a branch.
            If strtook = "S" And strOrgtook = "M" Then
                strcap = objxml.FnReadCaption(_ScrXmlCaption, strTable, columnName)
                strmsg = objttdev.FNReadResource("V002", strlang, "MSG")
                Dim strerr = objxml.FnAssgnMsgParam(strcap, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerr, "")
                arrtInput(1) = strerrmsg
                arrstr(0) = "0"
            ElseIf strtook = "S" Then

                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                arrstr(1) = strerrmsg
                arrstr(0) = "0"

            End If


            If arrstr(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)

            Return arrstr

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same pass-through as FuncSelectDetails, using the DAL's AHA query.
    ''' </summary>
    Public Function FuncSelectDetailsAHA(ByVal UniqueId As String, ByVal values As String) As String
        Try
            Return objDAL.FuncSAM_sSelUTRestAHA(UniqueId, values)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks the address grid: rows whose matching from/to columns overlap give V026, and any
    ''' start later than its end gives P016. Both messages can appear together.
    ''' </summary>
    Public Function FnChkTimeExist(ByVal strxml As String) As String()
        Try
            Dim iMax As String
            Dim strset As String
            Dim strintial As String
            Dim iCur As Integer
            Dim jCnt As Integer
            Dim arrstr(2) As String
            Dim xmltempstr As String
            Dim ds As New DataSet
            Dim strcap As String
            Dim strmsg As String
            Dim struser As String
            Dim columnName As String
            Dim objColl() As Collection
            Dim arrInput(2) As String
            Dim strInput As String
            Dim strTable As String
            Dim intMaxRows As Integer
            Dim intCurRow As Integer
            Dim strSelVal As String

            Dim strFromDate, strinitalFrmDate, strFrmDate As String
            Dim strToDate, strinitalToDate, strToDatedt As String

            Dim strorginalFromDatedt As String
            Dim strinitalFrmTime As String
            Dim strinitalToTime As String
            Dim strOrgFromTime As String
            Dim strOrgToTime As String
            Dim strOrginalFromDate As String
            Dim strOrginalToDate As String
            Call objxml.FuncGetXMLString(strxml, objColl, ds, strerrmsg, _ScrXmlSchema)

            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objColl, "evUsrBrwLang")
            ' The grid XML sits in the first row of the second parsed table, in column
            ' Address_GrdXml.
            xmltempstr = CType(ds.Tables(1).Rows(0)("Address_GrdXml"), String)

            strset = "N"

            ' The grid is parsed, rewritten in element format and parsed again, so rows are read
            ' from the element-format DataSet.
            dsxml = objtdll.FnXMLToDS(xmltempstr, "")
            xmltempstr = objtdll.FnXMLInEltFrmt(dsxml)
            dsxml = objtdll.FnXMLToDS(xmltempstr, "")

            ' No table at all means an empty grid: V017 is reported and the method returns "0" at
            ' once, skipping the time checks.
            If dsxml.Tables.Count < 1 Then

                arrInput(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                arrstr(1) = strerrmsg
                arrstr(0) = "0"

                If arrInput(0) = "0" Then
                    arrstr(0) = "0"
                Else
                    arrstr(0) = "-1"
                End If

                arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)
                Return arrstr

            End If
            ' Requires an ITEMDET table with at least 14 columns, read as seven from/to pairs
            ' (0-1, 2-3 up to 12-13); with a single row there is nothing to compare.
            If dsxml.Tables("ITEMDET").Rows.Count > 1 Then
                For intA = 0 To dsxml.Tables("ITEMDET").Rows.Count - 2
                    ' jCnt + 1 runs from intA + 1 to the last row, so each pair of rows is
                    ' compared once; with three rows the pairs are 0-1, 0-2 and 1-2.
                    For jCnt = intA To dsxml.Tables("ITEMDET").Rows.Count - 2
                        For iCur = 0 To 12 Step 2
                            strintial = dsxml.Tables("ITEMDET").Rows(intA)(iCur)
                            ' Each cell is cast to Date, back to String and parsed again by CDate,
                            ' so every cell must hold text that parses as a date or time under the
                            ' current culture.
                            strinitalFrmDate = CType(CType(strintial, Date), String)
                            strinitalToDate = dsxml.Tables("ITEMDET").Rows(intA)(iCur + 1)
                            strinitalToDate = CType(CType(strinitalToDate, Date), String)
                            strFromDate = dsxml.Tables("ITEMDET").Rows(jCnt + 1)(iCur)
                            strFrmDate = CType(CType(strFromDate, Date), String)
                            strToDate = dsxml.Tables("ITEMDET").Rows(jCnt + 1)(iCur + 1)
                            strToDatedt = CType(CType(strToDate, Date), String)
                            ' A clash is flagged when each slot starts before the other ends, so
                            ' touching ends are allowed: 09:00-12:00 against 11:00-13:00, the
                            ' same slot or 10:00-11:00 is flagged, against 12:00-14:00 is not.
                            If CDate(strinitalFrmDate) < CDate(strToDatedt) And CDate(strFrmDate) < CDate(strinitalToDate) Then
                                strset = "Y"
                            End If
                        Next
                    Next
                Next
            End If

            ' One overlap anywhere in the grid is enough to report V026 once.
            If strset = "Y" Then
                arrInput(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V026", "VALIDATION", objttdev.FNReadResource("V026", strlang, "MSG"), "")
                arrstr(1) = strerrmsg
                arrstr(0) = "0"
            End If

            ' The flag is reset so the overlap result does not carry into the start-after-end
            ' check.
            strset = "N"
            For intA = 0 To dsxml.Tables("ITEMDET").Rows.Count - 1
                For iCur = 0 To 12 Step 2
                    strintial = dsxml.Tables("ITEMDET").Rows(intA)(iCur)
                    strOrginalFromDate = CType(CType(strintial, Date), String)
                    strinitalToDate = dsxml.Tables("ITEMDET").Rows(intA)(iCur + 1)
                    strOrginalToDate = CType(CType(strinitalToDate, Date), String)

                    ' Equal start and end times pass; only a start later than its end is flagged.
                    If CDate(strOrginalFromDate) > CDate(strOrginalToDate) Then
                        strset = "Y"
                        ' Exit For leaves only the column-pair loop and the row loop carries on,
                        ' which cannot change the outcome because the flag stays Y.
                        Exit For
                    End If
                Next
            Next
            If strset = "Y" Then
                arrInput(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P016", "VALIDATION", objttdev.FNReadResource("P016", strlang, "MSG"), "")
                arrstr(1) = strerrmsg
                arrstr(0) = "0"
            End If
            ' arrInput(0) is set only by the V026 or P016 branches, so a clean grid returns "-1".
            If arrInput(0) = "0" Then
                arrstr(0) = "0"
            Else
                arrstr(0) = "-1"
            End If

            arrstr(1) = objxml.FuncSetXMLString(objColl, ds, strerrmsg)
            Return arrstr
        Catch
            Throw
        End Try
    End Function
End Class
End Namespace
