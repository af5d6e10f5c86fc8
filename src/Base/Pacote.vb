Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace Base

Public Class Pacote

    ''' <summary>
    ''' Record layout: an Int32 character count, each character as 2 bytes, an Int32 content length,
    ''' then the content. BitConverter uses the machine byte order, and DecompressFile reads it the
    ''' same way. For example, "a.txt" takes 4 + 10 bytes before its content length.
    ''' </summary>
    Private Shared Sub CompressFile(sDir As String, sRelativePath As String, zipStream As GZipStream)
        'Compress file name
        Dim chars As Char() = sRelativePath.ToCharArray
        zipStream.Write(BitConverter.GetBytes(chars.Length), 0, 4)
        For Each c As Char In chars
            zipStream.Write(BitConverter.GetBytes(c), 0, 2)
        Next

        'Compress file content
        Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(sDir, sRelativePath))
        ' The whole file is held in memory, and its length must fit an Int32.
        zipStream.Write(BitConverter.GetBytes(bytes.Length), 0, 4)
        zipStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Reads one record written by CompressFile. Returns False only when fewer than 4 bytes arrive
    ''' for the name length, which is taken as the end of the archive.
    ''' </summary>
    Private Shared Function DecompressFile(ByVal sDir As String, zipStream As GZipStream, progress As ProgressDelegate) As Boolean
        'Decompress file name
        Dim bytes As Byte() = New Byte(3) {}
        Dim size As Int32 = LerCompleto(zipStream, bytes)
        If size < 4 Then Return False
        Dim fileNameLength As Integer = BitConverter.ToInt32(bytes, 0)

        bytes = New Byte(1) {}
        Dim sb As New StringBuilder
        For i As Integer = 0 To fileNameLength - 1
            LerCompleto(zipStream, bytes)
            sb.Append(BitConverter.ToChar(bytes, 0))
        Next

        Dim sFileNameRelative As String = sb.ToString
        progress(sFileNameRelative)

        'Decompress file content
        bytes = New Byte(3) {}
        LerCompleto(zipStream, bytes)
        Dim iFileLen As Integer = BitConverter.ToInt32(bytes, 0)

        bytes = New Byte(iFileLen - 1) {}
        LerCompleto(zipStream, bytes)

        Dim sFileName As String = Path.Combine(sDir, sFileNameRelative)
        Dim sFileDir As String = Path.GetDirectoryName(sFileName)
        If Not Directory.Exists(sFileDir) Then Directory.CreateDirectory(sFileDir)

        ' FileMode.Create overwrites a file that already exists.
        Using outFile As New FileStream(sFileName, FileMode.Create, FileAccess.Write, FileShare.None)
            outFile.Write(bytes, 0, iFileLen)
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Fills the buffer, reading again while the stream returns fewer bytes than asked, and
    ''' returns the count read, which is less only at the end of the stream.
    ''' </summary>
    Private Shared Function LerCompleto(zipStream As GZipStream, bytes As Byte()) As Integer
        Dim iLidos As Integer = 0
        While iLidos < bytes.Length
            Dim iParte As Integer = zipStream.Read(bytes, iLidos, bytes.Length - iLidos)
            If iParte <= 0 Then Exit While
            iLidos += iParte
        End While
        Return iLidos
    End Function

    Private Shared Sub CompressDirectory(sInDir As String, sOutFile As String, progress As ProgressDelegate)
        Dim sFiles As String() = Directory.GetFiles(sInDir, "*.*", SearchOption.AllDirectories)
        ' Skips the folder and its separator: "C:\Pkg" (6 chars) gives 7, so "C:\Pkg\bin\a.dll"
        ' becomes "bin\a.dll".
        Dim iDirLen As Integer = If(sInDir(sInDir.Length - 1) = Path.DirectorySeparatorChar, sInDir.Length, sInDir.Length + 1)

        Using outFile As New FileStream(sOutFile, FileMode.Create, FileAccess.Write, FileShare.None)
            Using Compress As New GZipStream(outFile, CompressionMode.Compress)
                For Each sFilePath As String In sFiles
                    Dim sRelativePath As String = sFilePath.Substring(iDirLen)
                    progress(sRelativePath)
                    CompressFile(sInDir, sRelativePath, Compress)
                Next
            End Using
        End Using
    End Sub

    Private Shared Sub DecompressToDirectory(sCompressedFile As String, sDir As String, progress As ProgressDelegate)
        Using inFile As New FileStream(sCompressedFile, FileMode.Open, FileAccess.Read, FileShare.None)
            Using decompress As New GZipStream(inFile, CompressionMode.Decompress, True)
                ' Each call extracts one record, until the stream is exhausted.
                While DecompressFile(sDir, decompress, progress)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the resource "&lt;assembly name&gt;.&lt;NomeRecurso&gt;" as a stream, or Nothing if
    ''' it is absent. The name match is case-sensitive, and the caller must close the stream.
    ''' </summary>
    Public Shared Function RecBytes(NomeRecurso As String, Optional bExibirErros As Boolean = True) As Stream

        Try

            'esta função recupera uma resource do executável como um vetor de bytes 
            'prepare o seu objeto de Assembly
            Dim ass As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
            'carrega sua imagem para um stream
            Dim s As Stream = ass.GetManifestResourceStream(ass.GetName.Name & "." & NomeRecurso)
            'verifica as condições do stream
            If s Is Nothing Then Return Nothing

            'pronto! retorne o stream 's'
            Return s

        Catch ex As Exception
            If bExibirErros Then ExibeErros(ex, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the resource is missing or reading fails. Latin-1 is the default, but a byte
    ''' order mark still overrides it.
    ''' </summary>
    Public Shared Function RecArquivoTexto(NomeArquivo As String, Optional ForceLatin1 As Boolean = True, Optional Encoding As Encoding = Nothing) As String
        Try
            Dim Stream As Stream = RecBytes(NomeArquivo, True)

            If Stream Is Nothing Then Return ""

            If ForceLatin1 AndAlso Encoding Is Nothing Then Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")

            ' Closing the resource stream at the end also releases the reader on it.
            Using Stream
                If Encoding Is Nothing Then
                    Return New StreamReader(Stream, True).ReadToEnd
                Else
                    Return New StreamReader(Stream, Encoding, True).ReadToEnd
                End If
            End Using

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only a length difference triggers a rewrite, so an existing file of the same size with other
    ''' content is kept. A single Read fills the buffer, and nothing is written when it returns 0,
    ''' as happens for an empty resource.
    ''' </summary>
    Public Shared Sub RecArquivo(NomeRecurso As String, Optional sArquivo As String = "")
        'Recupera o Arquivo sArquivo (Parâmetro, padrão = Diretório temporário do Windows) Original a Partir de uma Resource NomeRecurso:

        'Esta Função Cria Sempre o Diretório Temporário do Windows.
        '
        'Caso o Arquivo Já Exista Ele apenas é Cópiado se for de Versão Diferente.
        'Caso o arquivo não exista, ele simplesmente é gravado.

        'Usa-Se RecBytes(NomeProprioArquivo) para a Resource poder ser lida a partir do Namespace correto do Arquivo.
        Dim Carrega As Boolean = False

        Dim s As Stream = RecBytes(NomeRecurso)
        If sArquivo = "" Then sArquivo = RetornaWindowsTemp() & NomeRecurso

        If s IsNot Nothing Then

            'Carrega o Arquivo, caso o Mesmo ainda NÃO exista, ou, se, existir, caso possua tamanho DIFERENTE.
            If Not ArquivoExiste(sArquivo) Then
                Carrega = True
            Else
                If FileLen(sArquivo) <> s.Length Then Carrega = True
            End If

            If Carrega Then
                Dim bytes As Byte() = New Byte(CInt(s.Length - 1)) {}
                If s.Read(bytes, 0, CInt(s.Length)) > 0 Then
                    GravarArquivo(sArquivo, bytes)
                End If
                bytes = Nothing
            End If

            s.Close()
            s = Nothing
        End If
    End Sub

    Private Delegate Sub ProgressDelegate(sMessage As String)
    ''' <summary>
    ''' Returns False after a message when the package is missing, its size differs from tamanhozip,
    ''' extraction fails or nothing was extracted.
    ''' </summary>
    Public Shared Function ExtrairPacoteAtualizacao() As Boolean
        'Recupera e Dês-Comprime o Pacote "Instalar.Zip" da Memória Para um Diretório Temporário Padrão do Windows
        'Em sequência o conteúdo é descomprimido dentro do pacote para RetornaWindowsTempArquivos

        'Já está definido o prefixo da Pasta Temporária do Windows: "Atualizar":
        Dim sPacote As String = RetornaWindowsTemp() & Manifesto.ArquivoZipPacote

        RecArquivo(Manifesto.ArquivoZipPacote, sPacote)

        If Not ArquivoExiste(sPacote) Then
            MsgBoxAtencao("Erro: o Pacote Instalar.Zip não Existe! O Programa de Atualização pode ter sido baixado parcialmente da Internet e/ou esteja corrompido. Tente novamente.")
            Return False
        End If

        Dim m As New Manifesto
        ' These two reads sit outside the Try, so a missing or non-numeric tamanhozip, or a
        ' package larger than an Int32 can hold, raises the error to the caller.
        Dim iTamanho As Integer = m.TamanhoZip
        Dim iTamanhoPacote As Integer = CInt(FileLen(sPacote))

        If iTamanho <> iTamanhoPacote Then
            MsgBoxAtencao("Erro: o Tamanho do Pacote Instalar.Zip parece estar Incorreto! O Programa de Atualização pode ter sido baixado parcialmente da Internet e/ou esteja corrompido. Tente novamente." & vbCrLf & vbCrLf &
                                                     "Esperados " & iTamanho & " bytes = Encontrados " & iTamanhoPacote & " bytes.")
            Return False
        End If

        m = Nothing

        Try
            Dim PastaDestino As String = RetornaWindowsTempArquivos()

            'Foi retirado o callback devido à velocidade da Extração do pacote:
            DecompressToDirectory(sPacote, PastaDestino, Sub(fileName As String)
                                                         End Sub)

            If Not PastaTemArquivos(PastaDestino) Then
                MsgBoxAtencao("Erro: Nenhum Arquivo Extraído do Pacote!")
                Return False
            End If


            Return True
        Catch ex As Exception
            ExibeErros(ex)
            Return False
        End Try
    End Function

End Class
End Namespace
