Imports System.Reflection
Imports System.Reflection.Emit

''' <summary>
''' The rules the steps rest on: reading the manifest and the path helpers, on the examples their
''' comments give.
''' </summary>
Public Class RegrasTests

    Private Shared Function ManifestoCom(sXml As String) As Base.Manifesto
        Dim m As New Base.Manifesto
        ' The private field is set by reflection so the manifest methods below read the XML given
        ' here.
        GetType(Base.Manifesto).GetField("sInstalarXml", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m, sXml)
        Return m
    End Function

    <Fact>
    Public Sub LerTagXmlIgnoraAsMaiusculasEPedeAsDuasTags()
        ' The tag name matches regardless of case, and the content comes back untrimmed; without
        ' the opening tag or without the closing tag the result is "".
        Assert.Equal(" 2.0 ", Base.Manifesto.LerTagXml("Versao", "<VERSAO> 2.0 </versao>"))
        Assert.Equal("", Base.Manifesto.LerTagXml("versao", "2.0</versao>"))
        Assert.Equal("", Base.Manifesto.LerTagXml("versao", "<versao>2.0"))
    End Sub

    <Fact>
    Public Sub PastasPossiveisAparaOsNomesEDeixaOsVaziosSemPrefixo()
        ' Each name is trimmed, prefixed with the folder and a backslash, and ends with a
        ' backslash; the empty entry between ",," stays "" instead of becoming "C:\PF\".
        Assert.Equal({"C:\PF\Exemplo\", "", "C:\PF\Exemplo Sistema\"}, ManifestoCom("<pastaspossiveis> Exemplo ,, Exemplo Sistema</pastaspossiveis>").PastasPossiveis("C:\PF"))
    End Sub

    <Fact>
    Public Sub TamanhoZipMbDivideOsBytesPor1024000ComTresCasas()
        ' 1234567 / 1024000 = 1.20563..., which rounds to 1.206.
        Assert.Equal(1.206D, ManifestoCom("<tamanhozip>1234567</tamanhozip>").TamanhoZipMb)
    End Sub

    <Fact>
    Public Sub RetornaNomePastaDevolveAPastaComOuSemSeparador()
        ' By default the trailing separator is kept; with False it is dropped, and a name with no
        ' separator comes back unchanged.
        Assert.Equal("C:\Arquivos Dropbox\", Base.Arquivos.RetornaNomePasta("C:\Arquivos Dropbox\teste.txt"))
        Assert.Equal("C:\Arquivos Dropbox\DsGestao", Base.Arquivos.RetornaNomePasta("C:\Arquivos Dropbox\DsGestao\verCliente.txt", False))
        Assert.Equal("pesquisa", Base.Arquivos.RetornaNomePasta("pesquisa\dsdb_1.xml", False))
        Assert.Equal("ConPluginAbout.htm", Base.Arquivos.RetornaNomePasta("ConPluginAbout.htm", False))
    End Sub

    <Fact>
    Public Sub RetornaNomeArquivoComESemExtensao()
        Assert.Equal("teste.txt", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\teste.txt"))
        Assert.Equal("teste", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\teste.txt", False))
        ' Without extension only the last one goes, so "a.tar.gz" gives "a.tar"; a path ending in
        ' a separator gives "".
        Assert.Equal("a.tar", Base.Arquivos.RetornaNomeArquivo("a.tar.gz", False))
        Assert.Equal("", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\"))
    End Sub

    <Fact>
    Public Sub RetornaExtensaoArquivoTomaOUltimoPonto()
        Assert.Equal("txt", Base.Arquivos.RetornaExtensaoArquivo("c:\teste.txt"))
        ' The only dot here is in the folder name, so there is no extension; a name ending in a
        ' dot also gives "".
        Assert.Equal("", Base.Arquivos.RetornaExtensaoArquivo("C:\v1.2\leia"))
        Assert.Equal("", Base.Arquivos.RetornaExtensaoArquivo("nome."))
    End Sub

    <Fact>
    Public Sub GravarArquivoAcrescentaAoArquivoExistente()
        Dim sArquivo As String = Path.Combine(PastaNova("gravar"), "a.txt")
        File.WriteAllText(sArquivo, "12")
        ' With these two flags the bytes are appended after the existing "12", not written over
        ' it.
        Assert.True(Base.Arquivos.GravarArquivo(sArquivo, {Asc("a"), Asc("b")}, False, True))
        Assert.Equal("12ab", File.ReadAllText(sArquivo))
    End Sub

    <Fact>
    Public Sub LocalizarArquivosAceitaUmaListaDePadroes()
        Dim sPasta As String = PastaNova("padroes")
        For Each sNome As String In {"a.ver", "b.dll", "c.txt"}
            File.WriteAllText(Path.Combine(sPasta, sNome), "")
        Next
        ' The patterns are split at the comma and the space after it is ignored; c.txt matches
        ' neither. The sort by extension ("ver" before "dll") keeps the test from depending on the
        ' order the files are found.
        Assert.Equal({"a.ver", "b.dll"}, Base.Arquivos.LocalizarArquivos(sPasta, "*.ver, b.dll").Select(Function(s) Path.GetFileName(s)).OrderByDescending(Function(s) Path.GetExtension(s)))
    End Sub

    ''' <summary>
    ''' Builds a library whose file version is sVersao, the only thing FileVersionInfo reads from it.
    ''' </summary>
    Private Shared Function VersaoDe(sVersao As String) As FileVersionInfo
        Dim sPasta As String = PastaNova("versao" & sVersao)
        Dim oNome As New AssemblyName("v" & sVersao.Replace(".", "_"))
        Dim oAssembly As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(oNome, AssemblyBuilderAccess.Save, sPasta)
        oAssembly.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {sVersao}))
        ' This turns the file version attribute into the Win32 version resource that
        ' FileVersionInfo reads.
        oAssembly.DefineVersionInfoResource()
        ' The module has to exist before Save can write the file under that name.
        oAssembly.DefineDynamicModule(oNome.Name, oNome.Name & ".dll")
        oAssembly.Save(oNome.Name & ".dll")
        Return FileVersionInfo.GetVersionInfo(Path.Combine(sPasta, oNome.Name & ".dll"))
    End Function

    <Fact>
    Public Sub ComparaVersoesInstalarLeMaiorMenorBuildEPrivadaComoNumeros()
        ' The method is private and shared, so it is reached by reflection.
        Dim compara As MethodInfo = GetType(Base.Componentes).GetMethod("ComparaVersoesInstalar", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim v10 As FileVersionInfo = VersaoDe("1.0.10.0"), v9 As FileVersionInfo = VersaoDe("1.0.9.5")
        Assert.True(compara.Invoke(Nothing, {v10, Date.MinValue, v9, Date.MaxValue}))
        ' With the arguments swapped, the same pair must give False.
        Assert.False(compara.Invoke(Nothing, {v9, Date.MaxValue, v10, Date.MinValue}))
    End Sub

    <Fact>
    Public Sub AdDirSepAcrescentaOuNormalizaOSeparador()
        ' An empty path gets just a separator, "\" by default and "/" when asked.
        Assert.Equal("\", Base.Arquivos.AdDirSep(""))
        Assert.Equal("/", Base.Arquivos.AdDirSep("", True))
        ' A missing separator is added as "\" without touching the "/" already there; a trailing
        ' separator instead turns every "/" into "\".
        Assert.Equal("C:/a/b\", Base.Arquivos.AdDirSep("C:/a/b"))
        Assert.Equal("C:\a\b\", Base.Arquivos.AdDirSep("C:/a/b/"))
    End Sub

End Class
