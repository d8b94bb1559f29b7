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
        Dim folderPath As String = IO.Path.Combine(Application.StartupPath, folder)
        IO.Directory.CreateDirectory(folderPath)
        IO.File.WriteAllText(IO.Path.Combine(folderPath, "ProgramInfo.xml"),
            "<Program Name=""" & name & """><ExeName>" & folder & ".exe</ExeName><IconName>" & folder & ".ico</IconName></Program>")
        If withExe Then IO.File.WriteAllText(IO.Path.Combine(folderPath, folder & ".exe"), "")
    End Sub

    <Fact>
    Public Sub MainListsStartableProgramsAndKeepsTheSavedListInStep()
        Dim here As String = Application.StartupPath
        Dim rest As String = Mid(here, Len(IO.Path.GetPathRoot(here)) + 1)
        Dim listPath As String = IO.Path.Combine(here, "ProgramInit.xml")
        Dim fullPath As String = IO.Path.Combine(here, "D", "run.exe")
        Dim original As IO.TextWriter = Console.Out
        Dim output As New IO.StringWriter()
        Dim saved As New List(Of String)
        Try
            WriteProgram("A", "Foo", True)
            WriteProgram("B", "Foo", True)
            WriteProgram("C", "Gone", False)
            ' D holds an exe that only a saved full path names; Old is saved but its folder is gone.
            IO.Directory.CreateDirectory(IO.Path.Combine(here, "D"))
            IO.File.WriteAllText(fullPath, "")
            IO.File.WriteAllText(listPath, "<Programs>" &
                "<Program Name=""Old""><ProgramPath>" & rest & "\Old\</ProgramPath><AutoLaunch>0</AutoLaunch><ProgramFullPath /></Program>" &
                "<Program Name=""Full""><ProgramPath>" & rest & "\D</ProgramPath><AutoLaunch>1</AutoLaunch><ProgramFullPath>" & fullPath & "</ProgramFullPath></Program></Programs>")
            Console.SetOut(output)
            ModMain.Main()
            Console.SetOut(original)

            Dim xmlDocument As New XmlDocument()
            xmlDocument.Load(listPath)
            For Each programNode As XmlNode In xmlDocument.SelectNodes("/Programs/Program")
                saved.Add(programNode.Attributes("Name").Value & " " & programNode.SelectSingleNode("ProgramPath").InnerText)
            Next
        Finally
            Console.SetOut(original)
            For Each folder As String In {"A", "B", "C", "D"}
                IO.Directory.Delete(IO.Path.Combine(here, folder), True)
            Next
            IO.File.Delete(listPath)
        End Try

        Dim printed As New List(Of String)(output.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        printed.Sort()
        Assert.Equal({
            "Foo" & vbTab & here & "\A\A.exe" & vbTab & here & "\A\A.ico" & vbTab & "0",
            "Foo" & vbTab & here & "\B\B.exe" & vbTab & here & "\B\B.ico" & vbTab & "0",
            "Full" & vbTab & fullPath & vbTab & IO.Path.GetDirectoryName(fullPath) & "\Default.ico" & vbTab & "1"}, printed)
        Assert.Equal(3, g_ProgramPos)
        ' The folders are scanned in no fixed order: either of A and B may take the name Foo(1).
        saved.Sort()
        Assert.Equal(3, saved.Count)
        Assert.Matches("^Foo " & Text.RegularExpressions.Regex.Escape(rest) & "\\[AB]\\$", saved(0))
        Assert.Matches("^Foo\(1\) " & Text.RegularExpressions.Regex.Escape(rest) & "\\[AB]\\$", saved(1))
        Assert.NotEqual(saved(0).Substring(4), saved(1).Substring(7))
        Assert.Equal("Full " & rest & "\D", saved(2))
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
            Assert.False(xmlUtil.XmlCreate(IO.Path.Combine(listPath, "ProgramInit.xml")))
            Assert.True(xmlUtil.XmlCreate(listPath))
            Assert.True(xmlUtil.XmlValidate(listPath))

            Assert.True(xmlUtil.XmlAdd(listPath, info))
            Assert.True(xmlUtil.XmlDuplicateName(listPath, "Foo"))
            Assert.False(xmlUtil.XmlDuplicateName(listPath, "Foo(1)"))
            Assert.False(xmlUtil.XmlDelete(listPath, "Foo(1)"))
            Assert.True(xmlUtil.XmlDelete(listPath, "Foo"))
            Assert.False(xmlUtil.XmlDuplicateName(listPath, "Foo"))
        Finally
            IO.File.Delete(listPath)
        End Try
    End Sub
End Class
