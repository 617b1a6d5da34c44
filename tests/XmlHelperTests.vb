Imports System.Xml
Imports Xunit

Public Class XmlHelperTests
    ''' <summary>
    ''' Parses the string into a new XmlDocument and hands its root element to the helper, so each
    ''' test writes its whole list as one XML literal.
    ''' </summary>
    Private Function Parse(ByVal xml As String) As Dictionary(Of String, String)
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Return FENDAVAN.Support.xmlHelper.ParseXmlKeyValueList(doc.DocumentElement)
    End Function

    <Fact>
    Public Sub AGoodListGivesEveryKeyAndTheLastValueOfARepeat()
        ' Key "a" appears twice, so the test expects two entries, with the later "3" kept.
        Dim l = Parse("<list><item key=""a"" value=""1""/><item key=""b"" value=""2""/><item key=""a"" value=""3""/></list>")
        Assert.Equal(2, l.Count)
        Assert.Equal("3", l("a"))
        Assert.Equal("2", l("b"))
    End Sub

    <Fact>
    Public Sub AChildWithoutItsAttributesGivesNothing()
        ' The second item has no value attribute, and the whole result is expected to be Nothing
        ' rather than a dictionary holding only "a".
        Assert.Null(Parse("<list><item key=""a"" value=""1""/><item key=""b""/></list>"))
    End Sub
End Class
