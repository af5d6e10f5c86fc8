' Shared helpers that wrap My.Computer.FileSystem and Environment to copy, write, read, list and
' delete files and folders, split paths into folder, name and extension, and find special folders.
' DirExiste and ArquivoExiste sit under many other routines. They guard each operation and, when
' run again afterwards, decide the Boolean result, so success means the expected file or folder is
' present or gone rather than that no exception occurred. Most routines that touch the disk catch
' their own exceptions, usually pass them to ExibeErros, and report failure as False, Nothing or
' an empty string. AdDirSep is the last step for each folder path handed back, so a caller can
' append a file name directly. The deletion routines build on each other: ApagaPastaCompleto uses
' ApagarArquivosPasta and ApagarPasta, which rely on RetornaArquivosPasta, RetornaListaPastas and
' ApagarArquivo.
Imports System.IO
Namespace Base
Class Arquivos


    ' ###################################################################################################################################################
    ' #
    ' #   Função para copiar arquivo
    ' #
    ' ###################################################################################################################################################
    Public Shared Function CopiarArquivo(ArquivoOrigem As String, ArquivoDestino As String,
                                          Optional PerguntarSubstituir As Boolean = True) As Boolean
        ' An existing destination is removed first, and CopyFile is also told to overwrite. A
        ' missing source or a False answer to the replace question returns False before anything
        ' on disk changes. The result is not CopyFile's outcome but a fresh ArquivoExiste check on
        ' the destination.
        Try
            If Not Base.Arquivos.ArquivoExiste(ArquivoOrigem) Then
                MsgBoxAtencao("Erro: o arquivo '" & ArquivoOrigem & "' não existe!")
                Return False
            End If
            ' Verifica se já existe...


            If Base.Arquivos.ArquivoExiste(ArquivoDestino) Then
                If PerguntarSubstituir Then
                    If Not MsgBoxPergunta("O arquivo '" & ArquivoDestino & "' já existe!" & vbNewLine & "Deseja substituí-lo?") Then
                        Return False
                    End If
                End If
                ' The old destination goes through ApagarArquivo with its default
                ' EnviarParaLixeira, so it is sent to the recycle bin rather than deleted
                ' permanently. Its Boolean result is ignored, and the copy runs with overwrite on
                ' in any case.
                Base.Arquivos.ApagarArquivo(ArquivoDestino, FileIO.UIOption.OnlyErrorDialogs)
            End If

            My.Computer.FileSystem.CopyFile(ArquivoOrigem, ArquivoDestino, True)
            ' True only if the destination exists after the copy. An exception at any step is
            ' shown together with the destination path and gives False.
            Return Base.Arquivos.ArquivoExiste(ArquivoDestino)
        Catch ex As Exception
            ExibeErros(ex, "(Erro copiando o arquivo para " & vbNewLine _
                           & "'" & ArquivoDestino & "')")
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   RetornaNomePasta - Retorna, do caminho para um arquivo fornecido, o caminho da pasta:
    ' #         RetornaNomePasta(C:\Arquivos Dropbox\teste.txt)                    -> C:\Arquivos Dropbox\
    ' #         RetornaNomePasta(C:\Arquivos Dropbox\DsGestao\verCliente.txt)      -> C:\Arquivos Dropbox\DsGestao\
    ' #         RetornaNomePasta(C:\Arquivos Dropbox\DsGestao\verCliente.txt, False)              -> C:\Arquivos Dropbox\DsGestao
    ' #   RetornaNomePasta(pesquisa\dsdb_1.xml, False)               -> pesquisa
    ' #   RetornaNomePasta(ConPluginAbout.htm, False)                -> ConPluginAbout.htm
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaNomePasta(CaminhoNomeArquivo As String, Optional RetornarSeparador As Boolean = True) As String
        ' The end of the folder part is the later of the last "/" and the last "\", so mixed
        ' separators work. For "dados/sub\x.txt", PosAux is 6 and PosAux2 is 10, and Left keeps 10
        ' characters, "dados/sub\".
        Dim PosAux As Integer, PosAux2 As Integer
        PosAux = InStrRev(CaminhoNomeArquivo, "/")
        PosAux2 = InStrRev(CaminhoNomeArquivo, "\")

        ' With no separator at all, the whole input is returned. "teste.txt" therefore comes back
        ' as "teste.txt\" when RetornarSeparador is True, because AdDirSep then appends a
        ' separator.
        If PosAux = 0 And PosAux2 = 0 Then ' Se não há separador...
            ' SEMPRE RETORNA COMO SE FOSSE UM ARQUIVO!!! NÃO PODE FICAR VERIFICANDO SE É PASTA OU NÃO
            RetornaNomePasta = CaminhoNomeArquivo
        Else
            If PosAux > PosAux2 Then
                RetornaNomePasta = Left(CaminhoNomeArquivo, PosAux)
            Else
                If PosAux < PosAux2 Then
                    RetornaNomePasta = Left(CaminhoNomeArquivo, PosAux2)
                Else  ' ??? Nunca deveria chegar aqui...
                    RetornaNomePasta = CaminhoNomeArquivo
                End If
            End If
        End If

        ' The ending is normalised either way. AdDirSep keeps the trailing separator, and because
        ' "dados/sub\" already ends in one, it also turns its "/" into "\", giving "dados\sub\".
        ' Otherwise exactly one trailing "/" or "\" is cut, giving "dados/sub".
        If RetornarSeparador Then
            RetornaNomePasta = AdDirSep(RetornaNomePasta)
        Else
            If Right(RetornaNomePasta, 1) = "/" Or Right(RetornaNomePasta, 1) = "\" Then
                RetornaNomePasta = Left(RetornaNomePasta, Len(RetornaNomePasta) - 1)
            End If
        End If
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a pasta de arquivos de programa (ProgramFiles)
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaPastaArquivosDeProgramas(Optional PorVariavelAmbiente As Boolean = False, Optional x86 As Boolean = False) As String
        ' Pode haver um problema se o aplicativo for de 32 bits e o Windows de 64...
        Get
            ' The environment variable decides only when PorVariavelAmbiente is set, and x86 picks
            ' "ProgramFiles(x86)" over "ProgramFiles". If the chosen variable is not defined,
            ' GetEnvironmentVariable returns Nothing and the code falls through to
            ' SpecialDirectories.ProgramFiles. That is also the path taken when
            ' PorVariavelAmbiente is False, in which case x86 has no effect.
            If PorVariavelAmbiente Then
                Dim sRet As String = ""

                If x86 Then
                    sRet = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
                Else
                    sRet = Environment.GetEnvironmentVariable("ProgramFiles")
                End If

                If Not sRet Is Nothing Then
                    Return AdDirSep(sRet)
                End If
            End If
            Return AdDirSep(My.Computer.FileSystem.SpecialDirectories.ProgramFiles)
        End Get
    End Property

    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a pasta do Windows (Windows)
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaWindowsDir() As String
        Get
            ' Pode haver um problema se o aplicativo for de 32 bits e o Windows de 64...
            Return AdDirSep(Environment.GetEnvironmentVariable("windir"))
        End Get
    End Property

    ' ###################################################################################################################################################
    ' #
    ' #   Função para verificar se a pasta tem algum arquivo...
    ' #
    ' ###################################################################################################################################################
    Public Shared Function PastaTemArquivos(sPasta As String) As Boolean
        ' LocalizarArquivos searches all subfolders with an empty content filter, so a folder
        ' whose files lie only in subfolders still counts as having files. A search error yields
        ' Nothing, which is reported as False.
        Dim aryAux As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Arquivos.LocalizarArquivos(sPasta, "*.*")
        If (aryAux Is Nothing) = False AndAlso aryAux.Count > 0 Then
            aryAux = Nothing
            Return True
        Else
            Return False
        End If
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para ler um arquivo texto e colocar o seu conteúdo em uma string
    ' #     Passando somente o nome do arquivo, presume Encoding padrão
    ' #
    ' ###################################################################################################################################################
    Public Shared Function LerArquivoTexto(NomeArquivo As String, Optional Encoding As System.Text.Encoding = Nothing) As String
        ' A missing file and a read error both return "", so callers cannot tell either apart from
        ' an empty file.
        Try
            If Not Base.Arquivos.ArquivoExiste(NomeArquivo) Then
                Return ""
            End If
            ' When no encoding is passed, Encoding.Default decodes the bytes.
            If Encoding Is Nothing Then Encoding = System.Text.Encoding.Default
            Return My.Computer.FileSystem.ReadAllText(NomeArquivo, Encoding)
        Catch ex As Exception
            ExibeErros(ex)
            Return ""
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar uma lista com os arquivos da pasta fornecida
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaArquivosPasta(Pasta As String, ByRef ListaArquivosRetorno() As FileInfo,
                                                Optional ExibirErros As Boolean = True,
                                                Optional Recursivo As Boolean = False,
                                                Optional Filtro() As String = Nothing, Optional ByRef ErrosRetorno As String = "") As Boolean
        ' ListaArquivosRetorno is cleared before anything else, so on every False path, including
        ' a missing folder, the caller's array is Nothing. True means at least one FileInfo was
        ' filled in. Filtro holds wildcard patterns passed to GetFiles and defaults to the single
        ' pattern "*.*". Recursivo switches from the top level to all subfolders. ErrosRetorno is
        ' written only when an exception is caught.
        Try
            ' Coloca Try aqui porque pode haver problemas com os arquivos...
            Dim FileListAux As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Dim I As Integer = 0
            ListaArquivosRetorno = Nothing
            If Not Base.Arquivos.DirExiste(Pasta) Then Return False
            If Filtro Is Nothing Then
                ReDim Filtro(0)
                Filtro(0) = "*.*"
            End If
            If Recursivo Then
                FileListAux = My.Computer.FileSystem.GetFiles(Pasta, FileIO.SearchOption.SearchAllSubDirectories, Filtro)
            Else
                FileListAux = My.Computer.FileSystem.GetFiles(Pasta, FileIO.SearchOption.SearchTopLevelOnly, Filtro)
            End If

            ' O ciclo abaixo fica conforme solicitado pela ajuda do VB...
            If Not FileListAux Is Nothing AndAlso FileListAux.Count > 0 Then
                ReDim ListaArquivosRetorno(FileListAux.Count - 1)
                For I = 0 To FileListAux.Count - 1
                    ListaArquivosRetorno(I) = My.Computer.FileSystem.GetFileInfo(FileListAux(I))

                Next
            End If

            ' An empty GetFiles result never allocates the array, so this is where "no files"
            ' turns into False.
            If ListaArquivosRetorno Is Nothing Then
                Return False
            Else
                If ListaArquivosRetorno.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            ListaArquivosRetorno = Nothing
            ErrosRetorno = ex.ToString
            Return False
        End Try
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para apagar todos os arquivos na pasta fornecida
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ApagarArquivosPasta(NomePasta As String) As Boolean
        ' A missing folder, or one with no top-level files, counts as already empty and returns
        ' True. Only files directly in NomePasta are removed, because RetornaArquivosPasta is
        ' called with Recursivo left False, so subfolders and their files stay. Files are deleted
        ' permanently, and the first file that cannot be removed stops the loop with False.
        Dim aryAuxArquivos() As FileInfo = Nothing
        Dim I As Integer

        If Not Base.Arquivos.DirExiste(NomePasta) Then Return True
        If Not Base.Arquivos.RetornaArquivosPasta(NomePasta, aryAuxArquivos) Then Return True

        If aryAuxArquivos Is Nothing = False Then
            For I = 0 To aryAuxArquivos.Length - 1
                If Not Base.Arquivos.ApagarArquivo(aryAuxArquivos(I).FullName, Perguntar:=FileIO.UIOption.OnlyErrorDialogs, EnviarParaLixeira:=False) Then
                    aryAuxArquivos = Nothing
                    Return False
                End If
            Next
            aryAuxArquivos = Nothing
        End If
        ' The final answer lists the folder again. RetornaArquivosPasta returns False once no
        ' top-level file remains, so its negation is True exactly when the folder ended up with no
        ' files at its top level.
        Return Not RetornaArquivosPasta(NomePasta, aryAuxArquivos)
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar uma lista com as subpastas da pasta fornecida, não necessariamente as pastas de arquivos
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaListaPastas(Pasta As String, ByRef ListaPastasRetorno() As DirectoryInfo,
                                                Optional ExibirErros As Boolean = True,
                                                Optional Recursivo As Boolean = False) As Boolean
        ' Same contract as RetornaArquivosPasta, but for folders. The ByRef array is Nothing on
        ' every False path, and True means at least one DirectoryInfo. Recursivo brings in every
        ' descendant folder instead of only direct children.
        Try
            ' Coloca Try aqui porque pode haver problemas com os arquivos...
            Dim DirListAux As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Dim I As Integer = 0
            ListaPastasRetorno = Nothing
            If Not Base.Arquivos.DirExiste(Pasta) Then Return False
            If Recursivo Then
                DirListAux = My.Computer.FileSystem.GetDirectories(Pasta, FileIO.SearchOption.SearchAllSubDirectories)
            Else
                DirListAux = My.Computer.FileSystem.GetDirectories(Pasta)
            End If

            ' O ciclo abaixo fica conforme solicitado pela ajuda do VB...
            If Not DirListAux Is Nothing AndAlso DirListAux.Count > 0 Then
                ' Each folder path is turned into a DirectoryInfo at the same index as in
                ' DirListAux.
                ReDim ListaPastasRetorno(DirListAux.Count - 1)
                For I = 0 To DirListAux.Count - 1
                    ListaPastasRetorno(I) = My.Computer.FileSystem.GetDirectoryInfo(DirListAux(I))
                Next
            End If

            If ListaPastasRetorno Is Nothing Then
                Return False
            Else
                If ListaPastasRetorno.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            ListaPastasRetorno = Nothing
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para apagar a pasta fornecida
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ApagarPasta(NomePasta As String, Optional Perguntar As FileIO.UIOption = FileIO.UIOption.OnlyErrorDialogs,
                                       Optional EnviarParaLixeira As Boolean = False, Optional ExibirErros As Boolean = True,
                                       Optional RemoveSeparadorFinal As Boolean = True) As Boolean
        ' A folder that does not exist is treated as already deleted and returns True.
        ' RemoveSeparadorFinal cuts one trailing "/" or "\", so "C:\tmp\x\" is handled as
        ' "C:\tmp\x" both for the delete and for the check that follows. UICancelOption.DoNothing
        ' means a cancelled dialog raises no exception, and the result then comes only from
        ' whether the folder still exists.
        Try
            If Not Base.Arquivos.DirExiste(NomePasta) Then Return True
            If RemoveSeparadorFinal Then
                Select Case Right(NomePasta, 1)
                    Case "/", "\"
                        NomePasta = Left(NomePasta, Len(NomePasta) - 1)
                End Select
            End If
            ' Deletion is permanent unless EnviarParaLixeira is set. With the default
            ' OnlyErrorDialogs no confirmation is asked and only errors are shown.
            My.Computer.FileSystem.DeleteDirectory(NomePasta, Perguntar, If(EnviarParaLixeira, FileIO.RecycleOption.SendToRecycleBin, FileIO.RecycleOption.DeletePermanently), FileIO.UICancelOption.DoNothing)
            Return Not Base.Arquivos.DirExiste(NomePasta)
        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para apagar a pasta e todo o seu conteúdo
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ApagaPastaCompleto(sPasta As String) As Boolean
        ' The folder is cleared in three stages: its top-level files, then each direct subfolder
        ' (its files first, then the subfolder itself through ApagarPasta), and last the folder
        ' itself. RetornaListaPastas is called without Recursivo, so only direct children are
        ' visited, walked from the last index down to 0. The results of the intermediate calls are
        ' ignored, and the return value depends only on whether sPasta is gone at the end.
        Try
            ' CUIDADO: Não pode seguir nenhuma pasta de propagação!!!
            ApagarArquivosPasta(sPasta)
            Dim I As Integer
            Dim aryAux() As DirectoryInfo = Nothing
            If Base.Arquivos.RetornaListaPastas(sPasta, aryAux) Then
                For I = UBound(aryAux) To 0 Step -1
                    ApagarArquivosPasta(aryAux(I).FullName)
                    ' DoEvents processes pending window messages between subfolders, so the
                    ' interface keeps responding during a long clear-out.
                    DoEvents()
                    Base.Arquivos.ApagarPasta(aryAux(I).FullName, FileIO.UIOption.OnlyErrorDialogs, False, True, True)
                Next
            End If
            aryAux = Nothing
            ' The folder itself goes last, now that its contents are gone.
            Base.Arquivos.ApagarPasta(sPasta, FileIO.UIOption.OnlyErrorDialogs, False, True, True)
            If Base.Arquivos.DirExiste(sPasta) Then Return False
            Return True

        Catch ex As Exception
            ExibeErros(ex, "Erro Limpando a Pasta '" & sPasta & "'!")
            ' Even after an exception, the result reports success if the folder has disappeared.
            Return Not Base.Arquivos.DirExiste(sPasta)
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para apagar um arquivo ---- FileIO.UIOption.OnlyErrorDialogs
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ApagarArquivo(NomeArquivo As String,
                                                Optional Perguntar As FileIO.UIOption = FileIO.UIOption.OnlyErrorDialogs,
                                                Optional EnviarParaLixeira As Boolean = True, Optional ExibirErros As Boolean = True,
                                                Optional ByRef MensagemErro As String = "") As Boolean
        ' A file that is already absent counts as deleted and returns True. Unlike ApagarPasta,
        ' the default here sends the file to the recycle bin; callers pass
        ' EnviarParaLixeira:=False for permanent removal, as ApagarArquivosPasta does. With
        ' UICancelOption.DoNothing a cancelled dialog raises nothing, and the result comes from a
        ' fresh existence check. MensagemErro is filled only when an exception is caught.
        Try
            If Not Base.Arquivos.ArquivoExiste(NomeArquivo) Then
                Return True
            Else
                My.Computer.FileSystem.DeleteFile(NomeArquivo, Perguntar, If(EnviarParaLixeira, FileIO.RecycleOption.SendToRecycleBin, FileIO.RecycleOption.DeletePermanently), FileIO.UICancelOption.DoNothing)
                Return Not Base.Arquivos.ArquivoExiste(NomeArquivo)
            End If
        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            MensagemErro = ex.Message
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para escrever um arquivo
    ' #
    ' ###################################################################################################################################################
    Public Shared Function GravarArquivo(NomeArquivo As String, ConteudoArquivo As Byte(),
                                         Optional ConfirmarSubstituir As Boolean = True,
                                         Optional AdicionarNoFinal As Boolean = False) As Boolean
        ' An existing file is either confirmed with the user or, when ConfirmarSubstituir is
        ' False, handled without asking. A False answer leaves the file untouched and returns
        ' False. The result only tells whether the file exists after WriteAllBytes, not how many
        ' bytes were written.
        Try
            If Base.Arquivos.ArquivoExiste(NomeArquivo) Then
                If ConfirmarSubstituir Then
                    If Not MsgBoxPergunta("O arquivo '" & NomeArquivo & "' já existe!" & vbNewLine & "Deseja substituí-lo?") Then
                        Return False
                    End If
                End If
                ' Faz assim porque não tem certeza se o WriteAllBytes sobrescreve ou não... se sobrescreve tem que apagar antes
                ' With AdicionarNoFinal the existing file is kept, so the bytes go after its contents.
                If Not AdicionarNoFinal AndAlso Not Base.Arquivos.ApagarArquivo(NomeArquivo, FileIO.UIOption.OnlyErrorDialogs) Then Return False
            End If
            ' The third argument is WriteAllBytes' append flag, matching AdicionarNoFinal.
            My.Computer.FileSystem.WriteAllBytes(NomeArquivo, ConteudoArquivo, AdicionarNoFinal)
            Return Base.Arquivos.ArquivoExiste(NomeArquivo)
        Catch ex As Exception
            ExibeErros(ex)
            Return False
        End Try
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a pasta temporária do Windows dentro da qual serão salvos os arquivos para atualização
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaWindowsTempArquivos() As String
        Get
            ' Builds "<Temp>\Atualizar\Arquivos\" on top of RetornaWindowsTemp with its defaults,
            ' which already creates the Atualizar folder. The Arquivos subfolder is created on
            ' demand at each read, and the path is returned even if CriarPasta fails.
            Dim PastaPrincipalTemp As String = AdDirSep(RetornaWindowsTemp)
            RetornaWindowsTempArquivos = PastaPrincipalTemp & "Arquivos\"
            If Not Base.Arquivos.DirExiste(RetornaWindowsTempArquivos) Then Base.Arquivos.CriarPasta(RetornaWindowsTempArquivos)
        End Get
    End Property

    ' ###################################################################################################################################################
    ' #
    ' #  Função para verificar se existe uma pasta --- ( etc. )
    ' #    ( Não precisa do Microsoft.Visualbasic.Filesystem )
    ' #
    ' ###################################################################################################################################################
    Public Shared Function DirExiste(Pasta As String, Optional ExibirErros As Boolean = True) As Boolean
        ' Any exception from DirectoryExists becomes False and is shown only when ExibirErros is
        ' set. A path that cannot be checked therefore looks the same as one that does not exist.
        Try
            Return My.Computer.FileSystem.DirectoryExists(Pasta)
        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #  Função para verificar se existe um arquivo ---- ( if Dir(<nome do arquivo> <> "") ) 
    ' #    ( Não  precisa do Microsoft.Visualbasic.Filesystem )
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ArquivoExiste(Arquivo As String) As Boolean
        ' Works like DirExiste for files, except that an error is always shown through ExibeErros.
        Try
            Return My.Computer.FileSystem.FileExists(Arquivo)
        Catch ex As Exception
            ExibeErros(ex)
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para tentar encontrar arquivos
    ' #
    ' ###################################################################################################################################################
    Public Shared Function LocalizarArquivos(Pasta As String, ArquivoCoringas As String, Optional ConteudoABuscar As String = "") As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        ' Returns Nothing when the search fails, so callers such as PastaTemArquivos must test for
        ' Nothing before reading Count. For "*.*, *.txt " the split and Trim give the patterns
        ' "*.*" and "*.txt".
        Try
            ' An empty ConteudoABuscar matches every file. The search always goes into subfolders,
            ' and the True argument makes content matching case-insensitive. ArquivoCoringas may
            ' hold several patterns separated by commas, as the manifest's ArquivoId does.
            Return My.Computer.FileSystem.FindInFiles(Pasta, ConteudoABuscar, True, FileIO.SearchOption.SearchAllSubDirectories,
                                        Array.ConvertAll(Split(ArquivoCoringas, ","), AddressOf Trim))
        Catch ex As Exception
            ExibeErros(ex)
            Return Nothing
        End Try
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para tentar localizar informações do DRIVE
    ' #
    ' ###################################################################################################################################################
    Public Shared Function DriveInfo(Drive As Char) As System.IO.DriveInfo
        ' The drive letter is turned into its root path, so 'C' is checked as "C:\". GetDriveInfo
        ' is called only when that root exists as a directory; otherwise the result is Nothing.
        Try
            If Base.Arquivos.DirExiste(Drive & ":\") Then Return My.Computer.FileSystem.GetDriveInfo(Drive)
            Return Nothing
        Catch ex As Exception
            ExibeErros(ex)
            Return Nothing
        End Try
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para tentar encontrar uma lista com os drives existentes no computador
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaListaDrives(ByRef ListaDrivesRetorno() As System.IO.DriveInfo) As Boolean
        ' Copies My.Computer.FileSystem.Drives into the ByRef array in index order. The array is
        ' Nothing and the result False when the collection is empty or an exception is caught.
        Try
            ' Coloca Try aqui porque pode haver problemas com os arquivos...
            Dim I As Integer = 0
            ListaDrivesRetorno = Nothing
            If My.Computer.FileSystem.Drives.Count > 0 Then
                ReDim ListaDrivesRetorno(My.Computer.FileSystem.Drives.Count - 1)
                For I = 0 To My.Computer.FileSystem.Drives.Count - 1
                    ListaDrivesRetorno(I) = My.Computer.FileSystem.Drives(I)
                Next
            End If
            If ListaDrivesRetorno Is Nothing Then
                Return False
            Else
                If ListaDrivesRetorno.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            ExibeErros(ex)
            ListaDrivesRetorno = Nothing
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para apagar um arquivo BÁSICO - quando não precisa de recurso nenhum
    ' #
    ' ###################################################################################################################################################
    Public Shared Function ApagaArquivo(Arquivo As String, Optional PerguntarAvisar As Boolean = True, Optional ExibirErros As Boolean = True) As Boolean
        ' Differs from ApagarArquivo in three ways: a missing file returns False, the warning and
        ' the question are on by default, and Kill removes the file permanently with no recycle
        ' bin. The result is True only when the file is gone afterwards.
        Try
            If Not Base.Arquivos.ArquivoExiste(Arquivo) Then
                If PerguntarAvisar Then MsgBoxAtencao("Erro: o Arquivo não Existe!")
                Return False
            End If

            If PerguntarAvisar Then
                If Not MsgBoxPergunta("Deseja Apagar o Arquivo '" & Arquivo & "'?", True) Then
                    Return False
                End If
            End If

            ' vbNormal clears every attribute at once, hidden and system included, not only
            ' read-only.
            SetAttr(Arquivo, vbNormal) ' Assegura que o arquivo não é de somente leitura...
            Kill(Arquivo)

            Return Not Base.Arquivos.ArquivoExiste(Arquivo)
        Catch ex As Exception
            If ExibirErros Then ExibeErros(ex)
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para adicionar o separador de diretório
    ' #
    ' ###################################################################################################################################################
    Public Shared Function AdDirSep(NomePasta As String, Optional bURL As Boolean = False) As String
        ' Appends "\" (or "/" when bURL is set) only when the last character is not already a
        ' separator, so "C:\dados" becomes "C:\dados\". When the input already ends in a
        ' separator, separators of the other style are replaced throughout instead, so "C:/dados/"
        ' becomes "C:\dados\". Mixed paths are normalised only in that second case: "C:/dados\x"
        ' becomes "C:/dados\x\". An empty input gives a lone separator.
        If NomePasta = "" Then
            If bURL Then Return "/" Else Return "\"
        Else
            If Right(NomePasta, 1) <> "/" And Right(NomePasta, 1) <> "\" Then
                Return NomePasta & If(bURL, "/", "\")
            Else
                If bURL Then
                    Return Replace(NomePasta, "\", "/")
                Else
                    Return Replace(NomePasta, "/", "\")
                End If
            End If
        End If
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar o diretório temporário do Windows
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaWindowsTemp(Optional ByVal PastaAplicativo As Boolean = True, Optional ByVal NomeAplicativo As String = "Atualizar") As String
        Get
            ' With PastaAplicativo (the default) it returns "<Temp>\<NomeAplicativo>\", checking
            ' on each read and creating that folder when it is missing. A failed CriarPasta is not
            ' checked, and the path is returned anyway. With PastaAplicativo False it returns the
            ' temp folder itself, and NomeAplicativo has no effect.
            If PastaAplicativo Then
                If Not DirExiste(AdDirSep(My.Computer.FileSystem.SpecialDirectories.Temp) & NomeAplicativo, True) Then
                    CriarPasta(AdDirSep(My.Computer.FileSystem.SpecialDirectories.Temp) & NomeAplicativo)
                End If
                Return AdDirSep(AdDirSep(My.Computer.FileSystem.SpecialDirectories.Temp) & NomeAplicativo)
            Else
                Return AdDirSep(My.Computer.FileSystem.SpecialDirectories.Temp)
            End If
        End Get
    End Property


    ' ###################################################################################################################################################
    ' #
    ' #   Função para criar uma pasta (folder), permitido o uso de aninhamento
    ' #
    ' ###################################################################################################################################################
    Public Shared Function CriarPasta(Pasta As String) As Boolean
        ' An existing folder returns True without calling CreateDirectory. Otherwise success is
        ' judged by a second DirExiste, and any exception is shown and gives False.
        Try
            If Base.Arquivos.DirExiste(Pasta) Then Return True

            My.Computer.FileSystem.CreateDirectory(Pasta)

            Return Base.Arquivos.DirExiste(Pasta)
        Catch ex As Exception
            ExibeErros(ex)
            Return False
        End Try
    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a extensão do arquivo fornecido ("txt" de c:\teste.txt)
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaExtensaoArquivo(sArquivo As String, Optional ByRef bExibirErros As Boolean = True) As String
        Dim PosAux As Integer
        Try

            ' The last dot after the last separator is used, so a dot in a folder name gives no
            ' extension: "C:\v1.2\leia" gives "". "nome." gives "".
            PosAux = InStrRev(sArquivo, ".")
            ' The test requires the last dot to come after the last separator. For "c:\teste.txt"
            ' the dot is at 9 and the "\" at 3, so Right takes 12 - 9 = 3 characters, "txt". Only
            ' the last dot counts, so "arq.tar.gz" gives "gz".
            If PosAux <= 0 OrElse PosAux < InStrRev(sArquivo, "\") OrElse PosAux < InStrRev(sArquivo, "/") Then
                Return ""
            End If
            Return Right(sArquivo, Len(sArquivo) - PosAux)

        Catch ex As Exception
            ExibeErros(ex)
            Return ""
        End Try
    End Function

    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar o nome básico do arquivo "teste" de "c:\arquivos\teste.txt"
    ' #
    ' ###################################################################################################################################################
    Public Shared Function RetornaNomeArquivo(sCaminho As String, Optional bExtensao As Boolean = True) As String
        ' The name starts after the later of the last "/" and the last "\", mirroring
        ' RetornaNomePasta. "c:\arquivos\teste.txt" gives "teste.txt", and a path ending in a
        ' separator gives "". With no separator at all, the whole input is taken as the name.
        Dim PosAux As Integer, PosAux2 As Integer
        RetornaNomeArquivo = ""
        PosAux = InStrRev(sCaminho, "/")
        PosAux2 = InStrRev(sCaminho, "\")

        If PosAux = 0 And PosAux2 = 0 Then
            RetornaNomeArquivo = sCaminho
        Else
            If PosAux > PosAux2 Then
                RetornaNomeArquivo = Right(sCaminho, Len(sCaminho) - PosAux)
            Else
                If PosAux < PosAux2 Then
                    RetornaNomeArquivo = Right(sCaminho, Len(sCaminho) - PosAux2)
                End If
            End If
        End If

        If Not bExtensao Then
            ' Without the extension, the name is shortened by the extension's length plus one for
            ' the dot. "teste.txt" has extension "txt", so Left keeps 9 - 3 - 1 = 5 characters,
            ' "teste". "arq.tar.gz" becomes "arq.tar", and "nome." loses only its dot. The InStr
            ' guard leaves names without a dot unchanged.
            If InStr(1, RetornaNomeArquivo, ".") > 0 Then
                RetornaNomeArquivo = Left(RetornaNomeArquivo, Len(RetornaNomeArquivo) - Len(RetornaExtensaoArquivo(RetornaNomeArquivo, True)) - 1)
            End If
        End If

    End Function


    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a pasta do sistema Windows (Windows\system)
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaWindowsSystem() As String
        Get
            ' Environment.SystemDirectory is returned as given, with AdDirSep adding the trailing
            ' "\".
            Return AdDirSep(Environment.SystemDirectory)
        End Get
    End Property

    ' ###################################################################################################################################################
    ' #
    ' #   Função para retornar a pasta desktop do sistema Windows (VB 2005)
    ' #
    ' ###################################################################################################################################################
    Public Shared ReadOnly Property RetornaPastaDesktop() As String
        Get
            ' The current user's desktop from SpecialDirectories, ending in "\" so a file name can
            ' be appended directly.
            Return AdDirSep(My.Computer.FileSystem.SpecialDirectories.Desktop)
        End Get
    End Property

End Class
End Namespace
