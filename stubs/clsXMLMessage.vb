' Stand-in for the outside framework's screen XML handler (WELNONOFRW.FRW.TTXMLMessage), which
' can't be had here. Written from its callers: it reads a screen request into entity variables,
' a DataSet and messages, and builds the reply in the same layout.

Namespace WELNONOFRW.FRW.TTXMLMessage

    Public Class clsXMLMessage

        ''' <summary>Reads the request: entity variables, the tables and the request's messages.</summary>
        Public Sub FuncGetXMLString(ByVal strXML As String, ByRef colEnt() As Collection, ByRef ds As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = "")
            Dim doc As XElement = XElement.Parse(strXML)
            Dim lst As New List(Of Collection)
            If doc.Element("ENTITY") IsNot Nothing Then
                For Each el As XElement In doc.Element("ENTITY").Elements()
                    Dim col As New Collection
                    col.Add(el.Name.LocalName, "Name")
                    col.Add(el.Value, "Value")
                    lst.Add(col)
                Next
            End If
            colEnt = lst.ToArray()
            ds = FnReadTables(doc, strSchema)
            strErrMsg = FnReadMessages(doc)
        End Sub

        ''' <summary>The same, with the entity variables as a one-row table.</summary>
        Public Sub FuncGetXMLString(ByVal strXML As String, ByRef dsEnt As DataSet, ByRef ds As DataSet, ByRef strErrMsg As String)
            Dim doc As XElement = XElement.Parse(strXML)
            dsEnt = New DataSet
            Dim tbl As DataTable = dsEnt.Tables.Add("ENTITY")
            Dim row As DataRow = tbl.NewRow()
            If doc.Element("ENTITY") IsNot Nothing Then
                For Each el As XElement In doc.Element("ENTITY").Elements()
                    tbl.Columns.Add(el.Name.LocalName)
                    row(el.Name.LocalName) = el.Value
                Next
            End If
            tbl.Rows.Add(row)
            ds = FnReadTables(doc, "")
            strErrMsg = FnReadMessages(doc)
        End Sub

        ''' <summary>Builds the reply: entity values, every table of ds, and the messages.</summary>
        Public Function FuncSetXMLString(ByVal colEnt() As Collection, ByVal ds As DataSet, ByVal strErrMsg As String) As String
            Dim root As New XElement("ROOT")
            Dim ent As New XElement("ENTITY")
            If colEnt IsNot Nothing Then
                For Each col As Collection In colEnt
                    ent.Add(New XElement(CStr(col("Name")), CStr(col("Value"))))
                Next
            End If
            root.Add(ent)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                root.Add(XElement.Parse(ds.GetXml()).Elements())
            End If
            root.Add(XElement.Parse("<MESSAGES>" & strErrMsg & "</MESSAGES>"))
            Return root.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>Returns strErrMsg with one more MESSAGE element.</summary>
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strID As String, ByVal strType As String, ByVal strText As String, Optional ByVal strExtra As String = "") As String
            Dim msg As New XElement("MESSAGE", New XAttribute("ID", strID), New XAttribute("TYPE", strType), strText)
            Return strErrMsg & msg.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>
        ''' The field's caption from the caption XML, "" when there is none. Table and field names
        ''' match without regard to case, as the DataSet's do.
        ''' </summary>
        Public Shared Function FnReadCaption(ByVal strCaptionXML As String, ByVal strTable As String, ByVal strField As String) As String
            If String.IsNullOrEmpty(strCaptionXML) Then Return ""
            Dim Named = Function(e As XElement, strName As String) String.Equals(e.Name.LocalName, strName, StringComparison.OrdinalIgnoreCase)
            Dim caption As XElement = XElement.Parse(strCaptionXML).Elements().Where(Function(t) Named(t, strTable)).
                Elements().FirstOrDefault(Function(f) Named(f, strField))
            Return If(caption Is Nothing, "", caption.Value)
        End Function

        ''' <summary>The text with {0}, {1}, ... replaced by the |-separated parameters in order.</summary>
        Public Shared Function FnAssgnMsgParam(ByVal strParams As String, ByVal strText As String) As String
            Dim arrParams() As String = If(strParams, "").Split("|"c)
            For intCnt As Integer = 0 To arrParams.Length - 1
                strText = strText.Replace("{" & intCnt & "}", arrParams(intCnt))
            Next
            Return strText
        End Function

        ''' <summary>The message text with the captions of the |-separated fields put in.</summary>
        Public Function FnGetMsg(ByVal strMsgID As String, ByVal strLang As String, Optional ByVal strFldName As String = "", Optional ByVal strTblName As String = "", Optional ByVal strXMLCaption As String = "") As String
            Dim strText As String = New TTDeveloper.StrManip().FNReadResource(strMsgID, strLang, "MSG")
            If strFldName = "" Then Return strText
            Dim strCaptions As String = ""
            For Each strFld As String In strFldName.Split("|"c)
                strCaptions &= FnReadCaption(strXMLCaption, strTblName, strFld)
            Next
            Return FnAssgnMsgParam(strCaptions, strText)
        End Function

        ' Every element of ROOT but ENTITY and MESSAGES is a table, read in document order.
        Private Shared Function FnReadTables(ByVal doc As XElement, ByVal strSchema As String) As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then
                ds.ReadXmlSchema(New IO.StringReader(strSchema))
            End If
            Dim data As New XElement(doc.Name, doc.Elements().Where(Function(e) e.Name <> "ENTITY" AndAlso e.Name <> "MESSAGES"))
            If data.HasElements Then
                ds.ReadXml(data.CreateReader())
            End If
            Return ds
        End Function

        Private Shared Function FnReadMessages(ByVal doc As XElement) As String
            If doc.Element("MESSAGES") Is Nothing Then Return ""
            Return String.Concat(doc.Element("MESSAGES").Nodes().Select(Function(n) n.ToString(SaveOptions.DisableFormatting)))
        End Function

    End Class

End Namespace
