Imports System.Xml

''' <summary>
''' Reads site addresses from an XML file (an element named for the site, holding its URL) and
''' turns a DataSet into an ADO recordset persisted as XML.
''' </summary>
Public Class CProcessXML

    ''' <summary>
    ''' Starts empty, so G2URL reads "" until ProcessXMLFile has found an element, and a call that
    ''' finds no element sets it back to "".
    ''' </summary>
    Private _g2URL As String = ""

    ''' <summary>
    ''' Only ProcessXMLFile writes the backing field, and each call replaces the value from the call
    ''' before.
    ''' </summary>
    Public ReadOnly Property G2URL() As String
        Get
            Return _g2URL
        End Get
    End Property

    'Reads the URL held by the first element named nodeName
    Public Sub ProcessXMLFile(ByVal fileName As String, ByVal nodeName As String)
        Dim doc As New XmlDocument
        ' Load throws on a missing file or malformed XML before _g2URL is touched, so the property
        ' then keeps whatever the last successful call left.
        doc.Load(fileName)
        Dim node As XmlNode = doc.GetElementsByTagName(nodeName).Item(0)
        _g2URL = If(node Is Nothing, "", node.InnerText.Trim())
    End Sub

    'Writes the table of that name (else the first table) in ADO's persisted XML format
    Public Function ConvertDatasetToAdoRecordset(ByVal ds As DataSet, ByVal tableName As String) As String
        ' A name not found in ds.Tables falls back to the first table, so a DataSet with no tables
        ' throws here.
        Dim table As DataTable = If(ds.Tables.Contains(tableName), ds.Tables(tableName), ds.Tables(0))
        ' The XmlWriter writes into this StringWriter and must be disposed, which flushes it,
        ' before sw.ToString() is read, so the Return sits after the Using block.
        Dim sw As New IO.StringWriter
        Using xw As XmlWriter = XmlWriter.Create(sw, New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True})
            xw.WriteStartElement("xml")
            ' The s, dt, rs and z prefixes are bound on the root element because the later calls
            ' pass Nothing as the namespace and the writer then resolves each prefix from these
            ' bindings in scope.
            xw.WriteAttributeString("xmlns", "s", Nothing, "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882")
            xw.WriteAttributeString("xmlns", "dt", Nothing, "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882")
            xw.WriteAttributeString("xmlns", "rs", Nothing, "urn:schemas-microsoft-com:rowset")
            xw.WriteAttributeString("xmlns", "z", Nothing, "#RowsetSchema")
            ' The z prefix's namespace "#RowsetSchema" names this schema element through its id
            ' attribute.
            xw.WriteStartElement("s", "Schema", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882")
            xw.WriteAttributeString("id", "RowsetSchema")
            xw.WriteStartElement("s", "ElementType", Nothing)
            xw.WriteAttributeString("name", "row")
            xw.WriteAttributeString("content", "eltOnly")
            For i As Integer = 0 To table.Columns.Count - 1
                xw.WriteStartElement("s", "AttributeType", Nothing)
                xw.WriteAttributeString("name", XmlConvert.EncodeLocalName(table.Columns(i).ColumnName))
                xw.WriteAttributeString("rs", "number", Nothing, (i + 1).ToString())
                xw.WriteAttributeString("rs", "nullable", Nothing, "true")
                xw.WriteStartElement("s", "datatype", Nothing)
                xw.WriteAttributeString("dt", "type", Nothing, AdoType(table.Columns(i).DataType))
                xw.WriteEndElement()
                xw.WriteEndElement()
            Next
            xw.WriteStartElement("s", "extends", Nothing)
            xw.WriteAttributeString("type", "rs:rowbase")
            xw.WriteEndElement()
            xw.WriteEndElement()
            xw.WriteEndElement()
            ' rs:data holds one z:row per DataRow, with each non-null column value written as an
            ' attribute.
            xw.WriteStartElement("rs", "data", Nothing)
            For Each row As DataRow In table.Rows
                xw.WriteStartElement("z", "row", Nothing)
                For Each col As DataColumn In table.Columns
                    ' A DBNull value is left out rather than written as an empty attribute, so a
                    ' null can still be told apart from an empty string.
                    If Not row.IsNull(col) Then
                        xw.WriteAttributeString(XmlConvert.EncodeLocalName(col.ColumnName), AdoValue(row(col)))
                    End If
                Next
                xw.WriteEndElement()
            Next
            ' These two calls close rs:data and then the root xml element.
            xw.WriteEndElement()
            xw.WriteEndElement()
        End Using
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' The type is chosen by TypeCode: Byte shares "i2" with Int16, and Single and Double both map
    ''' to "float". Byte() has TypeCode Object, so it reaches Case Else and is tested there before
    ''' the "string" default. Unsigned integers, Char, Guid and String all become "string".
    ''' </summary>
    Private Function AdoType(ByVal t As Type) As String
        Select Case Type.GetTypeCode(t)
            Case TypeCode.Int16, TypeCode.Byte : Return "i2"
            Case TypeCode.Int32 : Return "int"
            Case TypeCode.Int64 : Return "i8"
            Case TypeCode.Boolean : Return "boolean"
            Case TypeCode.Single, TypeCode.Double : Return "float"
            Case TypeCode.Decimal : Return "number"
            Case TypeCode.DateTime : Return "dateTime"
            Case Else
                If t Is GetType(Byte()) Then Return "bin.base64"
                Return "string"
        End Select
    End Function

    ''' <summary>
    ''' A DateTime is written to whole seconds with no zone, so 15:05:09.750 becomes …T15:05:09.
    ''' Byte() becomes Base64, matching "bin.base64". Every other value uses the invariant culture,
    ''' so 1234.5 is always written as "1234.5".
    ''' </summary>
    Private Function AdoValue(ByVal value As Object) As String
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-ddTHH:mm:ss")
        If TypeOf value Is Byte() Then Return Convert.ToBase64String(CType(value, Byte()))
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
