' Selects add-on components from a temporary update folder and copies them into the Windows system
' folder, reporting progress in the intro form's list box. AtualizarComponentes first filters the
' folder's files by name and extension, then decides per file whether to copy it, either only when
' missing or also when its byte size differs. Copy failures and registration errors set
' xAtualizar.vEstadoProcesso to ComErros instead of aborting. RegistraArquivo and
' ComparaVersoesInstalar hold the unregister/register and version-ordering rules.
Namespace Base
Class Componentes

    Public Shared Function AtualizarComponentes(sPastaLemureTemp As String) As Boolean
        Try
            Dim lComponentes As New List(Of String)
            Dim bComponenteAdicionar As Boolean, sNomeArquivo As String
            Dim lArquivos As ObjectModel.ReadOnlyCollection(Of String)

            ' Every file in the folder is scanned; only the Select below decides which become
            ' components.
            lArquivos = Arquivos.LocalizarArquivos(sPastaLemureTemp, "*.*", "")

            For Each sItem As String In lArquivos
                bComponenteAdicionar = False
                sNomeArquivo = UCase(Arquivos.RetornaNomeArquivo(sItem, True))

                Select Case sNomeArquivo
                    Case "INSCEST.DLL", "WINPORT.DLL", "WINPPLA.DLL", "WINPPLB.DLL"
                        bComponenteAdicionar = True

                    Case "DOTNETFX35SETUP.EXE", "DOTNETFX40_FULL_SETUP.EXE", "DOTNETFX35.EXE", "REGASM.EXE"

                    Case "ATUALIZAR_LEMURE.TXT"

                    ' Installers, regasm and the update marker fall into empty cases, so they are
                    ' never copied; all other names are judged by extension.
                    Case Else
                        Select Case System.IO.Path.GetExtension(sNomeArquivo).ToLower()
                            Case ".txt", ".pdb", ".vshost.exe", ".exp", ".lib", ".manifest"
                            Case ".exe"
                            Case Else
                                ' Any other extension is taken only for names starting with
                                ' BCLW32: BCLW32.DLL qualifies, while BCLW32.LIB (skipped
                                ' extension) and BCLW32X.EXE (.exe case) do not.
                                If sNomeArquivo.StartsWith("BCLW32", StringComparison.InvariantCultureIgnoreCase) Then bComponenteAdicionar = True
                        End Select

                End Select

                If bComponenteAdicionar Then lComponentes.Add(sItem)
            Next

            ' Agora, vamos incluir os arquivos (considerando a versão deles, se necessário)
            Geral.DoEvents()

            frmIntro.lstInfo.Items.Add("Atualizando os componentes adicionais do Pacote...")
            frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1
            Geral.DoEvents()

            Dim sNome As String
            Dim bAtualizar, bExisteArquivoAtual As Boolean
            Dim sArquivoAtual As String

            For Each sArquivo As String In lComponentes
                sNome = UCase(Arquivos.RetornaNomeArquivo(sArquivo, True))

                frmIntro.lstInfo.Items.Add("- Verificando o arquivo '" & sNome & "'...")
                frmIntro.lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1
                Geral.DoEvents()

                sArquivoAtual = Arquivos.RetornaWindowsSystem & sNome
                bExisteArquivoAtual = Arquivos.ArquivoExiste(sArquivoAtual)

                ' Verifica se é um arquivo DLL
                bAtualizar = False
                Select Case sNome
                    ' These files are copied only when absent, so an existing copy is never
                    ' replaced, whatever its size.
                    Case "BCLW32.DLL", "BCLW32-V2.DLL", "WINPORT.DLL", "WINPPLA.DLL", "WINPPLB.DLL"
                        bAtualizar = Not Arquivos.ArquivoExiste(sArquivoAtual)
                    Case Else
                        ' OrElse keeps FileLen from running on a missing target; INSCEST.DLL is
                        ' replaced when, for example, the installed copy has 10240 bytes and the
                        ' new one 10752.
                        bAtualizar = Not bExisteArquivoAtual OrElse FileLen(sArquivoAtual) <> FileLen(sArquivo)
                End Select

                If bAtualizar Then
                    ' A failed copy only marks the process as having errors; the loop goes on and
                    ' the function still returns True.
                    If Not Arquivos.CopiarArquivo(sArquivo, sArquivoAtual, False) Then xAtualizar.vEstadoProcesso = xAtualizar.EstadoFinal.ComErros
                End If
            Next

            Return True
        Catch ex As Exception
            Call Geral.ExibeErros(ex, "Erro durante a função 'AtualizarComponentes'.")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unregisters and then re-registers an .ocx or .dll silently through the given registration
    ''' tool, waiting up to 60 seconds for each hidden run; other extensions do nothing.
    ''' </summary>
    Private Shared Sub RegistraArquivo(sArquivo As String, sArquivoRegSrv32 As String)
        Try
            Dim sExtensao As String = LCase(Trim(Arquivos.RetornaExtensaoArquivo(sArquivo, True)))

            If sExtensao = "ocx" Or sExtensao = "dll" Then
                Geral.ExecutarCmd_Ex(sArquivoRegSrv32 & " /s /u """ & sArquivo & """", 60, False)
                Geral.DoEvents()

                Geral.ExecutarCmd_Ex(sArquivoRegSrv32 & " /s """ & sArquivo & """", 60, False)
            End If

            Geral.DoEvents()
        Catch ex As Exception
            Geral.ExibeErros(ex, "Erro no Registro do Componente '" & sArquivo & "'!")
            xAtualizar.vEstadoProcesso = xAtualizar.EstadoFinal.ComErros
        End Try
    End Sub

    Private Shared Function ComparaVersoesInstalar(versaoNova As FileVersionInfo, versaoNovaData As DateTime, versaoAtual As FileVersionInfo, versaoAtualData As DateTime) As Boolean

        Dim bVersaoDesconhecida As Boolean = True

        For Each ver As FileVersionInfo In New FileVersionInfo() {versaoNova, versaoAtual}
            If Not (ver.FileMajorPart + ver.FileMinorPart + ver.FilePrivatePart + ver.FileBuildPart = 0) Then
                bVersaoDesconhecida = False
                Exit For
            End If
        Next

        If bVersaoDesconhecida Then
            Return DateTime.Compare(versaoNovaData, versaoAtualData) > 0
        End If

        ' Verifica se a versão da DLL que está sendo instalada é maior que a atual
        If versaoAtual.FileMajorPart > versaoNova.FileMajorPart Then
            Return False
        ElseIf versaoAtual.FileMajorPart < versaoNova.FileMajorPart Then
            Return True
        ElseIf versaoAtual.FileMinorPart > versaoNova.FileMinorPart Then
            Return False
        ElseIf versaoAtual.FileMinorPart < versaoNova.FileMinorPart Then
            Return True
        ElseIf versaoAtual.FileBuildPart > versaoNova.FileBuildPart Then
            Return False
        ElseIf versaoAtual.FileBuildPart < versaoNova.FileBuildPart Then
            Return True
        ElseIf versaoAtual.FilePrivatePart > versaoNova.FilePrivatePart Then
            Return False
        ElseIf versaoAtual.FilePrivatePart < versaoNova.FilePrivatePart Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
