''' <summary>
''' The tests write beside the test exe, as the program writes beside its own, and remove what they
''' write. They share the globals of ModXML, so they stay in this one class and run one at a time.
''' </summary>
Public Class LaunchpadTests
    ''' <summary>
    ''' Writes a program folder beside the exe with its ProgramInfo.xml and, when withExe is set,
    ''' its exe.
    ''' </summary>
    Private Sub WriteProgram(ByVal folder As String, ByVal name As String, ByVal withExe As Boolean)
        ' Application.StartupPath is the test exe's folder, and Main derives its drive and program
        ' folder from the same value, so these folders are the ones it scans.
        Dim folderPath As String = IO.Path.Combine(Application.StartupPath, folder)
        IO.Directory.CreateDirectory(folderPath)
        ' ExeName and IconName follow the folder name, which is why the expected output lists, for
        ' example, here\A\A.exe and here\A\A.ico.
        IO.File.WriteAllText(IO.Path.Combine(folderPath, "ProgramInfo.xml"),
            "<Program Name=""" & name & """><ExeName>" & folder & ".exe</ExeName><IconName>" & folder & ".ico</IconName></Program>")
        ' With withExe unset, only ProgramInfo.xml exists, and the test expects such a folder (C)
        ' not to be printed.
        If withExe Then IO.File.WriteAllText(IO.Path.Combine(folderPath, folder & ".exe"), "")
    End Sub

    ''' <summary>
    ''' Runs the call and returns the text of each message box that it shows. A timer started
    ''' before the call reads Mono's message box and closes it.
    ''' </summary>
    Private Function MessagesOf(ByVal action As Action) As List(Of String)
        Dim messages As New List(Of String)
        ' A Forms timer ticks through the message loop, which the modal message box keeps pumping,
        ' so the ticks fire while the box is open and the 50 ms interval sets how quickly it is
        ' closed.
        Dim timer As New System.Windows.Forms.Timer() With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' Closing each form after its text is read lets the modal call return, so the
                    ' action continues to its next box, and the messages are collected in the
                    ' order shown.
                    messages.Add(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                    form.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Disposing the timer in Finally stops it even if the action throws, so it cannot
            ' close forms during later tests.
            timer.Dispose()
        End Try
        Return messages
    End Function

    ''' <summary>
    ''' Runs the call and returns the lines that it writes to the console.
    ''' </summary>
    Private Function ConsoleOf(ByVal action As Action) As String()
        ' Console.Out is process-wide, so it is restored in Finally; otherwise a failing action
        ' would leave later output captured here.
        Dim original As IO.TextWriter = Console.Out
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        ' Splitting on both newline forms handles either convention, and RemoveEmptyEntries drops
        ' the empty piece after the trailing newline, which the lines.Last() check in the ReadXML
        ' test depends on.
        Return output.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub MainListsStartableProgramsAndKeepsTheSavedListInStep()
        Dim here As String = Application.StartupPath
        ' This mirrors how Main computes CurrProgFolder: if here is "C:\Apps", the root "C:\" has
        ' length 3 and Mid from 4 gives "Apps".
        Dim rest As String = Mid(here, Len(IO.Path.GetPathRoot(here)) + 1)
        Dim listPath As String = IO.Path.Combine(here, "ProgramInit.xml")
        Dim fullPath As String = IO.Path.Combine(here, "D", "run.exe")
        Dim printed As List(Of String)
        Dim savedNames As New List(Of String)
        Dim savedPaths As New List(Of String)
        Try
            WriteProgram("A", "Foo", True)
            WriteProgram("B", "Foo", True)
            WriteProgram("C", "Gone", False)
            ' D holds an exe that only a saved full path names; Old is saved but its folder is gone.
            IO.Directory.CreateDirectory(IO.Path.Combine(here, "D"))
            IO.File.WriteAllText(fullPath, "")
            ' Old names a folder that is never created and Full names D with a full path to
            ' run.exe; the assertions expect Old to be dropped from the list and Full to be kept
            ' and printed.
            IO.File.WriteAllText(listPath, "<Programs>" &
                "<Program Name=""Old""><ProgramPath>" & rest & "\Old\</ProgramPath><AutoLaunch>0</AutoLaunch><ProgramFullPath /></Program>" &
                "<Program Name=""Full""><ProgramPath>" & rest & "\D</ProgramPath><AutoLaunch>1</AutoLaunch><ProgramFullPath>" & fullPath & "</ProgramFullPath></Program></Programs>")
            printed = New List(Of String)(ConsoleOf(AddressOf ModMain.Main))

            Dim xmlDocument As New XmlDocument()
            xmlDocument.Load(listPath)
            For Each programNode As XmlNode In xmlDocument.SelectNodes("/Programs/Program")
                savedNames.Add(programNode.Attributes("Name").Value)
                savedPaths.Add(programNode.SelectSingleNode("ProgramPath").InnerText)
            Next
        Finally
            ' Cleanup runs even when Main throws; no Old folder is deleted because none was made.
            For Each folder As String In {"A", "B", "C", "D"}
                IO.Directory.Delete(IO.Path.Combine(here, folder), True)
            Next
            IO.File.Delete(listPath)
        End Try

        ' Sorting makes the comparison independent of the order in which folders are scanned.
        printed.Sort()
        ' Full gets Default.ico from the folder of its full path and AutoLaunch 1 from its saved
        ' entry, while the scanned A and B print 0.
        Assert.Equal({
            "Foo" & vbTab & here & "\A\A.exe" & vbTab & here & "\A\A.ico" & vbTab & "0",
            "Foo" & vbTab & here & "\B\B.exe" & vbTab & here & "\B\B.ico" & vbTab & "0",
            "Full" & vbTab & fullPath & vbTab & IO.Path.GetDirectoryName(fullPath) & "\Default.ico" & vbTab & "1"}, printed)
        ' Three startable programs remain: A, B and Full. C, with no exe, and Old, with no folder,
        ' are not counted.
        Assert.Equal(3, g_ProgramPos)
        ' The folders are scanned in no fixed order: either of A and B may take the name Foo(1).
        savedNames.Sort()
        savedPaths.Sort()
        ' Names and paths are sorted separately, so which folder received Foo(1) is not checked.
        Assert.Equal({"Foo", "Foo(1)", "Full"}, savedNames)
        ' Scanned folders are saved with a trailing backslash, while Full keeps its saved path
        ' exactly as written.
        Assert.Equal({rest & "\A\", rest & "\B\", rest & "\D"}, savedPaths)
    End Sub

    <Fact>
    Public Sub SavedListValidatesAddsFindsAndDeletesByName()
        Dim xmlUtil As New clsXMLLaunchpad()
        Dim listPath As String = IO.Path.Combine(Application.StartupPath, "TestList.xml")
        Dim info As clsXMLLaunchpad.XmlInfo
        info.ProgramName = "Foo"
        info.ProgramPath = "Apps\Foo\"
        info.AutoLaunch = "0"
        info.ProgramFullPath = ""
        Try
            Assert.False(xmlUtil.XmlValidate(listPath))
            IO.File.WriteAllText(listPath, "<Programs><Program>")
            Assert.False(xmlUtil.XmlValidate(listPath))
            ' The parent of this path is a file, so Save fails and XmlCreate returns False.
            Assert.False(xmlUtil.XmlCreate(IO.Path.Combine(listPath, "ProgramInit.xml")))
            Assert.True(xmlUtil.XmlCreate(listPath))
            Assert.True(xmlUtil.XmlValidate(listPath))

            Assert.True(xmlUtil.XmlAdd(listPath, info))
            Assert.True(xmlUtil.XmlDuplicateName(listPath, "Foo"))
            Assert.False(xmlUtil.XmlDuplicateName(listPath, "Foo(1)"))
            ' Deleting an absent name returns False and leaves Foo in place for the next check.
            Assert.False(xmlUtil.XmlDelete(listPath, "Foo(1)"))
            Assert.True(xmlUtil.XmlDelete(listPath, "Foo"))
            Assert.False(xmlUtil.XmlDuplicateName(listPath, "Foo"))
        Finally
            IO.File.Delete(listPath)
        End Try
    End Sub

    <Fact>
    Public Sub WriteXMLWritesTheStudentRecord()
        Dim path As String = IO.Path.Combine(Application.StartupPath, "myXmFile.xml")
        Try
            WriteXML()
            Dim xmlDocument As New XmlDocument()
            xmlDocument.Load(path)
            ' local-name() is used because RECORD sits in the urn:record namespace, and XPath
            ' without a namespace manager would not match it by name; its children Name, Address
            ' and Char are in no namespace.
            Dim record As XmlNode = xmlDocument.SelectSingleNode("/Student/*[local-name()='RECORD']")
            Assert.Equal("urn:record", record.NamespaceURI)
            Assert.Equal("r", record.Prefix)
            Assert.Equal("Student", record.SelectSingleNode("Name").InnerText)
            Assert.Equal("Colony", record.SelectSingleNode("Address").InnerText)
            Assert.Equal("bll", record.SelectSingleNode("Char").InnerText)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ReadXMLFamilyShowsEachMemberOfTheFamilyThatWriteXMLFamilyWrote()
        Dim familyPath As String = IO.Path.Combine(Application.StartupPath, "family.xml")
        Dim writtenPath As String = IO.Path.Combine(Application.StartupPath, "family2.xml")
        ' The family.xml beside the exe is kept as raw bytes and restored in Finally, because the
        ' test overwrites it with the written file so that ReadXMLFamily reads what WriteXMLFamily
        ' produced.
        Dim shipped As Byte() = IO.File.ReadAllBytes(familyPath)
        Try
            WriteXMLFamily()
            Dim written As String = IO.File.ReadAllText(writtenPath)
            ' These checks fix the output format: LF line breaks with four-space indentation for
            ' Name and eight-space indentation for its children.
            Assert.Contains(vbLf & "    <Name Gender=""Male"">", written)
            Assert.Contains(vbLf & "        <firstname>Dale</firstname>", written)
            IO.File.Copy(writtenPath, familyPath, True)
            Assert.Equal({"Gender: Male FirstName: Tom LastName: Smith", "Gender: Female FirstName: Dale LastName: Smith"},
                MessagesOf(AddressOf ReadXMLFamily))
        Finally
            IO.File.WriteAllBytes(familyPath, shipped)
            IO.File.Delete(writtenPath)
        End Try
    End Sub

    <Fact>
    Public Sub ReadXMLAndReadXML2PrintTheNodesOfBooks()
        Dim lines() As String = ConsoleOf(AddressOf ReadXML)
        Assert.Contains("Name:xml", lines)
        Assert.Contains("Attribute Count:1", lines)
        Assert.Contains("Node Type:XmlDeclaration", lines)
        ' The declaration's value is expected last, which only holds because ConsoleOf drops the
        ' empty final line.
        Assert.Equal("Value:version=""1.0""", lines.Last())

        lines = ConsoleOf(AddressOf ReadXML2)
        Assert.Contains("Declaration:xml", lines)
        Assert.Contains("Element:book", lines)
        Assert.Contains("Total Comments:1", lines)
        Assert.Contains("Total Elements:3", lines)
        Assert.Contains("Total Declaration:1", lines)
    End Sub

    <Fact>
    Public Sub ReadXMLTestShowsTheSecondAttributeOfTheDeclaration()
        ' Exactly one message box is expected, and its text is the declaration's second attribute
        ' value.
        Assert.Equal({"utf-8"}, MessagesOf(AddressOf ReadXMLTest))
    End Sub
End Class
