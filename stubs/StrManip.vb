' Stand-in for the framework's TTDeveloper.StrManip (the maker's framework can't be had):
' message texts from Messages.xml beside the assembly, DataSet/XML conversions, one-way Encrypt.
Namespace THEMEPROCBSFRW.FRW.TTDeveloper
    Public Class StrManip
        Public Const MessageFile As String = "Messages.xml"
        Public Const DefaultLang As String = "en-US"
        Private Shared docMessages As XmlDocument

        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strType As String) As String
            Dim node As XmlNode
            node = FnMessages().SelectSingleNode(String.Format("/*/{0}[@Code='{1}' and @Lang='{2}']", strType, strCode, strLang))
            If node Is Nothing Then node = FnMessages().SelectSingleNode(String.Format("/*/{0}[@Code='{1}' and @Lang='{2}']", strType, strCode, DefaultLang))
            Return If(node Is Nothing, "", node.InnerText)
        End Function

        Private Shared Function FnMessages() As XmlDocument
            Dim strPath As String
            If docMessages Is Nothing Then
                strPath = Path.Combine(Path.GetDirectoryName(GetType(StrManip).Assembly.Location), MessageFile)
                If Not File.Exists(strPath) Then strPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, MessageFile)
                Dim doc As New XmlDocument
                doc.Load(strPath)
                docMessages = doc
            End If
            Return docMessages
        End Function

        Public Function FnXMLToDS(ByVal strXml As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            If Not String.IsNullOrEmpty(strXml) Then ds.ReadXml(New StringReader(strXml))
            Return ds
        End Function

        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

        Public Function FnXMLInEltFrmt(ByVal ds As DataSet) As String
            Return FnXMLInFrmt(ds, MappingType.Element)
        End Function

        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            Return FnXMLInFrmt(ds, MappingType.Attribute)
        End Function

        Private Function FnXMLInFrmt(ByVal ds As DataSet, ByVal mapping As MappingType) As String
            Dim dsCopy As DataSet = ds.Copy()
            For Each tbl As DataTable In dsCopy.Tables
                For Each col As DataColumn In tbl.Columns
                    col.ColumnMapping = mapping
                Next
            Next
            Return dsCopy.GetXml()
        End Function

        Public Function Encrypt(ByVal strText As String) As String
            Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                Return Convert.ToBase64String(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strText)))
            End Using
        End Function
    End Class
End Namespace
