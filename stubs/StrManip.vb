' Stand-in for the outside framework's developer helpers (WELNONOFRW.FRW.TTDeveloper), which can't
' be had here. Written from its callers: message texts from the shipped <kind>.xml file, and
' conversions between XML text and DataSets.

Namespace WELNONOFRW.FRW.TTDeveloper

    Public Class StrManip

        ''' <summary>The text of message strID in strLang (en-US when it has none) from strKind.xml.</summary>
        Public Function FNReadResource(ByVal strID As String, Optional ByVal strLang As String = "", Optional ByVal strKind As String = "MSG") As String
            Dim doc As XElement = XElement.Load(IO.Path.Combine(AppContext.BaseDirectory, strKind & ".xml"))
            Dim texts = doc.Elements("MSG").Where(Function(e) CStr(e.Attribute("ID")) = strID)
            Dim found As XElement = texts.FirstOrDefault(Function(e) CStr(e.Attribute("LANG")) = strLang)
            If found Is Nothing Then found = texts.FirstOrDefault(Function(e) CStr(e.Attribute("LANG")) = "en-US")
            Return If(found Is Nothing, "", found.Value)
        End Function

        ''' <summary>A DataSet read from the XML; an empty one for "".</summary>
        Public Function FnXMLToDS(ByVal strXML As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New IO.StringReader(strSchema))
            If Not String.IsNullOrEmpty(strXML) Then ds.ReadXml(New IO.StringReader(strXML))
            Return ds
        End Function

        ''' <summary>The DataSet's XML.</summary>
        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

    End Class

End Namespace
