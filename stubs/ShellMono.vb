''' <summary>
''' Stand-in for Microsoft.VisualBasic's Shell under Mono, found before the imported one. Mono
''' starts no program from a path with backslashes (MONO_IOMAP maps only file access) and refuses
''' a timeout below -1, where Windows waits; it hands on to the real Shell with "/" and -1 instead.
''' </summary>
Module ShellMono

    Function Shell(PathName As String, Style As AppWinStyle, Wait As Boolean, Timeout As Integer) As Integer
        Return Microsoft.VisualBasic.Interaction.Shell(PathName.Replace("\", "/"), Style, Wait, Math.Max(Timeout, -1))
    End Function

End Module
