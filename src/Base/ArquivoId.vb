Imports System.Collections.ObjectModel
Imports System.IO

Namespace Base

''' <summary>
''' Shared helpers that find existing installations by their identifying file and copy the unpacked
''' package over them.
''' </summary>
Class ArquivoId

    ''' <summary>
    ''' Returns the full paths of every match of the manifest's ArquivoId across the candidate
    ''' install folders. A blank ArquivoId yields an empty list. On an exception the error is shown
    ''' and the matches found so far are returned.
    ''' </summary>
    Public Shared Function MontarListaArquivoId() As List(Of String)
        'Em: "Instalar.Xml" podemos ter um elemento chamdo "ArquivoId": um arquivo que DEVE existir
        'na instalação local do cliente, caso contrário isto indicará que o software ainda não 
        'foi instalado ou está corrompido no computador.
        '
        'Por exemplo o sistema Flex tem em seu ArquivoId: "flex.exe", ou seja, cada vez que atualiza-
        'mos o programa, o "flex.exe" está em continua alteração (a cada compilação do projeto).
        '
        'Este arquivo está em: "raiz-da-instalação\bin".
        '
        'Para cumprir o papel de garantir que o programa esteja instalado localmente, o ArquivoId pode ser uma Lista
        'de arquivos, cada qual separado por vírgula. Levando em consideração que Wildcards são permitidos, porém, 
        'apenas um Wildcard(*) no Inicio ou no Fim é aceito.
        '
        'O ArquivoId é Opcional: se estiver vazio, entende-se que basta confirmar que a pasta raiz existe.          

        'A ideia de MontarListaArquivoId é retornar uma lista de todos os arquivos que corresponderem
        'ao Arquivo Id em todas as pastas possíveis (conforme manifesto xml) do programa.

        'Obs: no futuro quem sabe seja viável mudar o pacote de instalação para conter também a IDENTIFICAÇÃO de todos os Arquivos,
        'para então, ao invés de apenas atualizar o ArquivoId, atualizarmos todos os arquivos do app e eventuais pastas recém criadas 
        'em sua versão mais recente. Bem, olhando mais pra frente.. mas podemos começar por aqui como passo seguinte.

        Dim ListaIdFinal As New List(Of String)
        DoEvents()

        Try
            Dim m As New Manifesto

            'Caso o ArquivoId esteja vazio: retorna a lista vazia, sem necessidade de atualizar o ArquivoId:
            If Trim(m.ArquivoId) = "" Then
                m = Nothing
                Return ListaIdFinal
            End If

            frmIntro.lstInfo.Items.Add("Localizando o " & m.Descricao & " Instalado neste Computador...")
            frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.

            DoEvents()
            frmIntro.lstInfo.Items.Add("...Pastas em: [#]")
            frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.
            DoEvents()

            'Carrega uma Lista Única de Pastas Base, onde podemos procurar subpastas com o programa:

            Dim listPastasBase As New List(Of String)
            ' Removing " (x86)" adds the sibling folder without that suffix, so both forms of the
            ' Program Files folder are searched.
            For Each s As String In {RetornaPastaArquivosDeProgramas(False),
                                     Replace(RetornaPastaArquivosDeProgramas(False), " (x86)", ""),
                                     RetornaPastaArquivosDeProgramas(True),
                                     RetornaPastaArquivosDeProgramas(True, True)}
                If Not listPastasBase.Contains(Trim(s)) Then
                    listPastasBase.Add(AdDirSep(Trim(s)))
                End If
            Next

            'SubListaPastasSobreProgramas traz todas as Pastas Existentes de todas as Versões Possíveis de Nomes
            'da Pasta Base, de acordo com Manifesto, que serão pesquisadas pelo ArquivoId...:

            Dim SubListaPastasSobreProgramas As New List(Of String)

            For Each PastaBase As String In listPastasBase

                ' PastasPossiveis can return empty entries, and only folders that exist are kept
                ' for the search.
                For Each s As String In m.PastasPossiveis(PastaBase)
                    If DirExiste(s) Then SubListaPastasSobreProgramas.Add(s)
                Next
            Next

            listPastasBase = Nothing


            Dim v As ReadOnlyCollection(Of String)
            For Each PastaBase As String In SubListaPastasSobreProgramas
                ' Rewrites the last list line in place, so the "[#]" line shows the folder being
                ' searched instead of growing by one line per folder.
                frmIntro.lstInfo.Items(frmIntro.lstInfo.Items.Count - 1) = "...Pastas em: [" & PastaBase & "]"
                DoEvents()

                v = LocalizarArquivos(PastaBase, m.ArquivoId)

                ' LocalizarArquivos may return Nothing when nothing matches.
                If v IsNot Nothing Then
                    For Each s As String In v
                        ListaIdFinal.Add(s)
                    Next
                End If
            Next

            frmIntro.lstInfo.Items.Add("...")
            frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.

            m = Nothing

        Catch ex As Exception
            ExibeErros(ex)
        End Try

        Return ListaIdFinal
    End Function

    ''' <summary>
    ''' Copies the ID file and then the permitted package files into the folder of each path in
    ''' listaArquivoId. Returns True once the loop ends even if single copies fail, and False only
    ''' when an exception is raised.
    ''' </summary>
    Public Shared Function AtualizarProgramaId(sPastaTempInstalar As String, listaArquivoId As List(Of String)) As Boolean
        'Atualiza todos os Programas Cobertos pelo ArquivoId, utilizando o conteúdo de sPastaTempInstalar
        '
        'sPastaTempInstalar é a Pasta com Todos os Arquivos atualizados: Prontos para a Cópia das Versões adequadas nos arquivos
        'da Pasta de destino.
        '
        'Abrangência:
        'Utiliza-se da Lista de Arquivos Obtida por MontarListaArquivoId, que traz todos os Arquivos ID cobertos, assim
        'como sua pasta, ex. ("c:\Flex\Flex.exe", "c:\Flex\Principal\Flex.exe", "d:\Flex\Flex.exe" e
        'traria estes 3 arquivos, assumindo que o ID seja "Flex.exe".

        'Vale lembrar que as pastas de origem podem variar entre os computadores, por isto, estamos buscando pelas Pastas
        'Idênticas às obtidas em MontarListaArquivoId, para que, assim como o ID seja recuperado o restante dos arquivos da versão
        'anterior e nós já tenhamos a garantia de que a pasta existe (independentemente de tudo ser copiado em sua totalidade da
        'pasta temporária (a partir desta), lá podem notar arquivos temporários específicos de um computador, que podem receber 
        'assinaturas de acordo com o próprio computador, como arquivos de cache, xml's de configuração, etc).

        '
        'Restrições:
        'Em dadas condições, nomes específicos: "DOTNETFX35SETUP.EXE", "INSCEST.DLL", "WINPORT.DLL", "WINPPLA.DLL", "WINPPLB.DLL"...
        'e afins estão restritos na recuperação da pasta de origem, pois não queremos que sejam atualizados.

        'Caso seja um arquivo desconhecido e/ou alguns dos exemplos acima, em "ConsentirAtualizacaoArquivo" deverá ser 
        'inicialmente definido.
        DoEvents()
        '
        '
        Try
            Dim lstCopiarComVersion As New List(Of String)

            Dim v As ReadOnlyCollection(Of String)
            v = LocalizarArquivos(sPastaTempInstalar, "*.*", "")

            For Each filename As String In v

                'Define os Arquivos que NÃO Devem ser atualizados a partir da Pasta de Saída:
                Dim ConsentirAtualizacaoArquivo As Boolean = True

                ' Names are uppercased, so these exclusions ignore case.
                Select Case UCase(RetornaNomeArquivo(filename, True))
                    Case "DOTNETFX35SETUP.EXE", "DOTNETFX40_FULL_SETUP.EXE", "DOTNETFX35.EXE",
                        "INSCEST.DLL", "WINPORT.DLL", "WINPPLA.DLL", "WINPPLB.DLL", "REGASM.EXE"

                        ConsentirAtualizacaoArquivo = False
                End Select

                'Arquivos que NÃO Devem ser atualizados Independentemente do Nome:
                Dim Extensao As String = Path.GetExtension(RetornaNomeArquivo(filename, True)).ToLower
                ' The extension is lowered first, and files with these extensions are never
                ' copied, whatever their name.
                Select Case Extensao
                    Case ".txt", ".pdb", ".manifest", ".exp", ".lib"
                        ConsentirAtualizacaoArquivo = False
                End Select

                If ConsentirAtualizacaoArquivo AndAlso
                    RetornaNomeArquivo(filename, True).StartsWith("BCLW32", StringComparison.InvariantCultureIgnoreCase) Then

                    ConsentirAtualizacaoArquivo = False
                End If


                If ConsentirAtualizacaoArquivo AndAlso RetornaNomeArquivo(filename, True).EndsWith(".vshost.exe", StringComparison.InvariantCultureIgnoreCase) Then
                    ConsentirAtualizacaoArquivo = False
                End If


                'Define os Arquivos que DEVEM ser utualizados a partir da Pasta de Saída:
                If ConsentirAtualizacaoArquivo Then
                    lstCopiarComVersion.Add(filename)
                End If
            Next

            For Each s As String In listaArquivoId
                frmIntro.lstInfo.Items.Add("Atualizando [" & s & "]")
                frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.
                ' Folder of the found ID file: every other file is placed relative to it, so each
                ' installation found gets its own copy.
                Dim PastaOrigem As String = RetornaNomePasta(s, True)

                'Copiar o Arquivo Id para a Pasta
                ' The package copy of the file found, by its own name, since ArquivoId may be a
                ' pattern or a list.
                If CopiarArquivo(sPastaTempInstalar & RetornaNomeArquivo(s, True), s, False) Then

                    For Each ArquivoPacote As String In lstCopiarComVersion

                        Dim NomeArquivo As String = RetornaNomeArquivo(ArquivoPacote, True)
                        ' Strips the temp prefix, ignoring case, to get the subfolder relative to
                        ' the package root. If temp is "C:\T\" and the folder comes back as
                        ' "C:\T\bin\", this gives "bin\", so the target is PastaOrigem & "bin\" &
                        ' "a.dll". The plain concatenation needs both folder strings to end with a
                        ' separator.
                        Dim PastaDestino As String = Replace(RetornaNomePasta(ArquivoPacote, True), sPastaTempInstalar, "", 1, -1, CompareMethod.Text)

                        frmIntro.lstInfo.Items.Add("... [" & PastaDestino & NomeArquivo & "]")
                        frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.

                        ' The result of this copy is not checked, and the loop goes on with the
                        ' next file.
                        CopiarArquivo(ArquivoPacote, PastaOrigem & PastaDestino & NomeArquivo, False)

                    Next
                End If
                ' Logged even when the ID copy failed.
                frmIntro.lstInfo.Items.Add("Ok [" & s & "]")
                frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1 'Rolar para o Final.
            Next

            DoEvents()

            'Já foi atualizado Coisas Essenciais: Não é mais importante Simbolizar Sucesso:
            Return True 'Sempre Retorna Sucesso

        Catch ex As Exception
            ExibeErros(ex, "Erro durante a função 'AtualizarProgramaId'.")
            DoEvents()
            Return False
        End Try

    End Function
End Class
End Namespace
