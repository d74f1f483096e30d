' Stores serializable objects as named sections of ApplicationConfig.xml in the startup folder and
' reads them back. Write serializes the object into an XmlSerializerSection wrapper that records
' the object's type, can encrypt that wrapper with XCrypt, and then rewrites the whole file. Read
' finds the section, decrypts it when an encryptedData child exists, and Create rebuilds the
' object from the recorded type. For example, Write("Db", settings) of a class Settings produces
' /configuration/Db/XmlSerializerSection/Settings. Stored types must meet XmlSerializer's rules:
' public, with a parameterless constructor.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Manage application configuration information. 
''' The configuration information of application is saved in configuration file.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ConfigManager
    ''' <summary>
    ''' By default, this identify name of the application configure file
    ''' </summary>
    ''' <remarks></remarks>
    Private Const m_defaultFileName As String = "ApplicationConfig.xml"

    'object referencing to this class
    Private m_singleton As ConfigManager = Nothing

    ''' <summary>
    ''' The private constructor blocks instantiation from outside, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Store the application configuration information into configuration file.
    ''' </summary>
    ''' <param name="sectionName">application configration information section.</param>
    ''' <param name="configValue">configration information to be stored.</param>
    ''' <remarks></remarks>
    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object)
        ' Defaults to storing the section unencrypted.
        Write(sectionName, configValue, False)
    End Sub
    ''' <summary>
    ''' Store the application configuration information into configuration file.
    ''' </summary>
    ''' <param name="sectionName">application configration information section.</param>
    ''' <param name="configValue">configration information to be stored.</param>
    ''' <param name="needEncrypt">indicate whether save the configuration information as encrypt information or not.</param>
    ''' <remarks></remarks>
    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object, _
                    ByVal needEncrypt As Boolean)
        Dim fileName As String
        Dim section As XmlNode

        Dim configInfo As XmlNode = Serialize(configValue)
        Dim doc As New XmlDocument()
        ' Read builds the same path, so the file sits next to the executable whatever the working
        ' directory is.
        fileName = System.Windows.Forms.Application.StartupPath & "\" & m_defaultFileName

        If (File.Exists(fileName)) Then

            Try
                LoadXmlFile(doc, fileName)
            Catch e As XmlException
                doc = New XmlDocument()
                doc.AppendChild(doc.CreateElement("configuration"))
            End Try
        Else
            Dim docRoot As XmlNode = doc.CreateElement("configuration")
            doc.AppendChild(docRoot)
        End If

        'Get section node.
        section = doc.SelectSingleNode("/configuration/" & sectionName)
        If section IsNot Nothing Then
            ' RemoveAll drops the old children and attributes, so rewriting a section replaces its
            ' content instead of adding a second copy.
            section.RemoveAll()
        Else
            section = doc.CreateElement(sectionName)
            Dim docRoot As XmlNode = doc.SelectSingleNode("/configuration")
            docRoot.AppendChild(section)
        End If

        If needEncrypt Then
            Dim encryptedData As String = configInfo.OuterXml
            Dim encryptEngine As New XCrypt.XCryptEngine()

            ' Read initialises its engine with the same Encrypt1 algorithm. The two must match for
            ' Decrypt to recover the XML.
            encryptEngine.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.Encrypt1)
            encryptedData = encryptEngine.Encrypt(encryptedData)

            Dim encryptedNode As XmlNode = section.OwnerDocument.CreateElement("encryptedData")
            ' InnerXml parses the encrypted string, so the string must be a valid XML fragment,
            ' for example plain text with no markup.
            encryptedNode.InnerXml = encryptedData
            section.AppendChild(encryptedNode)
        Else
            ' ImportNode is needed because a node owned by another XmlDocument cannot be appended
            ' here directly.
            Dim section1 As XmlNode = doc.ImportNode(configInfo, True)
            section.AppendChild(section1)
        End If

        Dim fs As FileStream = Nothing
        Try
            ' FileMode.Create truncates the existing file, so the whole document loaded above,
            ' including untouched sections, is written back.
            fs = New FileStream(fileName, FileMode.Create)
            doc.Save(fs)
            fs.Flush()
        Finally
            If fs IsNot Nothing Then fs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Get application configuration information
    ''' </summary>
    ''' <param name="sectionName">application configration information section.</param>
    ''' <returns>register information (return null if the section information is not exist).</returns>
    ''' <remarks></remarks>
    Public Shared Function Read(ByVal sectionName As String) As Object
        Dim doc As New XmlDocument()
        Dim fileName As String = System.Windows.Forms.Application.StartupPath & "\" & m_defaultFileName
        ' Stays Nothing unless Create succeeds. Every exception in the Try below is swallowed, so
        ' a corrupt file, a failed decrypt or an unresolvable type returns Nothing, just like a
        ' missing file or section.
        Dim returnVal As Object = Nothing
        Dim configInfoAsNode As XmlNode

        'load the application configuration file.
        Try
            If (File.Exists(fileName)) Then

                LoadXmlFile(doc, fileName)

            Else
                Return Nothing
            End If

            Dim node As XmlNode = doc.SelectSingleNode("/configuration/" & sectionName)
            If node Is Nothing Then
                Return Nothing

            Else
                node = node.CloneNode(True)
            End If


            Dim encryptedNode As XmlNode = node.SelectSingleNode("encryptedData")

            Dim encryptedInfo As String = ""
            If encryptedNode IsNot Nothing Then
                encryptedInfo = encryptedNode.InnerXml

                Dim decryptEngine As New XCrypt.XCryptEngine()

                decryptEngine.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.Encrypt1)
                encryptedInfo = decryptEngine.Decrypt(encryptedInfo)

                Dim docDecrypt As New XmlDocument()
                ' The decrypted text is the OuterXml of the wrapper. Parsing it under a temporary
                ' element makes FirstChild.FirstChild that wrapper, the same node the plain branch
                ' gets from node.FirstChild.
                Dim root As XmlNode = docDecrypt.CreateElement(sectionName)
                root.InnerXml = encryptedInfo
                docDecrypt.AppendChild(root)
                configInfoAsNode = docDecrypt.FirstChild.FirstChild
            Else
                configInfoAsNode = node.FirstChild
            End If

            returnVal = Create(configInfoAsNode)
        Catch e As Exception

        End Try
        Return returnVal
    End Function
    'Load xml file
    Private Shared Sub LoadXmlFile(ByVal doc As XmlDocument, ByVal fileName As String)
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            ' Clearing XmlResolver stops Load from fetching external DTDs or entities that the
            ' file references.
            doc.XmlResolver = Nothing
            doc.Load(fs)
        Finally
            If fs IsNot Nothing Then fs.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Writes the wrapper start tag and a type attribute holding the full type name and assembly
    ''' name. It then lets XmlSerializer write the object inside the wrapper and reparses the text
    ''' into a standalone element. Passing Nothing throws at GetType.
    ''' </summary>
    Private Shared Function Serialize(ByVal value As Object) As XmlNode
        Dim serializer As New XmlSerializer((value.GetType()))
        Dim sw As New StringWriter(CultureInfo.CurrentUICulture)
        Dim writer As New XmlTextWriter(sw)

        writer.WriteStartElement("XmlSerializerSection")
        writer.WriteAttributeString("type", (value.GetType().FullName & ", " + value.GetType().Assembly.FullName))

        SyncLock serializer
            serializer.Serialize(writer, value)
        End SyncLock
        writer.WriteEndElement()
        writer.Flush()
        Dim configSection As New XmlDocument()
        configSection.LoadXml(sw.ToString())

        Return configSection.DocumentElement
    End Function
    Private Shared Function Create(ByVal section As XmlNode) As Object
        Dim sectionElement As XmlNode = section
        Dim typeString As String = sectionElement.Attributes("type").Value

        ' throwOnError True makes an unresolvable type throw instead of returning Nothing. A
        ' missing type attribute also throws; Read catches both.
        Dim configType As Type = Type.GetType(typeString, True)
        Dim serializer As New XmlSerializer(configType)

        SyncLock serializer
            ' ChildNodes(0) is the serialized object inside the wrapper. XmlNodeReader streams it
            ' to the serializer without converting it back to text.
            Return serializer.Deserialize(New XmlNodeReader(sectionElement.ChildNodes(0)))

        End SyncLock
    End Function
End Class
