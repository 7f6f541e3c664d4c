Imports System.IO
Imports System.Xml

''' <summary>
''' Keeps the program's settings in an XML file, with the same four-part form as Visual Basic's
''' SaveSetting and GetSetting (application, section, key, value). Every value is stored and
''' returned as text. The file holds one element per value:
''' &lt;Settings&gt;&lt;Setting App="Pow" Section="Settings" Key="LocX" Value="100" /&gt;&lt;/Settings&gt;
''' The file is read on every GetSetting and written on every SaveSetting, so nothing needs saving
''' at the end and a change of AlternatePath takes effect at the next call.
''' </summary>
Public Class CSettings

    Private Const SettingsFileName As String = "Pow.xml"
    Private m_FilePath As String

    ''' <summary>
    ''' With UseAppPath True the file is Pow.xml in the program's folder, the seed copy that
    ''' Form1_Load and LoadDefaultWL look for; with False it is Pow.xml in the current folder.
    ''' AlternatePath replaces either. Nothing is created until the first SaveSetting.
    ''' </summary>
    Public Sub New(ByVal UseAppPath As Boolean)
        If UseAppPath Then
            m_FilePath = My.Application.Info.DirectoryPath & "\" & SettingsFileName
        Else
            m_FilePath = SettingsFileName
        End If
    End Sub

    ''' <summary>
    ''' The full path of the settings file used from now on, such as the per-user copy.
    ''' </summary>
    Public Property AlternatePath() As String
        Get
            Return m_FilePath
        End Get
        Set(ByVal Value As String)
            m_FilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores Setting as text, replacing an earlier value of the same key, and writes the file.
    ''' A missing file is created; its folder must exist.
    ''' </summary>
    Public Sub SaveSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String)
        Dim doc As XmlDocument = LoadDocument()
        Dim node As XmlElement = FindSetting(doc, AppName, Section, Key)

        If node Is Nothing Then
            node = doc.CreateElement("Setting")
            node.SetAttribute("App", AppName)
            node.SetAttribute("Section", Section)
            node.SetAttribute("Key", Key)
            doc.DocumentElement.AppendChild(node)
        End If
        node.SetAttribute("Value", Setting)

        doc.Save(m_FilePath)
    End Sub

    ''' <summary>
    ''' Returns the stored text, or DefaultValue when the file or the key does not exist.
    ''' </summary>
    Public Function GetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim node As XmlElement = FindSetting(LoadDocument(), AppName, Section, Key)

        If node Is Nothing Then Return DefaultValue
        Return node.GetAttribute("Value")
    End Function

    ''' <summary>
    ''' The file as it is now, or an empty Settings document when there is no file yet.
    ''' </summary>
    Private Function LoadDocument() As XmlDocument
        Dim doc As New XmlDocument

        If File.Exists(m_FilePath) Then
            ' Read through a stream: XmlDocument.Load(String) would take the path for a URI.
            Using reader As New StreamReader(m_FilePath)
                doc.Load(reader)
            End Using
        Else
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            doc.AppendChild(doc.CreateElement("Settings"))
        End If
        Return doc
    End Function

    Private Function FindSetting(ByVal doc As XmlDocument, ByVal AppName As String, ByVal Section As String, ByVal Key As String) As XmlElement
        For Each node As XmlElement In doc.DocumentElement.GetElementsByTagName("Setting")
            If node.GetAttribute("App") = AppName And node.GetAttribute("Section") = Section And node.GetAttribute("Key") = Key Then
                Return node
            End If
        Next
        Return Nothing
    End Function

End Class
