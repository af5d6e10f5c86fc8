''' <summary>
''' Runs the built SelroNor.exe as the README starts it, and ends it once the update is done,
''' before anyone answers its final message.
''' </summary>
Public Class AtualizacaoTests

    <Fact>
    Public Sub AtualizaAInstalacaoAntigaComOsArquivosDoPacote()
        Dim sProgramFiles As String = PastaNova("programas")
        Dim sInstalacao As String = Path.Combine(sProgramFiles, "Exemplo Sistema")
        Directory.CreateDirectory(sInstalacao)
        Dim sArquivoId As String = Path.Combine(sInstalacao, "Exemplo.ver")
        Dim sConfig As String = Path.Combine(sInstalacao, "Dados", "config.xml")
        File.WriteAllText(sArquivoId, "Programa Exemplo 1.0")
        ' A package left in the temp folder by another build would be asked about before it is
        ' replaced, which would stall this run with no one to answer.
        File.Delete(Base.Arquivos.RetornaWindowsTemp & Base.Manifesto.ArquivoZipPacote)

        Dim oInicio As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SelroNor.exe") & """") With {.UseShellExecute = False}
        ' MONO_IOMAP lets the program's backslash file paths reach the files, and ProgramFiles
        ' points its search at this fresh folder instead of the machine's.
        oInicio.EnvironmentVariables("MONO_IOMAP") = "all"
        oInicio.EnvironmentVariables("ProgramFiles") = sProgramFiles

        Using oProcesso As Process = Process.Start(oInicio)
            Dim dLimite As Date = Now.AddSeconds(60)
            ' Polls every 200 ms for up to 60 seconds until the config file exists and the id file
            ' starts with the new version; on timeout the loop simply ends and the asserts below
            ' fail.
            While Not (File.Exists(sConfig) AndAlso File.ReadAllText(sArquivoId).StartsWith("Programa Exemplo 2.0")) AndAlso Now < dLimite
                Threading.Thread.Sleep(200)
            End While
            ' The program is killed here because it still waits on its final message.
            If Not oProcesso.HasExited Then oProcesso.Kill()
        End Using

        Assert.Equal("Programa Exemplo 2.0 revisao 5" & vbLf, File.ReadAllText(sArquivoId))
        Assert.Contains("<versao>2.0</versao>", File.ReadAllText(sConfig))
    End Sub

End Class
