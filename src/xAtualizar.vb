' Runs the update process: it recreates a temporary folder, shows an intro form, extracts the
' update package, checks for .NET Framework 4.0, and finds the program's identifier files before
' updating components and those files. Each step writes a line into the intro form's list, and
' DoEvents calls let the form repaint between blocking steps. Failing steps downgrade the
' module-level state from Ok, and that state picks the final message. The temporary folder is
' deleted again before that message, and the process stops with End.
Imports System.Collections.Generic

Module xAtualizar

  ''' <summary>
  ''' Outcome of the run. Cancelado is set only when extraction fails or no identifier file is
  ''' found, and both paths skip the update steps, so ComErros can never overwrite it.
  ''' </summary>
  Friend Enum EstadoFinal
    Ok
    ComErros
    Cancelado
  End Enum

  ''' <summary>
  ''' Shared run state. It starts at Ok and is never reset to Ok here, so once a step downgrades it,
  ''' later successes do not restore it.
  ''' </summary>
  Public vEstadoProcesso As EstadoFinal = EstadoFinal.Ok

  Sub Main()
    Application.EnableVisualStyles()

    ' Apaga a pasta temporária de arquivos do windows e cria novamente.
    Base.Arquivos.ApagaPastaCompleto(Base.Arquivos.RetornaWindowsTemp(True, "SelroNor"))
    Dim vTempFolder As String = Base.Arquivos.RetornaWindowsTemp(True, "SelroNor")

    ' Obtem a pasta temporária local
    vTempFolder = Base.Arquivos.RetornaWindowsTempArquivos

    ' Obtem o manifesto
    Dim vManifesto As New Base.Manifesto

    ' Exibe a janela inicial.
    My.Forms.frmIntro.Show()
    ' The designer texts contain a "%1" placeholder, which is replaced with the manifest
    ' description.
    My.Forms.frmIntro.Text = Replace(My.Forms.frmIntro.Text, "%1", vManifesto.Descricao)
    My.Forms.frmIntro.lblTitulo.Text = Replace(My.Forms.frmIntro.lblTitulo.Text, "%1", vManifesto.Descricao)
    My.Forms.frmIntro.BringToFront()

    ' Extrai o Pacote de Atualização
    My.Forms.frmIntro.lstInfo.Items.Add("Extraindo o Pacote de Atualização...")
    ' Selecting the last item scrolls the list to the newest message; every Add below repeats this
    ' pattern.
    My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

    ' Lets the form paint its messages before the blocking extraction starts.
    Base.Geral.DoEvents()

    Base.Geral.AtualizaCursor(Cursors.WaitCursor)

    ' A failed extraction skips every later step, but the cursor reset, temporary folder cleanup
    ' and final message still run.
    If Not Base.Pacote.ExtrairPacoteAtualizacao() Then
      vEstadoProcesso = EstadoFinal.Cancelado

    Else

      ' Exibe informações do pacote.
      My.Forms.frmIntro.lstInfo.Items.Add("Entraindo informações sobre o pacote...")
      My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

      My.Forms.frmIntro.lblInfoVersao.Text = "Informações do " & vManifesto.Descricao & " desta Atualização:" & vbNewLine &
                                    " - Versão " & vManifesto.Versao & " - Revisao: " & vManifesto.Revisao & vbNewLine &
                                    " - Tamanho: " & vManifesto.TamanhoZipMb & "Mb - Gerado em: " & vManifesto.GeradoEm
      ' Verifica se há uma instalação do .NET Framework na máquina
      ' Se não houver, instala o .NET Framework 4.0 pelo instalador incluído no pacote
      Base.Geral.DoEvents()

      My.Forms.frmIntro.lstInfo.Items.Add("Verificando Instalação do .NET Framework 4.0...")
      My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

      Base.Geral.DoEvents()

      ' Framework 4.0 counts as installed only when this folder exists and holds files, so an
      ' empty leftover folder means not installed.
      Dim vCaminho As String = Base.Arquivos.RetornaWindowsDir & "Microsoft.Net\Framework\v4.0.30319\"

      Dim vPastaExiste As Boolean = Base.Arquivos.DirExiste(vCaminho, True)
      ' AndAlso skips listing the folder's files when the folder is missing.
      Dim vPastaTemArquivos As Boolean = vPastaExiste AndAlso Base.Arquivos.PastaTemArquivos(vCaminho)

      If vPastaExiste AndAlso vPastaTemArquivos Then

        My.Forms.frmIntro.lstInfo.Items.Add(".NET Framework 4.0 Ok!")
        My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

        Base.Geral.DoEvents()

      Else

        ' The installer runs only if the extracted package includes it. Otherwise only a message
        ' is logged, and a missing framework never changes the run state.
        If Base.Arquivos.ArquivoExiste(vTempFolder & "dotNetFx40_Full_setup.exe") Then

          My.Forms.frmIntro.lstInfo.Items.Add("Instalando .NET Framework 4.0 pelo Instalador Web...")
          My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

          Base.Geral.DoEvents()

          ' The standard .NET installer switches show progress without asking for input and ask
          ' before restarting.
          Base.Geral.ExecutarCmd_Ex(vTempFolder & "dotNetFx40_Full_setup.exe /passive /promptrestart", -1, False)

        Else

          My.Forms.frmIntro.lstInfo.Items.Add(".NET Framework 4.0 ** não Instalado **!")
          My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

          Base.Geral.DoEvents()

        End If

      End If

      ' Verifica e obtém o arquivo identificador do programa
      My.Forms.frmIntro.lstInfo.Items.Add("Localizando " & vManifesto.ArquivoId & "...")
      My.Forms.frmIntro.lstInfo.SelectedIndex = My.Forms.frmIntro.lstInfo.Items.Count - 1

      Dim vArquivoId As List(Of String) = Base.ArquivoId.MontarListaArquivoId

      ' A Nothing result and an empty list are both treated as "program not installed" and cancel
      ' the update.
      If vArquivoId Is Nothing OrElse vArquivoId.Count <= 0 Then

        Base.Geral.MsgBoxAtencao("Erro: O " & vManifesto.Descricao & " não parece estar instalado neste Computador. O arquivo " & vManifesto.ArquivoId & " NÃO FOI ENCONTRADO neste computador.", "")

        vEstadoProcesso = EstadoFinal.Cancelado
      Else

        ' Aqui começa a atualização dos arquivos
        Base.Geral.DoEvents()

        ' Atualiza os componentes
        If Not Base.Componentes.AtualizarComponentes(vTempFolder) Then
          ' A component failure only marks errors; the identifier files are still updated
          ' afterwards.
          vEstadoProcesso = EstadoFinal.ComErros
        End If

        Base.Geral.DoEvents()

        ' Atualiza os arquivos identificadores do programa.
        If Not Base.ArquivoId.AtualizarProgramaId(vTempFolder, vArquivoId) Then
          vEstadoProcesso = EstadoFinal.ComErros
        End If

      End If

    End If ' Pacote.ExtrairPacote()

    ' Restores the cursor on every path, including after a cancellation.
    Base.Geral.AtualizaCursor(Nothing)

    Base.Geral.DoEvents()
    Base.Geral.DoEvents()

    ' Apaga a pasta temporária de arquivos do windows.
    Base.Arquivos.ApagaPastaCompleto(Base.Arquivos.RetornaWindowsTemp(True, "SelroNor"))

    ' These possible causes are appended to both the error message and the cancellation message.
    Dim vTxt As String = "Possíveis causas:" & vbNewLine & vbNewLine &
                         "- O Pacote de Atualização pode ter sido Baixado incompleto ou estar corrompido. Você pode tentar baixar novamente." & vbNewLine & vbNewLine &
                         "- Você talvez não tenha privilégios de Administrador no seu computador. Verifique as configurações de usuário. Em algumas versões do Windows é necessário baixar o pacote manualmente, clicar com o botão direito em cima e então em ""Executar como Administrador"", ou primeiro em ""Desbloquear"" e em ""Ok""." & vbNewLine & vbNewLine &
                         "- Algum arquivo necessário pode estar em uso e não pode ser substituído. Reinicie o computador e tente novamente."

    Select Case vEstadoProcesso

      Case EstadoFinal.ComErros
        Base.Geral.MsgBoxAtencao("Atualização Completada COM ERROS! Nem todas as tarefas necessárias foram executadas." & vbNewLine & vbNewLine & vTxt, "")

      Case EstadoFinal.Cancelado
        Base.Geral.ExibeErros("Atualização Cancelada devido a Erros!" & vbNewLine & vbNewLine & vTxt)

      ' Reached only when the state is still Ok.
      Case Else
        Base.Geral.MsgBoxInfo("Atualização Completada!", CStr(MsgBoxStyle.Information))

    End Select

    vManifesto = Nothing

    ' The form is closed before End stops the process.
    My.Forms.frmIntro.Close()
    End

  End Sub

End Module
