''' <summary>
''' Runs an update package from start to end on the UI thread. It clears the company temp folder,
''' reads the manifest and shows progress on frmIntro. It then extracts the package, finds the
''' installed ArquivoId files and updates components and the program from the extracted files.
''' vEstadoProcesso starts as Ok: a failed extraction or an empty file list sets Cancelado, and a
''' failed update step sets ComErros. After cleanup, the final state picks the closing message and
''' the process ends.
''' </summary>
Module Program

    Friend Enum EstadoFinal
        Ok
        ComErros
        Cancelado
    End Enum

    ''' <summary>
    ''' Holds the result of the run; only the Select Case at the end of Main reads it to choose the
    ''' closing message.
    ''' </summary>
    Public vEstadoProcesso As EstadoFinal = EstadoFinal.Ok

    <STAThread()> _
    Public Sub Main()

        Application.EnableVisualStyles()

        ' Clears leftovers from an earlier run before anything is extracted; the same folder is
        ' cleared again after the work, whatever the outcome.
        Base.Arquivos.ApagaPastaCompleto(Base.Arquivos.RetornaWindowsTemp(True, My.Application.Info.CompanyName))
        Dim vWinTemp = Base.Arquivos.RetornaWindowsTemp(True, My.Application.Info.CompanyName)

        ' This value replaces the one from the line above and is the path passed to both update
        ' steps.
        vWinTemp = Base.Arquivos.RetornaWindowsTempArquivos

        Dim vManifesto As New Base.Manifesto

        With frmIntro
            .Show()
            .Text = Replace(.Text, "%1", vManifesto.Descricao)
            .lblTitulo.Text = Replace(.lblTitulo.Text, "%1", vManifesto.Descricao)
            .BringToFront()
            .lstInfo.Items.Add("Extraindo o Pacote de Atualização...")
            ' Selecting the last entry keeps the newest progress message in view; the same pattern
            ' follows each Add.
            .lstInfo.SelectedIndex = .lstInfo.Items.Count - 1
        End With
        Base.Geral.DoEvents()
        Base.Geral.AtualizaCursor(Cursors.WaitCursor)

        If Not Base.Pacote.ExtrairPacoteAtualizacao() Then
            vEstadoProcesso = EstadoFinal.Cancelado
        Else
            'Atualizar informações dos arquivos baixados.
            With frmIntro
                .lstInfo.Items.Add("Entraindo informações sobre o pacote...")
                .lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1
                .lblInfoVersao.Text = "Informações do " & vManifesto.Descricao & " desta Atualização:" & vbNewLine & " - Versão " & vManifesto.Versao & " - Revisao: " & vManifesto.Revisao & vbNewLine & " - Tamanho: " & vManifesto.TamanhoZipMb & "Mb - Gerado em: " & vManifesto.GeradoEm
            End With
            Base.Geral.DoEvents()

            With frmIntro
                .lstInfo.Items.Add("Localizando " & vManifesto.ArquivoId & "...")
                .lstInfo.SelectedIndex = frmIntro.lstInfo.Items.Count - 1
            End With

            Dim vArquivosId = Base.ArquivoId.MontarListaArquivoId
            ' A Nothing list and an empty list both mean the program is not installed, which
            ' cancels the run.
            If vArquivosId Is Nothing OrElse vArquivosId.Count <= 0 Then
                Base.Geral.MsgBoxAtencao("Erro: O " & vManifesto.Descricao & " não parece estar instalado neste Computador. O arquivo " & vManifesto.ArquivoId & " NÃO FOI ENCONTRADO neste computador.", "")
                vEstadoProcesso = EstadoFinal.Cancelado
            Else

                Base.Geral.DoEvents()
                'Fazer as preparações e situações antes
                If Not Base.Componentes.AtualizarComponentes(vWinTemp) Then vEstadoProcesso = EstadoFinal.ComErros

                Base.Geral.DoEvents()

                ' Runs even if the component update failed; a False from either step only marks
                ' the run ComErros and never stops it.
                If Not Base.ArquivoId.AtualizarProgramaId(vWinTemp, vArquivosId) Then vEstadoProcesso = EstadoFinal.ComErros
            End If


        End If


        Base.Geral.AtualizaCursor(Nothing)

        Base.Geral.DoEvents()
        Base.Geral.DoEvents()

        Base.Arquivos.ApagaPastaCompleto(Base.Arquivos.RetornaWindowsTemp(True, My.Application.Info.CompanyName))

        Dim vMsg As String = _
        "Possíveis causas:" & vbNewLine & vbNewLine & _
        "- O Pacote de Atualização pode ter sido Baixado incompleto ou estar corrompido. Você pode tentar baixar novamente." & vbNewLine & vbNewLine & _
        "- Você talvez não tenha privilégios de Administrador no seu computador. Verifique as configurações de usuário. Em algumas versões do Windows é necessário baixar o pacote manualmente, clicar com o botão direito em cima e então em ""Executar como Administrador"", ou primeiro em ""Desbloquear"" e em ""Ok""." & vbNewLine & vbNewLine & _
        "- Algum arquivo necessário pode estar em uso e não pode ser substituído. Reinicie o computador e tente novamente."

        ' Ok falls to Case Else; ComErros gets a warning and Cancelado an error display, and both
        ' append the causes in vMsg.
        Select Case vEstadoProcesso
            Case EstadoFinal.ComErros
                Base.Geral.MsgBoxAtencao("Atualização Completada COM ERROS! Nem todas as tarefas necessárias foram executadas." & vbNewLine & vbNewLine & vMsg, "")
            Case EstadoFinal.Cancelado
                Base.Geral.ExibeErros("Atualização Cancelada devido a Erros!" & vbNewLine & vbNewLine & vMsg)
            Case Else
                Base.Geral.MsgBoxInfo("Atualização Completada!", CStr(MsgBoxStyle.Information))
        End Select


        vManifesto = Nothing
        frmIntro.Close()
        End

    End Sub

End Module
