' Shared helpers for the installer UI: starting external commands, switching the cursor, pausing,
' pumping window messages and showing message boxes. Every dialog goes through the private
' MessageBox, which picks a title from the icon when none is given, and the question helpers turn
' the clicked button into Boolean or TriState results. ExibeErros builds an error report and
' offers the stack trace through MsgBoxPergunta.
Namespace Base
Class Geral

    ''' <summary>
    ''' Returns True as soon as the process starts, without waiting for it to finish; on failure
    ''' returns False and shows the error only when bExibirErros is set.
    ''' </summary>
    Public Shared Function ExecutarCMD(sComando As String, Optional sArgumentos As String = "", Optional bExibirErros As Boolean = False, Optional bExibirJanela As Boolean = True) As Boolean
        Try
            If bExibirJanela Then
                Process.Start(sComando, sArgumentos)
            Else
                Dim oCmd As New ProcessStartInfo(sComando, sArgumentos)
                oCmd.WindowStyle = ProcessWindowStyle.Hidden

                Process.Start(oCmd)
            End If

            Return True
        Catch ex As Exception
            If bExibirErros Then Geral.ExibeErros(ex, "")
            Return False
        End Try
    End Function

    Public Shared Sub ExecutarCmd_Ex(sComando As String, Optional lSegundosTimeOut As Long = 60, Optional bExibirJanela As Boolean = False)
        ' Shell waits for the command up to the timeout in milliseconds (60 seconds gives 60000);
        ' its return value is discarded, so callers cannot tell completion from timeout.
        Shell(sComando, If(bExibirJanela, AppWinStyle.NormalFocus, AppWinStyle.Hide), True, CInt(lSegundosTimeOut * 1000))
    End Sub

    Public Shared Sub AtualizaCursor(Optional Cursor As Object = Nothing)
        If Cursor Is Nothing Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Else
            ' Anything other than a Forms.Cursor makes CType throw InvalidCastException.
            System.Windows.Forms.Cursor.Current = CType(Cursor, System.Windows.Forms.Cursor)
        End If
    End Sub

    Public Shared Sub Pausa(ByRef iSegundos As Short)
        ' Blocks the calling thread, so on the UI thread the window stops repainting for the whole
        ' pause.
        Threading.Thread.Sleep(iSegundos * 1000)
    End Sub

    Public Shared Sub DoEvents()
        ' Lets queued window messages run so list box updates appear during long loops such as
        ' AtualizarComponentes.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Shared Sub ExibeErros(Mensagem As String)
        If String.IsNullOrWhiteSpace(Mensagem) Then Mensagem = "Erro desconhecido."
        ' The wrapping exception was never thrown, so its StackTrace is Nothing and a short
        ' message skips the "view details" question.
        Call ExibeErros(New Exception(Mensagem), "")
    End Sub

    Public Shared Sub ExibeErros(ByRef Erro As Exception, Optional MensagemAdicional As String = "")
        MensagemAdicional = Trim(MensagemAdicional)

        Dim sMsg As String = "ERRO ENCONTRADO!" & vbNewLine & vbNewLine & Trim(Erro.Message) & If(MensagemAdicional = "", "", " | " & MensagemAdicional) & vbNewLine & vbNewLine & "Tipo = " & Erro.GetType.ToString & If(Erro.Source Is Nothing, "", vbNewLine & "Origem = " & Erro.Source)

        ' Long text or a present stack trace shows only the first 512 characters and asks, with No
        ' as the default button, whether to see everything.
        If sMsg.Length > 512 OrElse (Not Erro.StackTrace Is Nothing AndAlso Erro.StackTrace.Length > 0) Then
            If MsgBoxPergunta(sMsg.Substring(0, Math.Min(sMsg.Length, 512)) & vbNewLine & vbNewLine & "Deseja visualizar todas as informações do erro?", True, "Erro", System.Windows.Forms.MessageBoxIcon.Error, False) Then
                sMsg &= If(Erro.StackTrace Is Nothing, "", vbNewLine & "Rastreamento = " & Erro.StackTrace)
                MessageBox(sMsg, , System.Windows.Forms.MessageBoxIcon.Error, , "Erro")
            End If
        Else
            MessageBox(sMsg, , System.Windows.Forms.MessageBoxIcon.Error, , "Erro")
        End If
    End Sub

    Public Shared Function MsgBoxRepetir(Pergunta As String, Erro As String) As Boolean

        ' Cancel or closing the dialog gives False; only Retry gives True.
        If MessageBox(Erro & vbNewLine & vbNewLine & Pergunta, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error, , "Erro") = Windows.Forms.DialogResult.Retry Then
            Return True
        End If

        Return False

    End Function

    Public Shared Function MsgBoxPergunta(Texto As String, Optional BotaoPadrao2 As Boolean = False, Optional Titulo As String = "", Optional Icone As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Question, Optional UsarOkCancel As Boolean = False) As Boolean

        If Titulo = "" Then Titulo = "Pergunta"
        Dim Padrao As MessageBoxDefaultButton = If(BotaoPadrao2, MessageBoxDefaultButton.Button2, MessageBoxDefaultButton.Button1)

        If UsarOkCancel Then
            ' True only for OK or Yes; closing the dialog counts as the negative answer.
            Return MessageBox(Texto, MessageBoxButtons.OKCancel, Icone, Padrao, Titulo) = Windows.Forms.DialogResult.OK
        Else
            Return MessageBox(Texto, MessageBoxButtons.YesNo, Icone, Padrao, Titulo) = Windows.Forms.DialogResult.Yes
        End If
    End Function

    Public Shared Function MsgBoxSelecao(Prompt As String, Optional BotaoPadrao2 As Boolean = False, Optional Titulo As String = "") As TriState

        If Titulo = "" Then Titulo = "Pergunta"

        Dim Padrao As MessageBoxDefaultButton = If(BotaoPadrao2, MessageBoxDefaultButton.Button2, MessageBoxDefaultButton.Button1)

        Select Case MessageBox(Prompt, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, Padrao, Titulo)
            Case Windows.Forms.DialogResult.Yes
                Return TriState.True
            Case Windows.Forms.DialogResult.No
                Return TriState.False
            Case Else
                ' Cancel or closing the dialog maps to UseDefault, giving callers a third outcome
                ' besides Yes and No.
                Return TriState.UseDefault
        End Select

    End Function

    Public Shared Sub MsgBoxInfo(Prompt As String, Optional Titulo As String = "")
        If Titulo = "" Then Titulo = "Informação"
        ' Uses MessageBox defaults: an OK button and the Information icon.
        MessageBox(Prompt, , , , Titulo)
    End Sub

    Public Shared Sub MsgBoxAtencao(Prompt As String, Optional Titulo As String = "")
        If Titulo = "" Then Titulo = "Atenção"

        MessageBox(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Warning, , Titulo)
    End Sub

    Private Shared Function MessageBox(Prompt As String, Optional Botoes As MessageBoxButtons = Windows.Forms.MessageBoxButtons.OK, Optional Icone As MessageBoxIcon = Windows.Forms.MessageBoxIcon.Information, Optional Padrao As MessageBoxDefaultButton = Windows.Forms.MessageBoxDefaultButton.Button1, Optional Titulo As String = "") As DialogResult
        ' An empty title is replaced by the icon's default: Error gives "Alerta", Information and
        ' Warning give "Atenção", any other icon "Informações".
        If Titulo.Length = 0 Then
            Select Case Icone
                Case Windows.Forms.MessageBoxIcon.Error
                    Titulo = "Alerta"
                Case Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxIcon.Warning
                    Titulo = "Atenção"
                Case Else
                    Titulo = "Informações"
            End Select
        End If

        Return System.Windows.Forms.MessageBox.Show(Prompt, Titulo, Botoes, Icone, Padrao)
    End Function

End Class
End Namespace
