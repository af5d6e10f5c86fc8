''' <summary>
''' Fresh folders for the tests, under the temp folder.
''' </summary>
Module Pastas

    Function PastaNova(sNome As String) As String
        Dim sPasta As String = Path.Combine(Path.GetTempPath(), "SelroNor.Tests", sNome)
        If Directory.Exists(sPasta) Then Directory.Delete(sPasta, True)
        Directory.CreateDirectory(sPasta)
        Return sPasta
    End Function

End Module
