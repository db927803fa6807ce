' Stores and loads XML-serializable objects as named sections of an XML configuration file, by
' default ApplicationConfig.xml in the application's startup folder. Write serializes the value
' with XmlSerializer into an XmlSerializerSection element whose type attribute records the type
' and its assembly. It can optionally encrypt that element with the XCrypt engine, then places it
' under /configuration/<sectionName> and rewrites the whole file. Read reverses the path: it finds
' the section, decrypts an encryptedData child if one is present, and Create rebuilds the object
' from the recorded type. ADLLS declares entry points of the native library A0.
Imports System
Imports System.Globalization
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.Serialization

Imports System.IO

''' <summary>
''' Has only Shared members; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class ConfigManager
    Private Sub New()

    End Sub

    Private Const m_defaultFileName As String = "ApplicationConfig.xml"
    Private m_singleton As ConfigManager = Nothing

    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object)
        ' Writes unencrypted to the default file.
        Write(sectionName, configValue, False)
    End Sub

    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object, ByVal needEncrypt As Boolean)
        Dim fileName As String = System.Windows.Forms.Application.StartupPath + "\" + m_defaultFileName
        Write(fileName, sectionName, configValue, needEncrypt)
    End Sub
    ''' <summary>
    ''' A missing file starts a new document. A file that exists but fails to parse is replaced by
    ''' an empty configuration root, so its earlier sections are lost on save. Other exceptions
    ''' propagate to the caller, including a section name rejected by CreateElement or by the XPath
    ''' query.
    ''' </summary>
    Public Shared Sub Write(ByVal fileName As String, ByVal sectionName As String, ByVal configValue As Object, ByVal needEncrypt As Boolean)

        ' Serialization runs before the file is touched, so a value XmlSerializer cannot handle
        ' throws without changing the file.
        Dim newNode As XmlNode = Serialize(configValue)

        ' Load existing xml file
        Dim xmlDoc As XmlDocument = New XmlDocument()

        Dim xmlFileName As String = fileName
        If (System.IO.File.Exists(xmlFileName)) Then
            Try
                LoadXmlFile(xmlDoc, xmlFileName)
            Catch xmlEx As XmlException
                xmlDoc = New XmlDocument()
                xmlDoc.AppendChild(xmlDoc.CreateElement("configuration"))
            End Try
        Else
            Dim confignode As XmlNode = xmlDoc.CreateElement("configuration")
            xmlDoc.AppendChild(confignode)

        End If

        ' Find existing details tag with required name
        Dim detailsNode As XmlNode = xmlDoc.SelectSingleNode("/configuration/" + sectionName)
        ' An existing section has all its children and attributes removed, so a write replaces its
        ' content rather than adding to it.
        If (Not detailsNode Is Nothing) Then
            detailsNode.RemoveAll()
        Else
            ' Create a new details node with required name
            detailsNode = xmlDoc.CreateElement(sectionName)

            ' Append it to root node
            Dim rootNode As XmlNode = xmlDoc.SelectSingleNode("/configuration")
            rootNode.AppendChild(detailsNode)
        End If

        'encrypt value to xml string.
        If (needEncrypt) Then

            ' The whole XmlSerializerSection element, type attribute included, is encrypted. Read
            ' expects exactly this layout: a single encryptedData child whose inner XML is the
            ' engine's output.
            Dim xmlString As String = newNode.OuterXml
            Dim cryptoService As XCrypt.XCryptEngine = New XCrypt.XCryptEngine()
            cryptoService.InitializeEngine(VbLibrary.XCrypt.XCryptEngine.AlgorithmType.TripleDES)
            xmlString = cryptoService.Encrypt(xmlString)

            Dim encryptedNode As XmlNode = detailsNode.OwnerDocument.CreateElement("encryptedData")
            encryptedNode.InnerXml = xmlString
            detailsNode.AppendChild(encryptedNode)
        Else
            ' Import details node into the document
            Dim importedNode As XmlNode = xmlDoc.ImportNode(newNode, True)

            ' Insert details node inside required tag
            detailsNode.AppendChild(importedNode)
        End If

        Dim file As FileStream = Nothing
        Try
            ' FileMode.Create truncates the file, so the whole document is written back with every
            ' other section.
            file = New FileStream(xmlFileName, FileMode.Create)

            xmlDoc.Save(file)

            file.Flush()

        Finally
            If (Not file Is Nothing) Then file.Dispose()

        End Try

    End Sub
    Public Shared Function Read(ByVal sectionName As String) As [Object]
        Dim fileName As String = System.Windows.Forms.Application.StartupPath + "\" + m_defaultFileName
        Return Read(fileName, sectionName)
    End Function
    ''' <summary>
    ''' Returns Nothing when the file or section is missing, and also on any failure, since every
    ''' exception is swallowed. A wrong key, an unknown type or a schema mismatch all look the same
    ''' as an absent section.
    ''' </summary>
    Public Shared Function Read(ByVal fileName As String, ByVal sectionName As String) As [Object]
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xmlFileName As String = fileName
        Dim config As Object = Nothing
        Try
            If (File.Exists(xmlFileName)) Then
                LoadXmlFile(xmlDoc, xmlFileName)
            Else
                Return Nothing
            End If

            ' Find required node inside root
            Dim detailsNode As XmlNode = xmlDoc.SelectSingleNode("/configuration/" + sectionName)
            If (detailsNode Is Nothing) Then Return Nothing

            detailsNode = detailsNode.CloneNode(True)

            ' Check encrypted data node
            Dim encryptedDataNode As XmlNode = detailsNode.SelectSingleNode("encryptedData")
            Dim decryptedData As String = ""

            Dim tempNode As XmlNode

            If Not encryptedDataNode Is Nothing Then
                Dim encryptedString As String = encryptedDataNode.InnerXml

                Dim cryptoService As XCrypt.XCryptEngine = New XCrypt.XCryptEngine()
                cryptoService.InitializeEngine(VbLibrary.XCrypt.XCryptEngine.AlgorithmType.TripleDES)
                decryptedData = cryptoService.Decrypt(encryptedString)

                ' Load decrypted xml string
                Dim secureDoc As XmlDocument = New XmlDocument()
                ' The decrypted text becomes the inner XML of a wrapper element named after the
                ' section, so FirstChild.FirstChild is the restored XmlSerializerSection element.
                ' This mirrors the unencrypted case, where detailsNode.FirstChild is that element.
                Dim secureRoot As XmlNode = secureDoc.CreateElement(sectionName)
                secureRoot.InnerXml = decryptedData
                secureDoc.AppendChild(secureRoot)

                tempNode = secureDoc.FirstChild.FirstChild
            Else
                tempNode = detailsNode.FirstChild
            End If

            config = Create(tempNode)

        Catch ex As Exception
            ' Ignore exceptions
        End Try

        Return config
    End Function
    ''' <summary>
    ''' Clearing XmlResolver stops the loader from resolving external DTDs or entities named in the
    ''' file. The stream is opened read-only and is disposed even when parsing throws.
    ''' </summary>
    Private Shared Sub LoadXmlFile(ByVal doc As XmlDocument, ByVal fileName As String)
        Dim file As FileStream = Nothing
        Try
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            doc.XmlResolver = Nothing
            doc.Load(file)

        Finally
            If (Not file Is Nothing) Then file.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Wraps the serializer output in an XmlSerializerSection element whose type attribute has the
    ''' form "Full.Type.Name, AssemblyFullName", the string Create later passes to Type.GetType. The
    ''' text is parsed into a new document and its root is returned, so callers must import the node
    ''' before appending it elsewhere.
    ''' </summary>
    Private Shared Function Serialize(ByVal value As [Object]) As XmlNode
        Dim ser As XmlSerializer = New XmlSerializer(value.[GetType]())

        Dim output As StringWriter = New StringWriter(CultureInfo.CurrentUICulture)

        Dim writer As XmlTextWriter = New XmlTextWriter(output)

        '<XmlSerializerSection type="">
        writer.WriteStartElement("XmlSerializerSection")
        writer.WriteAttributeString("type", value.[GetType]().FullName + ", " + value.[GetType]().Assembly.FullName)

        SyncLock ser
            ser.Serialize(writer, value)
        End SyncLock

        '</XmlSerializerSection>
        writer.WriteEndElement()
        writer.Flush()

        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.LoadXml(output.ToString())

        Return xmlDoc.DocumentElement
    End Function

    ''' <summary>
    ''' Creates an object from an XML section in the configuration file. The type of object
    ''' created is defined by the type attribute on the XmlSerializerSection node. 
    ''' </summary>
    Private Shared Function Create(ByVal section As XmlNode) As [Object]
        '<XmlSerializerSection type="">
        Dim cfgNode As XmlNode = section

        ' Get type attribute
        Dim typeName As String = cfgNode.Attributes("type").Value

        ' Get type object
        Dim xmlType As Type = Type.GetType(typeName, True)

        'get the configration
        Dim serializer As XmlSerializer = New XmlSerializer(xmlType)

        ' Type.GetType is called with throwOnError True, so a missing type or assembly throws, and
        ' Read swallows that exception. The wrapper's first child is the element XmlSerializer
        ' wrote, and the node reader is positioned on it for deserialization.
        SyncLock serializer

            Dim xmlReader As XmlNodeReader = New XmlNodeReader(cfgNode.ChildNodes(0))

            ' Deserializes the bound configuration object from the XML section node
            Return serializer.Deserialize(xmlReader)
        End SyncLock
    End Function
End Class

''' <summary>
''' Declares entry points of native library A0 with Ansi string marshalling, each Alias matching its
''' member name. The StepInFuc parameter is marshalled as a function pointer, so the managed
''' delegate must stay referenced for as long as native code may call it.
''' </summary>
Public Class ADLLS
    ''' <summary>
    ''' String parameters go by value as ANSI buffers (Mono has no ByRef-string marshalling for Declare).
    ''' </summary>
    Public Declare Ansi Function I Lib "A0" Alias "I" (ByVal ServName As String, ByVal UserName As String, ByVal PassWord As String) As Integer

    Public Declare Ansi Function A Lib "A0" Alias "A" (ByVal iMasterBility As Integer, _
                                        ByVal strLoginName As String, _
                                        ByVal strItemName As String, _
                                        ByVal strDbName As String, _
                                        ByVal strDir As String, _
                                        ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer

    Public Declare Ansi Function G Lib "A0" Alias "G" (ByVal dbName As String) As Integer

    Public Declare Ansi Function M Lib "A0" Alias "M" (ByVal dbName As String) As Integer

    Public Declare Ansi Function WriteCount Lib "A0" Alias "WriteCount" (ByVal i As Integer) As Integer

    Public Declare Ansi Function H Lib "A0" Alias "H" () As UInt32

    Public Declare Ansi Function R Lib "A0" Alias "R" () As Integer

    Public Declare Ansi Function W Lib "A0" Alias "W" (ByVal Version As String) As Boolean

    Public Declare Ansi Function WU Lib "A0" Alias "WU" (ByVal UserID As Integer) As Boolean

    Public Declare Ansi Function C Lib "A0" Alias "C" (ByVal strFormula As String) As Double

    Public Declare Ansi Function T Lib "A0" Alias "T" (ByVal dbName As String) As Integer

    Public Declare Ansi Function U Lib "A0" Alias "U" () As Integer

    Public Declare Ansi Function RDE Lib "A0" Alias "RDE" () As String

    Public Declare Ansi Function WDE Lib "A0" Alias "WDE" (ByVal i1 As Integer, ByVal i2 As Integer, ByVal i3 As Integer, ByVal i4 As Integer, _
                               ByVal i5 As Integer, ByVal i6 As Integer, ByVal i7 As Integer, ByVal i8 As Integer) As Integer

    Public Declare Ansi Function N Lib "A0" Alias "N" (ByVal dbName As String) As Boolean

    Public Declare Ansi Sub CL Lib "A0" Alias "CL" ()

    Public Declare Ansi Sub SetVersion Lib "A0" Alias "SetVersion" (ByVal ver As Integer)
End Class
