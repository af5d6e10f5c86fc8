Namespace Base

''' <summary>
''' Reads the embedded instalar.xml once per instance, and each property scans that text again by
''' tag.
''' </summary>
Class Manifesto

    Public Const ArquivoZipPacote As String = "instalar.zip"
    Public Const ArquivoManifestoPacote As String = "instalar.xml"

    'Leitor Rápido 'Com Cache de HTML:
    Dim sInstalarXml As String = ""

    Public Sub New() 'Sempre Volta do Cache:
        ' A missing or unreadable resource leaves the text empty, so every tag then reads as "".
        sInstalarXml = Pacote.RecArquivoTexto(ArquivoManifestoPacote, True, Nothing)
    End Sub

    Public ReadOnly Property Descricao As String
        Get
            Return LerTagXml("descricao", sInstalarXml)
        End Get
    End Property

    Public ReadOnly Property ArquivoId As String
        Get
            Return LerTagXml("arquivoid", sInstalarXml)
        End Get
    End Property

    Public ReadOnly Property TamanhoZip As Integer
        Get
            ' CInt throws when the tag is missing or not numeric, unlike Revisao, which falls back
            ' to 0 through Val.
            Return CInt(LerTagXml("tamanhozip", sInstalarXml))
        End Get
    End Property
    Public Function TamanhoZipMb() As Decimal
        ' Divides by 1,024,000 and keeps 3 decimals, so 2,048,000 bytes give 2.000.
        Return Math.Round(CDec(TamanhoZip / 1024000), 3)
    End Function


    Public ReadOnly Property Versao As String
        Get
            Return LerTagXml("versao", sInstalarXml)
        End Get
    End Property

    Public ReadOnly Property Revisao As Integer
        Get
            Return CInt(Val(LerTagXml("revisao", sInstalarXml)))
        End Get
    End Property

    Public ReadOnly Property GeradoEm As String
        Get
            Return LerTagXml("geradoem", sInstalarXml)
        End Get
    End Property


    Public Function PastasPossiveis(PastaBase As String) As String()
        'Retorna a Lista com todos os Nomes de Pastas Possíveis para a PastaBase
        'Considerando uma Lista de Pastas Possíveis no XML.

        'A PastaBste é a já Adicionada como é possível em seu conteúdo:
        'Program Files, Program Files (x86), etc...

        'Assim sendo, podemos ter, por exemplo: 

        'C:\Arquivos de Programas\Empresa\ABC
        'C:\Arquivos de Programas\Empresa\Abc Sistema
        'C:\Arquivos de Programas\Empresa\ABC Sistema

        'Todas são NOMES DE PASTAS Possíveis do mesmo Programa! Mas com Versões de Nome diferentes. 

        'As Versões Possíveis dos Nomes são pesquisados antes de carregarmos a PastaBase Aqui.


        Dim ListaPastas As String = LerTagXml("pastaspossiveis", sInstalarXml)
        ' An empty tag still yields one empty entry. Blank entries stay "" and get no PastaBase
        ' prefix.
        Dim Nomes() As String = Split(ListaPastas, ",")

        For i As Integer = 0 To UBound(Nomes)
            Nomes(i) = Trim(Nomes(i))
            If Nomes(i).Length > 0 Then Nomes(i) = AdDirSep(AdDirSep(PastaBase, False) & Nomes(i), False)
        Next

        Return Nomes
    End Function

    ''' <summary>
    ''' Takes the text between the first "&lt;tag&gt;" and the first "&lt;/tag&gt;", untrimmed,
    ''' ignoring case by default. A tag carrying attributes is not matched, and a closing tag placed
    ''' before the opening one makes Substring throw.
    ''' </summary>
    Public Shared Function LerTagXml(Tag As String, HTML As String, Optional ByVal ModoComparacao As StringComparison = StringComparison.CurrentCultureIgnoreCase) As String
        '(*) HTML ou XML por si só é uma cadeia de caracteres, podendo ser tratada como texto e fazer-se extração de palavras.
        'Contudo, um XML Well Formed sempre prevê os Delimitadores de Fechamento e Abertura segundo o Padrão: "<tag> valor </tag>"
        '
        'Sempre é recuperado "valor", indiferente da tag, das propriedades ou dos atributos.
        '
        Tag = Tag.Trim.ToLower
        Dim Inicio As Integer = HTML.IndexOf("<" & Tag & ">", ModoComparacao)

        If Inicio < 0 Then Return ""

        Inicio += ("<" & Tag & ">").Length
        Dim Fim As Integer = HTML.IndexOf("</" & Tag & ">", ModoComparacao)

        If Fim < 0 Then Return ""

        Return HTML.Substring(Inicio, Fim - Inicio)
    End Function


End Class
End Namespace
