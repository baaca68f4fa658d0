Imports System.Xml

''' <summary>Reads values of an XML settings file laid out as root/section/key.</summary>
Public Class XmlFileFunction

    Public Property FilePath() As String

    ''' <summary>The text of section/key, or the default when the file or the key is missing.</summary>
    Public Function GetStringValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        If Not File.Exists(FilePath) Then Return defaultValue
        Dim doc As New XmlDocument
        doc.Load(FilePath)
        Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(section & "/" & key)
        If node Is Nothing Then Return defaultValue
        Return node.InnerText
    End Function

    ''' <summary>
    ''' The common settings file: the application root's parent + WebCommon\Settings\WebCommon.xml
    ''' (outside a web host, the parent of the folder that holds the program's folder).
    ''' </summary>
    Friend Shared Function WebCommonFolder() As String
        Dim binFolder As String
        If Web.HttpRuntime.AppDomainAppPath Is Nothing Then
            binFolder = AppDomain.CurrentDomain.BaseDirectory
        Else
            binFolder = Path.Combine(Web.HttpRuntime.AppDomainAppPath, "bin")
        End If
        Return Directory.GetParent(Directory.GetParent(binFolder).ToString()).ToString()
    End Function

    ''' <summary>A value of WebCommon.xml.</summary>
    Friend Shared Function WebCommonValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim settings As New XmlFileFunction
        settings.FilePath = Path.Combine(WebCommonFolder(), "WebCommon", "Settings", "WebCommon.xml")
        Return settings.GetStringValue(section, key, defaultValue)
    End Function
End Class
