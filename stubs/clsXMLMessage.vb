' Stand-in for the framework's TTXMLMessage.clsXMLMessage (the maker's framework can't be had):
' reads and rebuilds the request XML that a page hands the BL, and its messages.
' Request: <Request><EnvVar><evUsrBrwLang>en-US</evUsrBrwLang>...</EnvVar>
'          <TableName><Column>value</Column>...</TableName>... <Messages>...</Messages></Request>
Namespace THEMEPROCBSFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage
        Public Const EnvVarTag As String = "EnvVar"
        Public Const MessagesTag As String = "Messages"

        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef colnEntVar() As Collection, ByRef ds As DataSet, ByRef strErrMsg As String, ByVal strSchema As String)
            Dim doc As New XmlDocument
            Dim colVar As Collection
            Dim lstVar As New ArrayList
            Dim tbl As DataTable
            Dim row As DataRow
            doc.XmlResolver = Nothing
            doc.LoadXml(strXml)
            strErrMsg = ""
            If ds Is Nothing Then ds = New DataSet Else ds.Reset()
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            For Each elm As XmlElement In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                If elm.Name = EnvVarTag Then
                    For Each var As XmlElement In elm.ChildNodes.OfType(Of XmlElement)()
                        colVar = New Collection
                        colVar.Add(var.Name, "Name")
                        colVar.Add(var.InnerText, "Value")
                        lstVar.Add(colVar)
                    Next
                ElseIf elm.Name = MessagesTag Then
                    strErrMsg = elm.InnerXml
                Else
                    tbl = If(ds.Tables(elm.Name), ds.Tables.Add(elm.Name))
                    row = tbl.NewRow
                    For Each fld As XmlElement In elm.ChildNodes.OfType(Of XmlElement)()
                        If Not tbl.Columns.Contains(fld.Name) Then tbl.Columns.Add(fld.Name)
                        row(fld.Name) = fld.InnerText
                    Next
                    tbl.Rows.Add(row)
                End If
            Next
            colnEntVar = CType(lstVar.ToArray(GetType(Collection)), Collection())
        End Sub

        Public Function FuncSetXMLString(ByVal colnEntVar() As Collection, ByVal ds As DataSet, ByVal strErrMsg As String) As String
            Dim sb As New System.Text.StringBuilder
            Using wrt As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                wrt.WriteStartElement("Request")
                wrt.WriteStartElement(EnvVarTag)
                If colnEntVar IsNot Nothing Then
                    For Each colVar As Collection In colnEntVar
                        wrt.WriteElementString(colVar("Name"), colVar("Value"))
                    Next
                End If
                wrt.WriteEndElement()
                If ds IsNot Nothing Then
                    For Each tbl As DataTable In ds.Tables
                        For Each row As DataRow In tbl.Rows
                            wrt.WriteStartElement(tbl.TableName)
                            For Each col As DataColumn In tbl.Columns
                                If Not IsDBNull(row(col)) Then wrt.WriteElementString(col.ColumnName, CStr(row(col)))
                            Next
                            wrt.WriteEndElement()
                        Next
                    Next
                End If
                wrt.WriteStartElement(MessagesTag)
                If Not String.IsNullOrEmpty(strErrMsg) Then wrt.WriteRaw(strErrMsg)
                wrt.WriteEndElement()
                wrt.WriteEndElement()
            End Using
            Return sb.ToString()
        End Function

        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, Optional ByVal strExtra As String = "") As String
            Dim elm As XmlElement = New XmlDocument().CreateElement("Message")
            elm.SetAttribute("Code", strCode)
            elm.SetAttribute("Type", strType)
            If Not String.IsNullOrEmpty(strExtra) Then elm.SetAttribute("Info", strExtra)
            elm.InnerText = strText
            Return strErrMsg & elm.OuterXml
        End Function

        Public Shared Function FnReadCaption(ByVal strCaptionXml As String, ByVal strTable As String, ByVal strField As String) As String
            Dim doc As New XmlDocument
            If String.IsNullOrEmpty(strCaptionXml) Then Return ""
            strTable = Split(strTable, "|")(0)
            doc.XmlResolver = Nothing
            doc.LoadXml(strCaptionXml)
            For Each tbl As XmlElement In doc.GetElementsByTagName("*")
                If String.Equals(tbl.Name, strTable, StringComparison.OrdinalIgnoreCase) Then
                    For Each fld As XmlElement In tbl.ChildNodes.OfType(Of XmlElement)()
                        If String.Equals(fld.Name, strField, StringComparison.OrdinalIgnoreCase) Then Return fld.InnerText
                    Next
                End If
            Next
            Return ""
        End Function

        Public Shared Function FnAssgnMsgParam(ByVal strParam As String, ByVal strText As String) As String
            Return Replace(strText, "{0}", strParam)
        End Function

        Public Function FnGetMsg(ByVal strErrorNo As String, ByVal strLang As String, ByVal strCtrl As String, ByVal strTable As String, ByVal strCaptionXml As String) As String
            Return FnAssgnMsgParam(FnReadCaption(strCaptionXml, strTable, strCtrl), New TTDeveloper.StrManip().FNReadResource(strErrorNo, strLang, "MSG"))
        End Function
    End Class
End Namespace
