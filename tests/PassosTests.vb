''' <summary>
''' Each step of xAtualizar.Main, called as Main calls it, on paths that show no message box.
''' </summary>
Public Class PassosTests

    <Fact>
    Public Sub ApagaAPastaTemporariaComOConteudo()
        Dim sPasta As String = PastaNova("limpar")
        Directory.CreateDirectory(Path.Combine(sPasta, "sub"))
        File.WriteAllText(Path.Combine(sPasta, "a.txt"), "")
        File.WriteAllText(Path.Combine(sPasta, "sub", "b.txt"), "")

        ' The folder is given with a trailing separator; True alone is not enough, so the second
        ' assert checks that the nested subfolder and both files went with it.
        Assert.True(Base.Arquivos.ApagaPastaCompleto(Base.Arquivos.AdDirSep(sPasta)))
        Assert.False(Directory.Exists(sPasta))
    End Sub

    <Fact>
    Public Sub ExtraiOPacoteEmbutidoComAsSubpastas()
        Dim sDestino As String = Base.Arquivos.RetornaWindowsTempArquivos
        ' Removing the destination first means the asserts below can only pass if extraction
        ' creates it again.
        Directory.Delete(sDestino, True)
        ' A package left by another build would be asked about before it is replaced.
        File.Delete(Base.Arquivos.RetornaWindowsTemp & Base.Manifesto.ArquivoZipPacote)

        Assert.True(Base.Pacote.ExtrairPacoteAtualizacao())
        ' The trailing LF and the "Dados" subfolder both come from the embedded package, so a
        ' passing test shows content and folder structure survive extraction.
        Assert.Equal("Programa Exemplo 2.0 revisao 5" & vbLf, File.ReadAllText(sDestino & "Exemplo.ver"))
        Assert.True(File.Exists(sDestino & "Dados\config.xml"))
    End Sub

    <Fact>
    Public Sub RodaOInstaladorDoFrameworkEEsperaQueTermine()
        ' A script in the place of dotNetFx40_Full_setup.exe, on a path with backslashes as
        ' RetornaWindowsTempArquivos gives it, and -1 seconds as Main passes.
        Dim sInstalador As String = Base.Arquivos.AdDirSep(Base.Arquivos.AdDirSep(PastaNova("instalador"))) & "dotNetFx40_Full_setup.exe"
        ' The script sleeps one second before it writes its arguments to a file beside itself
        ' ("$0.txt"), so the file can be read at the assert only if the call below waited for the
        ' script to end.
        File.WriteAllText(sInstalador, "#!/bin/sh" & vbLf & "sleep 1" & vbLf & "echo ""$@"" > ""$0.txt""" & vbLf)
        ' chmod gets the path with "/" since the doubled AdDirSep left backslashes in it.
        Process.Start("chmod", "+x " & sInstalador.Replace("\", "/")).WaitForExit()

        ' The arguments follow the path after a space; -1 is the timeout Main passes.
        Base.Geral.ExecutarCmd_Ex(sInstalador & " /passive /promptrestart", -1, False)

        ' The file should hold the arguments exactly as passed, plus the LF that echo adds.
        Assert.Equal("/passive /promptrestart" & vbLf, File.ReadAllText(sInstalador & ".txt"))
    End Sub

    <Fact>
    Public Sub LocalizaOArquivoIdSoNasPastasPossiveis()
        Dim sProgramFiles As String = PastaNova("localizar")
        ' This changes ProgramFiles for the whole test process; with nothing yet under the folder,
        ' the list must come back empty.
        Environment.SetEnvironmentVariable("ProgramFiles", sProgramFiles)
        Assert.Empty(Base.ArquivoId.MontarListaArquivoId)

        ' "Outro" gets an id file too, but the expected list below leaves it out.
        For Each sPasta As String In {"Exemplo", "Exemplo Sistema\bin", "Outro"}
            Directory.CreateDirectory(Path.Combine(sProgramFiles, sPasta))
            File.WriteAllText(Path.Combine(sProgramFiles, sPasta, "Exemplo.ver"), "")
        Next

        Dim lista As List(Of String) = Base.ArquivoId.MontarListaArquivoId
        ' Backslashes in the returned paths become "/", and GetFullPath normalises them so they
        ' compare with the paths built here; the list order must match too.
        Assert.Equal({Path.Combine(sProgramFiles, "Exemplo", "Exemplo.ver"), Path.Combine(sProgramFiles, "Exemplo Sistema", "bin", "Exemplo.ver")}, lista.Select(Function(s) Path.GetFullPath(s.Replace("\", "/"))))
    End Sub

    <Fact>
    Public Sub CopiaSoOsComponentesParaAPastaDoSistema()
        Dim sPacote As String = PastaNova("componentes")
        Dim sSistema As String = Base.Arquivos.RetornaWindowsSystem
        ' Only the first five names are expected in the system folder afterwards; the .EXE, the
        ' .PDB and OUTRO.DLL must not be copied.
        Dim nomes() As String = {"INSCEST.DLL", "WINPORT.DLL", "BCLW32.DLL", "WINPPLA.DLL", "BCLW32X.OCX", "BCLW32.EXE", "BCLW32.PDB", "OUTRO.DLL"}
        For Each sNome As String In nomes
            File.WriteAllText(Path.Combine(sPacote, sNome), "novo")
        Next
        ' The system folder is shared, not fresh, so Finally removes every name from it even when
        ' an assert fails.
        Try
            For Each sNome As String In {"INSCEST.DLL", "WINPORT.DLL", "BCLW32.DLL"}
                File.WriteAllText(sSistema & sNome, "velho")
            Next

            Assert.True(Base.Componentes.AtualizarComponentes(Base.Arquivos.AdDirSep(sPacote)))

            ' INSCEST.DLL is replaced, WINPORT.DLL and BCLW32.DLL keep their old content, and
            ' WINPPLA.DLL and BCLW32X.OCX, which did not exist, are copied in.
            Assert.Equal({"novo", "velho", "velho", "novo", "novo"}, nomes.Take(5).Select(Function(s) File.ReadAllText(sSistema & s)))
            Assert.DoesNotContain(nomes.Skip(5), Function(s) File.Exists(sSistema & s))
        Finally
            For Each sNome As String In nomes
                File.Delete(sSistema & sNome)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub CopiaOsArquivosDoPacoteParaCadaInstalacao()
        ' Twice, as RetornaWindowsTempArquivos does: the second call turns every "/" into "\".
        Dim sPacote As String = Base.Arquivos.AdDirSep(Base.Arquivos.AdDirSep(PastaNova("pacote")))
        Directory.CreateDirectory(sPacote & "Dados")
        ' Of these eleven files, the assert below expects only Exemplo.ver, Dados\config.xml and
        ' Outro.dll in each installation; the installer, REGASM.EXE, the two DLLs, leia.txt, .pdb,
        ' .manifest and .vshost.exe stay behind.
        For Each sNome As String In {"Exemplo.ver", "Dados\config.xml", "Outro.dll", "dotNetFx40_Full_setup.exe", "REGASM.EXE", "WINPORT.DLL", "leia.txt", "Outro.pdb", "Outro.exe.manifest", "BCLW32.DLL", "Outro.vshost.exe"}
            File.WriteAllText(sPacote & sNome, "novo")
        Next
        Dim instalacoes() As String = {PastaNova("instalacao1"), PastaNova("instalacao2")}
        For Each sInstalacao As String In instalacoes
            File.WriteAllText(Path.Combine(sInstalacao, "Exemplo.ver"), "velho")
        Next

        ' One id file path per installation; each one's folder receives the package files.
        Assert.True(Base.ArquivoId.AtualizarProgramaId(sPacote, instalacoes.Select(Function(s) Path.Combine(s, "Exemplo.ver")).ToList))

        For Each sInstalacao As String In instalacoes
            ' Substring drops the installation folder and its separator; ordinal order puts
            ' "Dados" before "Exemplo" before "Outro".
            Assert.Equal({"Dados/config.xml", "Exemplo.ver", "Outro.dll"}, Directory.GetFiles(sInstalacao, "*", SearchOption.AllDirectories).Select(Function(s) s.Substring(sInstalacao.Length + 1)).OrderBy(Function(s) s, StringComparer.Ordinal))
            Assert.Equal("novo", File.ReadAllText(Path.Combine(sInstalacao, "Exemplo.ver")))
        Next
    End Sub

End Class
