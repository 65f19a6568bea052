' Keeps one in-memory XML document, shared by every instance, that holds the executable path under
' settings/exe and profile paths under system elements keyed by name and profile number. Load must
' run first because it creates a starter file if none exists, parses it and remembers the path;
' before that, the document has no root element. Readers query the document by XPath, and writers
' find or create each element before setting its text. Nothing reaches disk until Save writes the
' document back to the path given to the last Load.
Imports System.IO
Imports System.Xml

Namespace CydaLor
Public Class XML
    Private Shared Xpadder_XML_Path As String
    Private Shared Xpadder_XML As New System.Xml.XmlDocument
    Sub Load(ByVal XML_Path As String)
        Xpadder_XML_Path = XML_Path
        If Not IO.File.Exists(XML_Path) Then Create(XML_Path)
        Xpadder_XML.Load(XML_Path)
    End Sub
    Sub Save()
        Xpadder_XML.Save(Xpadder_XML_Path)
    End Sub
    ''' <summary>
    ''' Writes a starter document with a root element and a settings child that holds the format
    ''' version, the creation time in the full date-time pattern and a debug flag of False. It has
    ''' no exe entry, so Read_EXE_Path returns Nothing until Write_EXE runs.
    ''' </summary>
    Private Sub Create(ByVal XML_Path As String)
        Using writer As XmlTextWriter = New XmlTextWriter(XML_Path, System.Text.Encoding.UTF8)
            writer.WriteStartDocument(True)
            writer.Formatting = Formatting.Indented
            writer.Indentation = 2
            writer.WriteStartElement("xpadder")
            writer.WriteStartElement("settings")
            writer.WriteElementString("xml_ver", "1.1")
            writer.WriteElementString("created", DateTime.Now.ToString("F"))
            writer.WriteElementString("debug", "False")
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Strips the characters that would break the single-quoted XPath literals built below, so
    ''' Tom's becomes Toms. Writers store the stripped name too, so lookups with the raw name still
    ''' match.
    ''' </summary>
    Private Function Check_Attribute_For_Illegal_Char(ByVal s As String) As String
        s = s.Replace("&", "")
        s = s.Replace("""", "")
        s = s.Replace("'", "")
        s = s.Replace("<", "")
        Return s
    End Function
#Region "Settings"
    Function Read_EXE_Path() As String
        Dim root As XmlNode = Xpadder_XML.DocumentElement
        Dim exe_node As XmlNode = root.SelectSingleNode("settings/exe")
        If exe_node IsNot Nothing Then
            Return exe_node.InnerText
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Each node is either found or newly created. Appending an element that already has that
    ''' parent only moves it to the end, so repeated calls update one exe element rather than adding
    ''' copies.
    ''' </summary>
    Sub Write_EXE(ByVal Value As String)
        Dim root As XmlElement = Xpadder_XML.DocumentElement
        Dim settings_element As XmlElement = Nothing
        Dim settings_node As XmlNode = root.SelectSingleNode("settings")
        If settings_node Is Nothing Then
            settings_element = Xpadder_XML.CreateElement("settings")
        Else
            settings_element = CType(settings_node, XmlElement)
        End If
        Dim exe_element As XmlElement = Nothing
        Dim exe_node As XmlNode = root.SelectSingleNode("settings/exe")
        If exe_node Is Nothing Then
            exe_element = Xpadder_XML.CreateElement("exe")
        Else
            exe_element = CType(exe_node, XmlElement)
        End If
        exe_element.InnerText = Value
        settings_element.AppendChild(exe_element)
        root.AppendChild(settings_element)
    End Sub
#End Region
#Region "Profiles"
    ''' <summary>
    ''' Deletes the whole system element with all its profiles, and reports whether one was found.
    ''' </summary>
    Function Remove_Profiles(ByVal System_Name As String) As Boolean
        System_Name = Check_Attribute_For_Illegal_Char(System_Name)
        Dim root As XmlNode = Xpadder_XML.DocumentElement
        Dim system_node As XmlNode = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If system_node IsNot Nothing Then
            system_node.ParentNode.RemoveChild(system_node)
            Return True
        End If
        Return False
    End Function
    Function Check_For_System(ByVal System_Name As String) As Boolean
        System_Name = Check_Attribute_For_Illegal_Char(System_Name)
        Dim root As XmlNode = Xpadder_XML.DocumentElement
        Dim system_node As XmlNode = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If system_node IsNot Nothing Then
            Return True
        End If
        Return False
    End Function
    Function Read_Profile(ByVal System_Name As String, ByVal Profile As Integer) As String
        System_Name = Check_Attribute_For_Illegal_Char(System_Name)
        Dim root As XmlNode = Xpadder_XML.DocumentElement
        ' The profile number is matched as text, so 2 matches only number="2". A missing system or
        ' number gives Nothing.
        Dim profile_node As XmlNode = root.SelectSingleNode("system[@name='" & System_Name & "']/profile[@number='" & Profile.ToString & "']")
        If profile_node IsNot Nothing Then
            Return profile_node.InnerText
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Example: on a document with no such system, Write_Profile("NES", 2, "p") builds &lt;system
    ''' name="NES"&gt;&lt;profile number="2"&gt;p&lt;/profile&gt;&lt;/system&gt; and attaches it to
    ''' the root. A second call with 2 finds both nodes and only replaces the text.
    ''' </summary>
    Sub Write_Profile(ByVal System_Name As String, ByVal Profile As Integer, ByVal Value As String)
        System_Name = Check_Attribute_For_Illegal_Char(System_Name)
        Dim root As XmlElement = Xpadder_XML.DocumentElement
        Dim system_element As XmlElement = Nothing
        Dim system_node As XmlNode = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If system_node Is Nothing Then
            system_element = Xpadder_XML.CreateElement("system")
            system_element.SetAttribute("name", System_Name)
        Else
            system_element = CType(system_node, XmlElement)
        End If
        Dim profile_element As XmlElement = Nothing
        Dim profile_node As XmlNode = root.SelectSingleNode("system[@name='" & System_Name & "']/profile[@number='" & Profile.ToString & "']")
        If profile_node Is Nothing Then
            profile_element = Xpadder_XML.CreateElement("profile")
            profile_element.SetAttribute("number", Profile.ToString)
        Else
            profile_element = CType(profile_node, XmlElement)
        End If
        profile_element.InnerText = Value
        system_element.AppendChild(profile_element)
        root.AppendChild(system_element)
    End Sub
#End Region
End Class
End Namespace
