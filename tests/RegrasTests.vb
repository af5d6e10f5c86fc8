Imports System.Reflection

''' <summary>
''' The rules the steps rest on: reading the manifest and the path helpers, on the examples their
''' comments give.
''' </summary>
Public Class RegrasTests

    Private Shared Function ManifestoCom(sXml As String) As Base.Manifesto
        Dim m As New Base.Manifesto
        GetType(Base.Manifesto).GetField("sInstalarXml", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m, sXml)
        Return m
    End Function

    <Fact>
    Public Sub LerTagXmlIgnoraAsMaiusculasEPedeAsDuasTags()
        Assert.Equal(" 2.0 ", Base.Manifesto.LerTagXml("Versao", "<VERSAO> 2.0 </versao>"))
        Assert.Equal("", Base.Manifesto.LerTagXml("versao", "2.0</versao>"))
        Assert.Equal("", Base.Manifesto.LerTagXml("versao", "<versao>2.0"))
    End Sub

    <Fact>
    Public Sub PastasPossiveisAparaOsNomesEDeixaOsVaziosSemPrefixo()
        Assert.Equal({"C:\PF\Exemplo\", "", "C:\PF\Exemplo Sistema\"}, ManifestoCom("<pastaspossiveis> Exemplo ,, Exemplo Sistema</pastaspossiveis>").PastasPossiveis("C:\PF"))
    End Sub

    <Fact>
    Public Sub TamanhoZipMbDivideOsBytesPor1024000ComTresCasas()
        Assert.Equal(1.206D, ManifestoCom("<tamanhozip>1234567</tamanhozip>").TamanhoZipMb)
    End Sub

    <Fact>
    Public Sub RetornaNomePastaDevolveAPastaComOuSemSeparador()
        Assert.Equal("C:\Arquivos Dropbox\", Base.Arquivos.RetornaNomePasta("C:\Arquivos Dropbox\teste.txt"))
        Assert.Equal("C:\Arquivos Dropbox\DsGestao", Base.Arquivos.RetornaNomePasta("C:\Arquivos Dropbox\DsGestao\verCliente.txt", False))
        Assert.Equal("pesquisa", Base.Arquivos.RetornaNomePasta("pesquisa\dsdb_1.xml", False))
        Assert.Equal("ConPluginAbout.htm", Base.Arquivos.RetornaNomePasta("ConPluginAbout.htm", False))
    End Sub

    <Fact>
    Public Sub RetornaNomeArquivoComESemExtensao()
        Assert.Equal("teste.txt", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\teste.txt"))
        Assert.Equal("teste", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\teste.txt", False))
        Assert.Equal("a.tar", Base.Arquivos.RetornaNomeArquivo("a.tar.gz", False))
        Assert.Equal("", Base.Arquivos.RetornaNomeArquivo("c:\arquivos\"))
    End Sub

    <Fact>
    Public Sub RetornaExtensaoArquivoTomaOUltimoPonto()
        Assert.Equal("txt", Base.Arquivos.RetornaExtensaoArquivo("c:\teste.txt"))
        Assert.Equal("2\leia", Base.Arquivos.RetornaExtensaoArquivo("C:\v1.2\leia"))
        Assert.Equal("", Base.Arquivos.RetornaExtensaoArquivo("nome."))
    End Sub

    <Fact>
    Public Sub AdDirSepAcrescentaOuNormalizaOSeparador()
        Assert.Equal("\", Base.Arquivos.AdDirSep(""))
        Assert.Equal("/", Base.Arquivos.AdDirSep("", True))
        Assert.Equal("C:/a/b\", Base.Arquivos.AdDirSep("C:/a/b"))
        Assert.Equal("C:\a\b\", Base.Arquivos.AdDirSep("C:/a/b/"))
    End Sub

End Class
