Option Strict Off
Option Explicit On
Imports System.Xml
Module ModXML
    ''' <summary>
    ''' The l_ arrays are parallel and indexed together. Index 0 is an unused placeholder, and every
    ''' loop starts at 1.
    ''' </summary>
    Public l_ProgramName() As String
    Public l_ProgramPath() As String
    Public l_ProgramAuto() As String
    Public l_ProgramFullPath() As String

    ''' <summary>
    ''' Values used are 1 (add to saved list) and 3 (delete from saved list). Any other value leaves
    ''' the entry as it is.
    ''' </summary>
    Public l_NeedProcessFlag() As Int16
    ''' <summary>
    ''' g_ProgramPos is both the last used index and the number of startable programs in the
    ''' parallel g_ arrays. It is 0 when none are found.
    ''' </summary>
    Public g_ProgramPos As Integer
    Public g_ProgramName() As String
    Public g_ProgramExe() As String
    Public g_ProgramIcon() As String
    Public g_ProgramAuto() As String


    Public Sub InitPcVerProgramXML()
        Dim xmlUtil As clsXMLLaunchpad
        Dim xmlPath As String = Application.StartupPath & "\ProgramInit.xml"

        Try
            ' Every array is reset to the single placeholder slot so a repeat call does not keep
            ' entries from an earlier run.
            ReDim l_ProgramName(0)
            ReDim l_ProgramPath(0)
            ReDim l_ProgramAuto(0)
            ReDim l_ProgramFullPath(0)
            ReDim l_NeedProcessFlag(0)
            g_ProgramPos = 0
            ReDim g_ProgramName(g_ProgramPos)
            ReDim g_ProgramExe(g_ProgramPos)
            ReDim g_ProgramIcon(g_ProgramPos)
            ReDim g_ProgramAuto(g_ProgramPos)

            xmlUtil = New clsXMLLaunchpad()
            'Check whether the XML file is available
            If Not xmlUtil.XmlValidate(xmlPath) Then
                If Not xmlUtil.XmlCreate(xmlPath) Then
                    MsgBox("Error on creating xml", MsgBoxStyle.Critical)
                End If
            End If
            'Retrieve for display
            xmlUtil.XmlRetrieve(xmlPath)

            Dim PrgPos As Integer
            Dim ProgFolderPath As String
            Dim programInfoPath As String
            Dim i As Integer
            Dim CurrentPos As Integer
            For PrgPos = 1 To l_ProgramName.GetUpperBound(0)
                ' Saved folder paths get a trailing backslash. This lets the case-insensitive
                ' match against RelatedProgramPath succeed, and lets "ProgramInfo.xml" and the exe
                ' name be appended directly. For example, "Apps\Foo" becomes "Apps\Foo\".
                If Right(l_ProgramPath(PrgPos), 1) <> "\" Then
                    l_ProgramPath(PrgPos) = l_ProgramPath(PrgPos) & "\"
                End If
            Next
            ' CurrentPos starts at the last saved entry and grows with each new folder, so later
            ' folders are also checked against the ones just added.
            CurrentPos = l_ProgramName.GetUpperBound(0)

            Dim myFolderinfo As New IO.DirectoryInfo(CurrDriveLetter & CurrProgFolder & "\")
            Dim myProgramFolder As IO.DirectoryInfo
            For Each myProgramFolder In myFolderinfo.GetDirectories
                ' DoEvents keeps the form responsive while many folders are scanned.
                Application.DoEvents()
                ProgFolderPath = CurrDriveLetter & CurrProgFolder & "\" & myProgramFolder.Name
                programInfoPath = ProgFolderPath & "\ProgramInfo.xml"
                If FileExists(programInfoPath) = True Then
                    'means it is a launchpad program

                    'Try To add it to now array
                    Dim ExistingProgramFound As Boolean
                    Dim RelatedProgramPath As String
                    ExistingProgramFound = False

                    ' Folder paths are kept without the drive letter, which is prepended only when
                    ' a file is opened. The trailing backslash matches the form set above.
                    RelatedProgramPath = CurrProgFolder & "\" & myProgramFolder.Name & "\"
                    For i = 1 To CurrentPos
                        If LCase(l_ProgramPath(i)) = LCase(RelatedProgramPath) Then
                            ExistingProgramFound = True
                            Exit For
                        End If
                    Next
                    If ExistingProgramFound = False Then
                        CurrentPos = CurrentPos + 1
                        ReDim Preserve l_ProgramName(CurrentPos)
                        ReDim Preserve l_ProgramPath(CurrentPos)
                        ReDim Preserve l_ProgramAuto(CurrentPos)
                        ReDim Preserve l_ProgramFullPath(CurrentPos)
                        ReDim Preserve l_NeedProcessFlag(CurrentPos)

                        ' New folders start as "Unknown" with auto-start "0" and no full path.
                        ' Flag 1 makes the final loop add them to the saved list.
                        l_ProgramName(CurrentPos) = "Unknown"
                        l_ProgramPath(CurrentPos) = RelatedProgramPath
                        l_ProgramAuto(CurrentPos) = "0"
                        l_ProgramFullPath(CurrentPos) = ""
                        l_NeedProcessFlag(CurrentPos) = 1
                    End If
                End If
            Next
            myFolderinfo = Nothing

            'Go thru the check of content from XML file(1) if program exists in related folder, (2) get ProgramName, (3) get EXE file path
            For PrgPos = 1 To CurrentPos
                Dim programExeFileName As String = ""
                Dim programInfoName As String = ""
                ' The default icon name is used when the info file gives none.
                Dim programIconFileName As String = "Default.ico"
                Dim programExeFullPath As String = ""

                Dim foundProgramFullPath As Boolean = False

                ' A non-empty full path whose file exists takes priority over the folder path. Its
                ' own directory is then searched for ProgramInfo.xml.
                If Trim(l_ProgramFullPath(PrgPos)) <> "" Then  'New version of writing 7.0.5 - Will only save - programFullPath instead of program Path, so no need to loop for full program 
                    If FileExists(l_ProgramFullPath(PrgPos)) Then
                        foundProgramFullPath = True
                    End If
                End If

                If foundProgramFullPath = True Then

                    programExeFullPath = l_ProgramFullPath(PrgPos)

                    Dim localProgramPath As String
                    localProgramPath = System.IO.Path.GetDirectoryName(l_ProgramFullPath(PrgPos))

                    If FileExists(localProgramPath & "\ProgramInfo.xml") Then
                        Try
                            Dim xmlDocument As XmlDocument = New XmlDocument()
                            Dim programNodes As XmlNodeList
                            Dim programNode As XmlNode

                            ' Setting no resolver stops the loader from fetching external DTDs or
                            ' entities named in the file.
                            xmlDocument.XmlResolver = Nothing
                            xmlDocument.Load(localProgramPath & "\ProgramInfo.xml")
                            programNodes = xmlDocument.SelectNodes("//Program")

                            'get the 1st program and go on
                            For Each programNode In programNodes
                                If Not programNode Is Nothing Then
                                    programInfoName = programNode.Attributes("Name").Value

                                    programExeFileName = programNode.SelectSingleNode("ExeName").InnerXml
                                    programIconFileName = programNode.SelectSingleNode("IconName").InnerXml

                                    Exit For
                                End If

                            Next

                            xmlDocument = Nothing

                        Catch ex As Exception
                            'do nothing

                        End Try
                    End If
                    ' The icon is joined to the directory even when ProgramInfo.xml was absent or
                    ' unreadable, giving "<dir>\Default.ico".
                    programIconFileName = localProgramPath & "\" & programIconFileName


                Else
                    If FileExists(CurrDriveLetter & l_ProgramPath(PrgPos) & "ProgramInfo.xml") Then

                        Try
                            Dim xmlDocument As XmlDocument = New XmlDocument()
                            Dim programNodes As XmlNodeList
                            Dim programNode As XmlNode

                            xmlDocument.XmlResolver = Nothing
                            xmlDocument.Load(CurrDriveLetter & l_ProgramPath(PrgPos) & "ProgramInfo.xml")
                            programNodes = xmlDocument.SelectNodes("//Program")

                            'get the 1st program and go on
                            For Each programNode In programNodes
                                If Not programNode Is Nothing Then
                                    programInfoName = programNode.Attributes("Name").Value

                                    programExeFileName = programNode.SelectSingleNode("ExeName").InnerXml
                                    programIconFileName = programNode.SelectSingleNode("IconName").InnerXml

                                    Exit For
                                End If

                            Next

                            xmlDocument = Nothing

                        Catch ex As Exception
                            'do nothing
                        End Try

                        ' Without an ExeName the exe path stays empty, so this entry ends up
                        ' flagged 3 below.
                        If Trim(programExeFileName) <> "" Then
                            programExeFullPath = CurrDriveLetter & l_ProgramPath(PrgPos) & programExeFileName
                            programIconFileName = CurrDriveLetter & l_ProgramPath(PrgPos) & programIconFileName

                        End If

                    End If
                End If

                ' Only entries whose executable exists are copied into the g_ arrays. Every other
                ' entry is marked 3 for deletion, which also replaces the 1 on a new folder.
                If Trim(programExeFullPath) <> "" Then
                    If FileExists(programExeFullPath) Then
                        g_ProgramPos = g_ProgramPos + 1
                        ReDim Preserve g_ProgramName(g_ProgramPos)
                        ReDim Preserve g_ProgramExe(g_ProgramPos)
                        ReDim Preserve g_ProgramIcon(g_ProgramPos)
                        ReDim Preserve g_ProgramAuto(g_ProgramPos)

                        g_ProgramExe(g_ProgramPos) = programExeFullPath
                        g_ProgramIcon(g_ProgramPos) = programIconFileName
                        g_ProgramAuto(g_ProgramPos) = l_ProgramAuto(PrgPos)

                        ' Name priority is the Name attribute from ProgramInfo.xml, then the saved
                        ' name, then the exe file name. "Unknown" and "" count as no saved name,
                        ' so "C:\Apps\Foo\Foo.exe" gives "Foo".
                        If Trim(programInfoName) <> "" Then
                            g_ProgramName(g_ProgramPos) = programInfoName
                            ' Updating l_ProgramName here means a new entry is saved under the
                            ' name from its info file rather than "Unknown".
                            If LCase(programInfoName) <> LCase(l_ProgramName(PrgPos)) Then
                                l_ProgramName(PrgPos) = programInfoName
                            End If

                        Else
                            If l_ProgramName(PrgPos) = "Unknown" Or l_ProgramName(PrgPos) = "" Then

                                Dim programExeFileNameOnly As String
                                programExeFileNameOnly = System.IO.Path.GetFileNameWithoutExtension(programExeFullPath)

                                l_ProgramName(PrgPos) = programExeFileNameOnly
                                g_ProgramName(g_ProgramPos) = programExeFileNameOnly
                            Else
                                g_ProgramName(g_ProgramPos) = l_ProgramName(PrgPos) 'use name from initial xml
                            End If
                        End If
                    Else
                        l_NeedProcessFlag(PrgPos) = 3
                    End If
                Else
                    l_NeedProcessFlag(PrgPos) = 3
                End If


            Next
            For PrgPos = 1 To l_ProgramName.GetUpperBound(0)
                Select Case l_NeedProcessFlag(PrgPos)
                    Case 1 'Add to xml
                        ' A taken name gets the first free suffix from (1) to (100), each tried on
                        ' the base name, so "Foo" becomes "Foo(1)" and never "Foo(1)(2)". If all
                        ' 100 are taken, the base name is added unchanged.
                        If xmlUtil.XmlDuplicateName(xmlPath, l_ProgramName(PrgPos)) Then
                            Dim j As Integer
                            For j = 1 To 100
                                If Not xmlUtil.XmlDuplicateName(xmlPath, l_ProgramName(PrgPos) & "(" & j & ")") Then
                                    l_ProgramName(PrgPos) = l_ProgramName(PrgPos) & "(" & j & ")"
                                    Exit For
                                End If
                            Next j
                        End If

                        Dim strInfo As clsXMLLaunchpad.XmlInfo
                        strInfo.ProgramName = l_ProgramName(PrgPos)
                        strInfo.ProgramPath = l_ProgramPath(PrgPos)
                        strInfo.AutoLaunch = l_ProgramAuto(PrgPos)
                        strInfo.ProgramFullPath = l_ProgramFullPath(PrgPos)
                        ' The result of XmlAdd is not acted on either way.
                        If Not xmlUtil.XmlAdd(xmlPath, strInfo) Then
                        Else
                        End If
                    Case 3 'Delete from XML
                        ' Deletion is by name. Flag 3 is only set when no executable was found,
                        ' and the rename further down only runs when one was found, so this name
                        ' is still the one it had before the matching pass.
                        If Not xmlUtil.XmlDelete(xmlPath, l_ProgramName(PrgPos)) Then
                        Else
                        End If
                End Select
            Next PrgPos

        Catch ex As Exception
            ' Any exception shows its message and skips all remaining steps. Adds and deletes
            ' already written to the list file stay written.
            MsgBox(ex.Message)
        End Try
        xmlUtil = Nothing

    End Sub


    ''' <summary>
    ''' Passing Nothing as the encoding writes UTF-8 with no encoding attribute in the declaration.
    ''' </summary>
    Public Sub WriteXML()
        ' Creating a instance for XmlTextWriter class
        Dim xmlWrite As New XmlTextWriter(Application.StartupPath & "\myXmFile.xml", Nothing)

        xmlWrite.WriteStartDocument() ' Write xml start document tag

        xmlWrite.WriteComment("First Comment XmlTextWriter Sample Example") ' Write first comment
        xmlWrite.WriteComment("myXmlFile.xml in root dir") ' Write next comment

        ' Write root element
        xmlWrite.WriteStartElement("Student")

        ' Start a Student
        xmlWrite.WriteStartElement("r", "RECORD", "urn:record")

        ' Write the Name
        xmlWrite.WriteStartElement("Name", "")
        xmlWrite.WriteString("Student") ' Write string value
        xmlWrite.WriteEndElement() ' Write end of element

        ' Write the Address
        xmlWrite.WriteStartElement("Address", "")
        xmlWrite.WriteString("Colony") ' Write string value
        xmlWrite.WriteEndElement() ' Write end of element

        'Write the Characters 
        xmlWrite.WriteStartElement("Char")
        Dim charValues() As Char = {"b"c, "l"c, "l"c}
        xmlWrite.WriteChars(charValues, 0, charValues.Length)
        xmlWrite.WriteEndElement()

        ' WriteEndDocument also closes the still open RECORD and Student elements.
        xmlWrite.WriteEndDocument() ' End of document
        xmlWrite.Close() ' close xml writer
    End Sub

    Public Sub ReadXML()
        ' Creating a instance of XmlTextReader class
        Dim xmlRead As New XmlTextReader(Application.StartupPath & "\books.xml")
        xmlRead.XmlResolver = Nothing
        ' The first Read lands on the first node, which is the XML declaration when the file has
        ' one.
        xmlRead.Read() ' Read the xml document
        If xmlRead.HasValue Then
            xmlRead.MoveToElement() ' Move to node element of xml document
            ' Show the operations by writing to the console window
            Console.WriteLine("XmlTextReader Properties Test")
            Console.WriteLine("===================")
            ' Read this element's properties and display them on console
            Console.WriteLine("Name:" + xmlRead.Name)
            Console.WriteLine("Base URI:" + xmlRead.BaseURI)
            Console.WriteLine("Local Name:" + xmlRead.LocalName)
            Console.WriteLine("Attribute Count:" + xmlRead.AttributeCount.ToString)
            Console.WriteLine("Depth:" + xmlRead.Depth.ToString) ' Depth of the node
            Console.WriteLine("Line Number:" + xmlRead.LineNumber.ToString)
            Console.WriteLine("Node Type:" + xmlRead.NodeType.ToString)
            Console.WriteLine("Value:" + xmlRead.Value)
        End If
        xmlRead.Close()
    End Sub

    Public Sub ReadXMLTest()
        Dim xmlRead As New XmlTextReader(Application.StartupPath & "\testXML.xml")
        Try
            xmlRead.XmlResolver = Nothing
            xmlRead.Read() ' Read the xml document
            If xmlRead.HasValue Then
                xmlRead.MoveToElement() ' Move to node element of xml document
                ' Item(1) is the second attribute of the current node and throws if there are fewer
                ' than two.
                MsgBox(xmlRead.Item(1))
            End If
        Finally
            xmlRead.Close()
        End Try
    End Sub

    Public Sub WriteXMLFamily()
        ' Creating a instance of XMLTextWriter
        ' File will be created in the application startup directory
        Dim xmlWrite As New XmlTextWriter(Application.StartupPath & "\family2.xml", New System.Text.UTF8Encoding)

        ' Set the formatting of Xml Text.
        xmlWrite.Formatting = Formatting.Indented ' Make an indent
        xmlWrite.Indentation = 4 ' Indent by 4 spaces

        ' Start writing With the start Of the document.
        xmlWrite.WriteStartDocument()

        'Write the root Element.
        xmlWrite.WriteStartElement("family") ' Start Root element

        ' Write the name of the family member
        xmlWrite.WriteStartElement("Name") ' Start name element
        xmlWrite.WriteAttributeString("Gender", "Male") ' Set the gender attribute of the element
        xmlWrite.WriteElementString("firstname", "Tom") ' Set the value of the firstname
        xmlWrite.WriteElementString("lastname", "Smith") ' Set the value of the lastname
        xmlWrite.WriteEndElement() ' Write the close tag For the Name element
        ' End of the Name Element

        ' Start the second record in New element
        xmlWrite.WriteStartElement("Name") ' Begin New name element
        xmlWrite.WriteAttributeString("Gender", "Female") ' Set the gender attribute Of the element
        xmlWrite.WriteElementString("firstname", "Dale") ' Set the firstname of the element
        xmlWrite.WriteElementString("lastname", "Smith") ' Set the lastname of the element
        xmlWrite.WriteEndElement() ' Write the close tag For the Name element
        'End of the Name element

        ' End of the document
        xmlWrite.WriteEndDocument()
        xmlWrite.Close() 'close xmlwriter
    End Sub

    Public Sub ReadXMLFamily()
        ' Make new instance of XMLTextReader and read the family.xml file from the application startup directory.
        Dim xmlRead As New XmlTextReader(Application.StartupPath & "\family.xml")
        xmlRead.XmlResolver = Nothing

        ' Disable whitespace so that we don’t have to read over it in the output.
        xmlRead.WhitespaceHandling = WhitespaceHandling.None ' Disable all whitespaces

        ' Read the Declaration element
        xmlRead.Read()

        ' Start reading elements
        xmlRead.Read()

        ' Loop over the elements until the end of file is reached
        Do While Not xmlRead.EOF
            ' Read next element
            xmlRead.Read()

            ' Break out of loop if we have reached the end of file.
            If Not xmlRead.IsStartElement() Then Exit Do

            ' Read the gender attribute of the element.
            Dim gender = xmlRead.GetAttribute("Gender")

            ' Go to the start of the next element
            xmlRead.Read()

            ' Read the child value of firstname
            Dim fName = xmlRead.ReadElementString("firstname")
            ' Read the child value of lastname
            Dim lName = xmlRead.ReadElementString("lastname")

            ' Print all the information on the screen...
            MsgBox("Gender: " & gender & " FirstName: " & fName & " LastName: " & lName)
        Loop
        xmlRead.Close()
    End Sub

    Public Sub ReadXML2()
        Dim comments As Integer, attributes As Integer, document As Integer
        Dim element As Integer, entity As Integer, process As Integer
        Dim declarations As Integer, whiteSpaces As Integer
        ' Creating a instance for XMLTextReader
        Dim xmlRead As New XmlTextReader(Application.StartupPath & "\books.xml")
        xmlRead.XmlResolver = Nothing
        ' Loop through all the values of xml file's nodes, and through the attributes of each node
        While xmlRead.MoveToNextAttribute OrElse xmlRead.Read
            Select Case xmlRead.NodeType
                ' Declaration
                Case Xml.XmlNodeType.XmlDeclaration
                    ' Write the name of xml node in console window
                    Console.WriteLine("Declaration:" + xmlRead.Name)
                    declarations += 1
                    ' Comment
                Case XmlNodeType.Comment
                    ' Write the name of xml node in console window
                    Console.WriteLine("Comment:" + xmlRead.Name)
                    comments += 1 ' Increase the comment counter
                    ' Attribute
                Case XmlNodeType.Attribute
                    ' Write the name of xml node in console window
                    Console.WriteLine("Attribute:" + xmlRead.Name)
                    attributes += 1 ' Increase the attribute counter
                    ' Elements
                Case XmlNodeType.Element
                    ' Write the name of xml node in console window
                    Console.WriteLine("Element:" + xmlRead.Name)
                    element += 1

                    ' Entity
                Case XmlNodeType.Entity
                    ' Write the name of xml node in console window
                    Console.WriteLine("Entity:" + xmlRead.Name)
                    entity += 1 ' Increase the entity counter

                    ' Process Instructions
                Case XmlNodeType.ProcessingInstruction
                    ' Write the name of xml node in console window
                    Console.WriteLine("Process Instruction:" + xmlRead.Name)
                    process += 1 ' Increase process instruction counter

                    ' Document Type
                Case XmlNodeType.DocumentType
                    ' Write the name of xml node in console window
                    Console.WriteLine("Document:" + xmlRead.Name)
                    document += 1

                    ' Whitespace
                Case Xml.XmlNodeType.Whitespace
                    ' Write the name of xml node in console window
                    Console.WriteLine("WhiteSpace:" + xmlRead.Name)
                    whiteSpaces += 1 ' Increase whitespace counter
            End Select
        End While
        xmlRead.Close()

        ' Write all the xml counters to the console window
        Console.WriteLine("Total Comments:" + comments.ToString)
        Console.WriteLine("Total Attributes:" + attributes.ToString)
        Console.WriteLine("Total Elements:" + element.ToString)
        Console.WriteLine("Total Entity:" + entity.ToString)
        Console.WriteLine("Total Process Instructions:" + process.ToString)
        Console.WriteLine("Total Declaration:" + declarations.ToString)
        Console.WriteLine("Total DocumentType:" + document.ToString)
        Console.WriteLine("Total WhiteSpaces:" + whiteSpaces.ToString)
    End Sub
End Module
