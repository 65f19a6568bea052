' Stores per-system launch settings in a single XML document held in Shared fields, so every
' instance reads and writes the same document and file. Load must run before any other method: it
' records the path, writes a default skeleton through Create when the file is missing, then parses
' it. Settings are laid out as root/system[@name]/switch[@name], each switch holding exepath,
' command, type and lastrun child elements. The Write methods find or create each level in memory,
' the Read methods return Nothing (or 0 for type) when a level is missing, and only Save writes
' changes back to disk.
Imports System.IO
Imports System.Xml

Namespace CydaLor
Public Class XML

    ''' <summary>
    ''' Set by Load and reused by Save, so Save always writes to the file most recently loaded.
    ''' </summary>
    Private Shared Launcher_XML_Path As String
    ''' <summary>
    ''' Until Load succeeds this document has no root element, so every lookup that starts from
    ''' DocumentElement would fail on Nothing.
    ''' </summary>
    Private Shared Launcher_XML As New XmlDocument

    Public Sub Load(ByVal XML_Path As String)

        ' Load the XML document at XML_Path or create a default document if not present

        Launcher_XML_Path = XML_Path
        ' A missing file is first written as the default skeleton, so the Load call below always
        ' parses a file; that skeleton has no system elements yet.
        If File.Exists(XML_Path) = False Then Create(XML_Path)
        ' With no resolver, external resources referenced by the file, such as DTDs or entities,
        ' are not fetched while parsing.
        Launcher_XML.XmlResolver = Nothing
        Launcher_XML.Load(XML_Path)

    End Sub

    ''' <summary>
    ''' Writes the whole in-memory document, including every change made by the Write and Remove
    ''' methods since the last Save.
    ''' </summary>
    Public Sub Save()

        ' Saves the active XML document

        Launcher_XML.Save(Launcher_XML_Path)

    End Sub

    Public Function Check_For_System(ByVal System_Name As String) As Boolean

        ' ############ FUNCTION - Checks for the existance of a system

        Dim node As XmlNode
        Dim root As XmlElement

        root = Launcher_XML.DocumentElement
        ' The name is placed between single quotes in the XPath expression, so system and switch
        ' names passed to any method here must not contain a single quote.
        node = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If node Is Nothing = False Then Return True

        Return False

    End Function

    Public Function Get_Launch_Items(ByVal System_Name As String, ByVal Launch_Type As String) As ArrayList

        ' Returns array of all switches and which types have the correct path/command line info
        ' for Launch_Type 0 (Game Start), 1 (Game Exit) or 2 (Interface Exit)

        Dim root As XmlElement = Launcher_XML.DocumentElement
        Dim launch_items As ArrayList = New ArrayList
        ' Relative to the root, so only system elements that are direct children of the root are
        ' searched; an unknown system yields no switches.
        Dim _nodeList As XmlNodeList = root.SelectNodes("system[@name='" & System_Name & "']/switch")

        If _nodeList Is Nothing = False Then

            For Each _node As XmlNode In _nodeList
                For Each childNode As XmlNode In _node
                    ' The type text is compared exactly as a string, so a stored "0" matches
                    ' Launch_Type "0" but " 0" does not; a switch with two matching type elements
                    ' is added twice.
                    If childNode.Name.ToLower = "type" And childNode.InnerText = Launch_Type Then
                        Dim tmpStr As String = Nothing
                        ' Each matching switch must have exepath and command children and a name
                        ' attribute for these lookups to succeed.
                        tmpStr = childNode.ParentNode.SelectSingleNode("exepath").InnerText
                        tmpStr = tmpStr & "|" & childNode.ParentNode.SelectSingleNode("command").InnerText
                        tmpStr = tmpStr & "|" & childNode.ParentNode.Attributes("name").Value
                        ' Example: exepath "C:\a.exe", command "-x" and name "Tool" give
                        ' "C:\a.exe|-x|Tool"; callers split on "|", so a pipe inside any of these
                        ' values would shift the fields.
                        launch_items.Add(tmpStr)
                    End If
                Next
            Next

        End If
        ' No match returns Nothing rather than an empty list, so callers must test for Nothing
        ' before looping.
        If launch_items.Count > 0 Then Return launch_items

        Return Nothing

    End Function

    Public Sub Remove_Switch(ByVal System_Name As String, ByVal Switch_Name As String)

        ' ############ SUB - Removes the specified switch from the specified system

        Dim node As XmlNode
        Dim root As XmlElement

        root = Launcher_XML.DocumentElement
        node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']")
        ' Only the first matching switch is removed, a missing one is ignored, and the change
        ' stays in memory until Save.
        If node Is Nothing = False Then node.ParentNode.RemoveChild(node)

    End Sub

    Public Function Read_Path(ByVal System_Name As String, ByVal Switch_Name As String) As String

        ' ############ FUNCTION - Returns the full path to a file

        Dim root As XmlElement
        Dim node As XmlNode

        root = Launcher_XML.DocumentElement
        node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/exepath")
        ' Returns the element text unchanged, which may be an empty string; Nothing means the
        ' system, switch or exepath element is absent.
        If node Is Nothing = False Then Return node.InnerText

        Return Nothing

    End Function

    Public Sub Write_Path(ByVal System_Name As String, ByVal Switch_Name As String, ByVal Value As String)

        ' ############ SUB - Writes the full path to a file

        Dim root As XmlElement
        Dim parent As XmlElement
        Dim node As XmlNode
        Dim child As XmlElement
        Dim child_node As XmlNode
        Dim grand_child As XmlElement
        Dim grand_child_node As XmlNode

        root = Launcher_XML.DocumentElement
        parent = Nothing
        ' Each level is looked up and created on demand, so writing to a new system and switch
        ' builds system, switch and exepath in one call; new elements are appended after existing
        ' siblings.
        node = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If node Is Nothing Then
            parent = Launcher_XML.CreateElement("system")
            parent.SetAttribute("name", System_Name)
            root.AppendChild(parent)
        Else
            parent = node
        End If

        child = Nothing
        child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']")
        If child_node Is Nothing Then
            child = Launcher_XML.CreateElement("switch")
            child.SetAttribute("name", Switch_Name)
            ' Reached for a new switch under either an existing or a freshly created system,
            ' because parent holds whichever was used.
            parent.AppendChild(child)
        Else
            child = child_node
        End If

        grand_child = Nothing
        grand_child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/exepath")
        If grand_child_node Is Nothing Then
            grand_child = Launcher_XML.CreateElement("exepath")
            child.AppendChild(grand_child)
        Else
            grand_child = grand_child_node
        End If
        ' Replaces any existing content of exepath; nothing is written to disk until Save is
        ' called.
        grand_child.InnerText = Value

    End Sub

    Public Function Read_Command(ByVal System_Name As String, ByVal Switch_Name As String) As String

        ' ############ FUNCTION - Returns command line info

        Dim root As XmlElement
        Dim node As XmlNode

        root = Launcher_XML.DocumentElement
        node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/command")
        If node Is Nothing = False Then Return node.InnerText

        Return Nothing

    End Function

    ''' <summary>
    ''' Follows the same find-or-create steps as Write_Path, but targets the command element.
    ''' </summary>
    Public Sub Write_Command(ByVal System_Name As String, ByVal Switch_Name As String, ByVal Value As String)

        ' ############ SUB - Sets command line info

        Dim root As XmlElement
        Dim parent As XmlElement
        Dim node As XmlNode
        Dim child As XmlElement
        Dim child_node As XmlNode
        Dim grand_child As XmlElement
        Dim grand_child_node As XmlNode

        root = Launcher_XML.DocumentElement
        parent = Nothing
        node = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If node Is Nothing Then
            parent = Launcher_XML.CreateElement("system")
            parent.SetAttribute("name", System_Name)
            root.AppendChild(parent)
        Else
            parent = node
        End If

        child = Nothing
        child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']")
        If child_node Is Nothing Then
            child = Launcher_XML.CreateElement("switch")
            child.SetAttribute("name", Switch_Name)
            parent.AppendChild(child)
        Else
            child = child_node
        End If

        grand_child = Nothing
        grand_child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/command")
        If grand_child_node Is Nothing Then
            grand_child = Launcher_XML.CreateElement("command")
            child.AppendChild(grand_child)
        Else
            grand_child = grand_child_node
        End If
        grand_child.InnerText = Value

    End Sub

    Public Function Read_Type(ByVal System_Name As String, ByVal Switch_Name As String) As Integer

        ' ############ FUNCTION - Returns 0 (Game Launch) or 1 (Game Exit)

        Dim root As XmlElement
        Dim node As XmlNode

        root = Launcher_XML.DocumentElement
        node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/type")
        If node Is Nothing = False Then
            Try
                ' CInt parses the text as a number and rounds it, so "1" gives 1 and "2.6" gives
                ' 3; empty or non-numeric text throws and falls through to 0.
                Return CInt(node.InnerText)
            Catch ex As Exception

            End Try
        End If

        ' A missing type element and unreadable text both give 0, so they cannot be told apart
        ' from a stored 0.
        Return 0

    End Function

    ''' <summary>
    ''' Value is stored as given without checking, so Get_Launch_Items only matches it if it is
    ''' exactly "0", "1" or "2".
    ''' </summary>
    Public Sub Write_Type(ByVal System_Name As String, ByVal Switch_Name As String, ByVal Value As String)

        ' ############ SUB - Sets launch type either 0 (Game Launch) or 1 (Game Exit)

        Dim root As XmlElement
        Dim parent As XmlElement
        Dim node As XmlNode
        Dim child As XmlElement
        Dim child_node As XmlNode
        Dim grand_child As XmlElement
        Dim grand_child_node As XmlNode

        root = Launcher_XML.DocumentElement
        parent = Nothing
        node = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If node Is Nothing Then
            parent = Launcher_XML.CreateElement("system")
            parent.SetAttribute("name", System_Name)
            root.AppendChild(parent)
        Else
            parent = node
        End If

        child = Nothing
        child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']")
        If child_node Is Nothing Then
            child = Launcher_XML.CreateElement("switch")
            child.SetAttribute("name", Switch_Name)
            parent.AppendChild(child)
        Else
            child = child_node
        End If

        grand_child = Nothing
        grand_child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/type")
        If grand_child_node Is Nothing Then
            grand_child = Launcher_XML.CreateElement("type")
            child.AppendChild(grand_child)
        Else
            grand_child = grand_child_node
        End If
        grand_child.InnerText = Value

    End Sub

    Public Function Read_Last_Run(ByVal System_Name As String, ByVal Switch_Name As String) As String

        ' ############ FUNCTION - Returns the last time the program ran

        Dim root As XmlElement
        Dim node As XmlNode

        root = Launcher_XML.DocumentElement
        node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/lastrun")
        If node Is Nothing = False Then Return node.InnerText

        Return Nothing

    End Function

    ''' <summary>
    ''' Same find-or-create steps as Write_Path, targeting lastrun; callers store a formatted date
    ''' string here and then call Save.
    ''' </summary>
    Public Sub Write_Last_Run(ByVal System_Name As String, ByVal Switch_Name As String, ByVal Value As String)

        ' ############ SUB - Sets last time the program ran/exit

        Dim root As XmlElement
        Dim parent As XmlElement
        Dim node As XmlNode
        Dim child As XmlElement
        Dim child_node As XmlNode
        Dim grand_child As XmlElement
        Dim grand_child_node As XmlNode

        root = Launcher_XML.DocumentElement
        parent = Nothing
        node = root.SelectSingleNode("system[@name='" & System_Name & "']")
        If node Is Nothing Then
            parent = Launcher_XML.CreateElement("system")
            parent.SetAttribute("name", System_Name)
            root.AppendChild(parent)
        Else
            parent = node
        End If

        child = Nothing
        child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']")
        If child_node Is Nothing Then
            child = Launcher_XML.CreateElement("switch")
            child.SetAttribute("name", Switch_Name)
            parent.AppendChild(child)
        Else
            child = child_node
        End If

        grand_child = Nothing
        grand_child_node = root.SelectSingleNode("system[@name='" & System_Name & "']/switch[@name='" & Switch_Name & "']/lastrun")
        If grand_child_node Is Nothing Then
            grand_child = Launcher_XML.CreateElement("lastrun")
            child.AppendChild(grand_child)
        Else
            grand_child = grand_child_node
        End If
        grand_child.InnerText = Value

    End Sub

    Public Function Compile_Switches(ByVal System_Name As String) As ArrayList

        ' ############ FUNCTION - Returns a list of avaialble switches for the specified system

        Dim root As XmlElement
        Dim nodeList As XmlNodeList
        Dim switch_names As ArrayList
        Dim node As XmlNode

        root = Launcher_XML.DocumentElement
        ' SelectNodes returns an empty list when nothing matches, so an unknown system gives an
        ' empty list rather than Nothing.
        nodeList = root.SelectNodes("system[@name='" & System_Name & "']/switch")
        If nodeList Is Nothing = False Then
            switch_names = New ArrayList
            For Each node In nodeList
                ' Every switch must carry a name attribute, since Attributes("name") is used
                ' directly before Specified is checked.
                If node.Attributes("name").Specified = True Then switch_names.Add(node.Attributes("name").Value)
            Next
            ' Sorted with the default comparer, so the order follows the current culture's string
            ' comparison rather than the document order.
            switch_names.Sort()

            Return switch_names
        End If

        Return Nothing

    End Function

    Private Sub Create(ByVal XML_Path As String)

        ' ############ SUB -  If the XML file does not exsist, this creates the default structure

        Using xml_writer As New XmlTextWriter(XML_Path, System.Text.Encoding.UTF8)
            ' The argument True writes standalone="yes" into the XML declaration; formatting set
            ' on the next lines still applies to the elements written afterwards.
            xml_writer.WriteStartDocument(True)
            xml_writer.Formatting = Formatting.Indented
            xml_writer.Indentation = 2
            xml_writer.WriteStartElement("quicklaunch_pbx")
            xml_writer.WriteStartElement("settings")
            xml_writer.WriteElementString("xml_ver", "1.1")
            ' The "F" pattern writes the full date and time in the current culture's format, so
            ' the stored text depends on the machine's locale.
            xml_writer.WriteElementString("created", Date.Now.ToString("F"))
            xml_writer.WriteElementString("debug", "False")
            xml_writer.WriteEndElement()
            ' Closes the root element, leaving settings as its only child until the Write methods
            ' add system elements.
            xml_writer.WriteEndElement()
            xml_writer.WriteEndDocument()
            xml_writer.Close()
        End Using

    End Sub

End Class
End Namespace
