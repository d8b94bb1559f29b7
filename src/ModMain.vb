Module ModMain
    ''' <summary>
    ''' The programs are the subfolders of CurrDriveLetter &amp; CurrProgFolder, for example "C:\" and
    ''' "Apps" give "C:\Apps\Foo\Foo.exe".
    ''' </summary>
    Public CurrDriveLetter As String
    Public CurrProgFolder As String

    ''' <summary>
    ''' Scans the folder of the exe and prints each startable program: name, exe, icon and auto
    ''' flag, tab-separated.
    ''' </summary>
    Public Sub Main()
        CurrDriveLetter = IO.Path.GetPathRoot(Application.StartupPath)
        CurrProgFolder = Mid(Application.StartupPath, Len(CurrDriveLetter) + 1)
        InitPcVerProgramXML()
        Dim i As Integer
        For i = 1 To g_ProgramPos
            Console.WriteLine(g_ProgramName(i) & vbTab & g_ProgramExe(i) & vbTab & g_ProgramIcon(i) & vbTab & g_ProgramAuto(i))
        Next
    End Sub
End Module
