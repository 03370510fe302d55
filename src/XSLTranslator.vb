Imports System.Xml
Imports System
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.IO
Imports System.Text

''' <summary>
''' Each shared function turns its input into UTF-8 bytes, runs them through an XSLT stylesheet into
''' an in-memory buffer, and parses that buffer back into a new XmlDocument.
''' </summary>
Public Class XSLTranslator

    Public Shared Function TransormDataSet(ByVal aDataSet As DataSet, ByVal anXSL As String) As System.Xml.XmlDocument
        Dim transform As New XslCompiledTransform()
        Dim outputXml As New XmlDocument()
        Dim outputStream As New MemoryStream()
        Dim xmlWriter As New XmlTextWriter(outputStream, System.Text.Encoding.UTF8)
        Dim inputStream As MemoryStream = Nothing

        Try

            inputStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(aDataSet.GetXml()))
            Dim reader As XmlReader = New XmlTextReader(inputStream)
            xmlWriter.Formatting = Formatting.Indented
            ' Load treats anXSL as a stylesheet path or URI, not as stylesheet text, and compiles
            ' it again on every call.
            transform.Load(anXSL)

            ' No argument list and no resolver are passed, so the stylesheet gets no parameters
            ' and its document() calls aren't resolved.
            transform.Transform(reader, Nothing, xmlWriter, Nothing)

            ' The UTF-8 writer emits a byte-order mark, which GetString keeps as one leading
            ' character, so Substring(1) drops it before parsing.
            outputXml.LoadXml(System.Text.Encoding.UTF8.GetString(outputStream.ToArray()).Substring(1))
            Return outputXml
        Catch ex As Exception
            Throw ex
        Finally
            If inputStream IsNot Nothing Then

                inputStream.Close()
            End If
            outputStream.Close()
        End Try
    End Function

    Public Shared Function TransormXML(ByVal aDocument As XmlDocument, ByVal anXSL As String) As System.Xml.XmlDocument
        Dim transform As New XslCompiledTransform()
        Dim outputXml As New XmlDocument()
        Dim outputStream As New MemoryStream()
        Dim xmlWriter As New XmlTextWriter(outputStream, System.Text.Encoding.UTF8)
        Dim inputStream As MemoryStream = Nothing
        Try

            inputStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(aDocument.InnerXml))
            ' The bytes are UTF-8, whatever encoding the document's declaration names.
            Dim reader As XmlReader = New XmlTextReader(New StreamReader(inputStream, System.Text.Encoding.UTF8))
            xmlWriter.Formatting = Formatting.Indented
            transform.Load(anXSL)

            transform.Transform(reader, Nothing, xmlWriter, Nothing)

            ' The leading byte-order-mark character is dropped here as well.
            outputXml.LoadXml(System.Text.Encoding.UTF8.GetString(outputStream.ToArray()).Substring(1))
            Return outputXml
        Catch ex As Exception
            Throw ex
        Finally
            If inputStream IsNot Nothing Then
                inputStream.Close()
                outputStream.Close()
            End If

        End Try
    End Function

    Public Function GetXMLFromFile(ByVal fullFilePath As String) As XmlDocument

        Dim xmlDoc As New XmlDocument()
        ' With no resolver, external DTDs and entities aren't fetched.
        xmlDoc.XmlResolver = Nothing
        Try
            ' Any load failure is swallowed, so a bad path or a malformed file yields an empty
            ' document.
            xmlDoc.Load(fullFilePath)
        Catch ex As Exception
        End Try
        Return xmlDoc

    End Function


End Class
