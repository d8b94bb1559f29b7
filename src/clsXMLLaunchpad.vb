''' <summary>
''' Reads and writes the saved program list ProgramInit.xml, shaped like ProgramInfo.xml:
''' a root element Programs, then one element Program an entry, with attribute Name and child
''' elements ProgramPath, AutoLaunch and ProgramFullPath.
''' </summary>
Public Class clsXMLLaunchpad
    ''' <summary>
    ''' Holds one entry's values as strings; XmlAdd writes ProgramName as the Name attribute and the
    ''' other three fields as child elements of the same names.
    ''' </summary>
    Public Structure XmlInfo
        Public ProgramName As String
        Public ProgramPath As String
        Public AutoLaunch As String
        Public ProgramFullPath As String
    End Structure

    ''' <summary>
    ''' Every read and update goes through this loader, and Load throws on a missing or malformed
    ''' file. XmlValidate, XmlCreate, XmlAdd and XmlDelete catch that and return False, while
    ''' XmlRetrieve and XmlDuplicateName pass it on to their callers.
    ''' </summary>
    Private Function XmlLoad(ByVal path As String) As XmlDocument
        Dim xmlDocument As XmlDocument = New XmlDocument()
        ' Setting no resolver stops the loader from fetching external DTDs or entities.
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(path)
        Return xmlDocument
    End Function

    ''' <summary>
    ''' Returns the first saved entry of that name, or Nothing.
    ''' </summary>
    Private Function XmlFind(ByVal xmlDocument As XmlDocument, ByVal name As String) As XmlNode
        Dim programNode As XmlNode
        ' Only Program elements directly under the root Programs are matched, in document order,
        ' so when two entries share a name the earlier one is returned.
        For Each programNode In xmlDocument.SelectNodes("/Programs/Program")
            If programNode.Attributes("Name").Value = name Then Return programNode
        Next
        Return Nothing
    End Function

    Public Function XmlValidate(ByVal path As String) As Boolean
        Try
            ' AndAlso skips loading when the file is absent. A malformed file, such as the
            ' unclosed "<Programs><Program>" in the tests, throws and ends in the Catch, and a
            ' well-formed file with another root element gives False.
            Return FileExists(path) AndAlso XmlLoad(path).DocumentElement.Name = "Programs"
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function XmlCreate(ByVal path As String) As Boolean
        Try
            Dim xmlDocument As XmlDocument = New XmlDocument()
            ' The new file has only the empty root and replaces any file already at the path; if
            ' the path cannot be written, for example when its parent is a file, Save throws and
            ' the result is False.
            xmlDocument.AppendChild(xmlDocument.CreateElement("Programs"))
            xmlDocument.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts each saved entry into the l_ arrays from index 1 on. Index 0 stays the placeholder and
    ''' l_NeedProcessFlag stays 0.
    ''' </summary>
    Public Sub XmlRetrieve(ByVal path As String)
        Dim programNodes As XmlNodeList = XmlLoad(path).SelectNodes("/Programs/Program")
        Dim i As Integer
        ' Each array gets Count + 1 slots, so entries fill 1 to Count and Preserve keeps whatever
        ' slot 0 already held. With two saved entries the arrays have length 3, and entries go to
        ' 1 and 2.
        ReDim Preserve l_ProgramName(programNodes.Count)
        ReDim Preserve l_ProgramPath(programNodes.Count)
        ReDim Preserve l_ProgramAuto(programNodes.Count)
        ReDim Preserve l_ProgramFullPath(programNodes.Count)
        ReDim Preserve l_NeedProcessFlag(programNodes.Count)
        ' XmlNodeList is zero-based, hence i - 1 against the one-based arrays.
        For i = 1 To programNodes.Count
            l_ProgramName(i) = programNodes(i - 1).Attributes("Name").Value
            l_ProgramPath(i) = programNodes(i - 1).SelectSingleNode("ProgramPath").InnerText
            l_ProgramAuto(i) = programNodes(i - 1).SelectSingleNode("AutoLaunch").InnerText
            l_ProgramFullPath(i) = programNodes(i - 1).SelectSingleNode("ProgramFullPath").InnerText
        Next
    End Sub

    Public Function XmlDuplicateName(ByVal path As String, ByVal name As String) As Boolean
        Return Not XmlFind(XmlLoad(path), name) Is Nothing
    End Function

    Public Function XmlAdd(ByVal path As String, ByVal info As XmlInfo) As Boolean
        Try
            Dim xmlDocument As XmlDocument = XmlLoad(path)
            ' The name is not checked here, so two adds of one name give two entries; new entries
            ' go after the existing ones.
            Dim programNode As XmlElement = xmlDocument.CreateElement("Program")
            programNode.SetAttribute("Name", info.ProgramName)
            ' AppendChild returns the appended element, so its text is set in the same statement;
            ' an empty string is saved as an empty element.
            programNode.AppendChild(xmlDocument.CreateElement("ProgramPath")).InnerText = info.ProgramPath
            programNode.AppendChild(xmlDocument.CreateElement("AutoLaunch")).InnerText = info.AutoLaunch
            programNode.AppendChild(xmlDocument.CreateElement("ProgramFullPath")).InnerText = info.ProgramFullPath
            xmlDocument.DocumentElement.AppendChild(programNode)
            xmlDocument.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function XmlDelete(ByVal path As String, ByVal name As String) As Boolean
        Try
            Dim xmlDocument As XmlDocument = XmlLoad(path)
            Dim programNode As XmlNode = XmlFind(xmlDocument, name)
            ' An unknown name returns False without saving, and only the first match is removed.
            If programNode Is Nothing Then Return False
            programNode.ParentNode.RemoveChild(programNode)
            xmlDocument.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
