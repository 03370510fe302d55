Imports System.Data
Imports System.IO
Imports System.Xml
Imports JALVIRIA.Common.Framework.XMLTools
Imports Xunit

Public Class XSLTranslatorTests

    ''' <summary>
    ''' xUnit builds a new class instance for each Fact, so every test gets its own fresh temporary
    ''' folder and the files it writes do not collide.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateTempSubdirectory().FullName

    ' Writes a stylesheet that lists every Name element of its input under one names element.
    Private Function WriteStylesheet() As String
        Dim path As String = System.IO.Path.Combine(folder, "names.xsl")
        ' The template matches the root and selects //Name at any depth, so one stylesheet serves
        ' both the dataset test and the plain XML test.
        File.WriteAllText(path, "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
            "<xsl:template match=""/""><names><xsl:for-each select=""//Name""><n><xsl:value-of select="".""/></n></xsl:for-each></names></xsl:template>" &
            "</xsl:stylesheet>")
        Return path
    End Function

    <Fact>
    Public Sub TransormDataSetRunsTheRowsThroughTheStylesheet()
        Dim data As New DataSet("Shop")
        Dim table As DataTable = data.Tables.Add("Item")
        table.Columns.Add("Name")
        table.Rows.Add("apple")
        table.Rows.Add("pear")

        ' With one table of two rows, the expected output lists the Name values apple and pear in
        ' row order.
        Dim result As XmlDocument = XSLTranslator.TransormDataSet(data, WriteStylesheet())

        ' Only the root element's OuterXml is compared, so an XML declaration or anything outside
        ' the root cannot break the check.
        Assert.Equal("<names><n>apple</n><n>pear</n></names>", result.DocumentElement.OuterXml)
    End Sub

    <Fact>
    Public Sub TransormXMLRunsTheDocumentThroughTheStylesheet()
        Dim input As New XmlDocument()
        input.LoadXml("<list><Name>a</Name><Name>b</Name></list>")
        Dim xsl As String = WriteStylesheet()

        Dim result As XmlDocument = XSLTranslator.TransormXML(input, xsl)

        Assert.Equal("<names><n>a</n><n>b</n></names>", result.DocumentElement.OuterXml)

        ' A declared encoding other than UTF-8 keeps the text as it is.
        input.LoadXml("<?xml version=""1.0"" encoding=""ISO-8859-1""?><list><Name>café</Name></list>")
        ' LoadXml replaced the earlier list, so only the single café name reaches the same
        ' stylesheet file.
        Assert.Equal("<names><n>café</n></names>", XSLTranslator.TransormXML(input, xsl).DocumentElement.OuterXml)
    End Sub

    <Fact>
    Public Sub TransformsThrowWhenTheStylesheetIsMissing()
        Dim missing As String = System.IO.Path.Combine(folder, "missing.xsl")
        Dim input As New XmlDocument()
        input.LoadXml("<list/>")

        ' ThrowsAny accepts any exception type, so this only requires that both methods fail. It
        ' does not fix which exception they raise.
        Assert.ThrowsAny(Of Exception)(Function() XSLTranslator.TransormDataSet(New DataSet(), missing))
        Assert.ThrowsAny(Of Exception)(Function() XSLTranslator.TransormXML(input, missing))
    End Sub

    <Fact>
    Public Sub GetXMLFromFileLoadsTheFileOrGivesAnEmptyDocument()
        Dim path As String = System.IO.Path.Combine(folder, "in.xml")
        File.WriteAllText(path, "<list><Name>a</Name></list>")
        ' GetXMLFromFile is called on an instance, unlike the shared transform methods.
        Dim translator As New XSLTranslator()

        Assert.Equal("a", translator.GetXMLFromFile(path).SelectSingleNode("/list/Name").InnerText)
        ' A missing file yields a document without a root element rather than an exception.
        Assert.Null(translator.GetXMLFromFile(System.IO.Path.Combine(folder, "missing.xml")).DocumentElement)
    End Sub

End Class
