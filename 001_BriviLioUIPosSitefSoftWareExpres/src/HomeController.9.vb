' Reprocesses POS SiTef result files left in the terminal's POS\EmProcessamento folder, and sets
' up the connection context these routines run under. ReprocessarArquivosPOSSitef reads each
' file's key=value lines into one log object. It then finds the TEF transaction whose number is
' the file name, either marks it denied or updates its receipt, and removes the file through the
' cancelled, confirmed or error routine. ObterConexao tries the local configuration file first and
' falls back to a server lookup by machine name and disk serial; a single server match is written
' back to that file by GerarArquivoDeConfiguracao and GravaLinhaArquivoTexto. Both connection
' paths fill the shared Contexto fields and UsuarioVO, and every error log chooses its folder from
' Contexto.CdPessoaUsuaria.
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports System.IO
Imports System.Text
Imports System.Web.Mvc

Partial Public Class HomeController
    Inherits Controller


    ''' <summary>
    ''' Processes each pending POS file in turn. An error while applying one file is logged and that
    ''' file is routed to the error removal, so the loop continues with the next file.
    ''' </summary>
    Private Sub ReprocessarArquivosPOSSitef()

        Dim ListaTransacaoTEFBO = New List(Of TransacaoTEFBO)
        Dim leitor As StreamReader
        Dim sTexto As String
        Dim NoTransacao As Integer = 0

        Try
            Dim caminho As String

            ' Files are read from the EmProcessamento subfolder under the terminal's configured
            ' TEF path; the removal routines below receive only the base path and the transaction
            ' number.
            caminho = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\EmProcessamento\"

            Dim objDir As New IO.DirectoryInfo(caminho)
            ' GetFiles returns every file in the folder, not only .txt files; a name that is not a
            ' number fails the parse below and goes down the error path.
            Dim objArr() As IO.FileInfo = objDir.GetFiles()

            For Each o As FileInfo In objArr

                ' A new log object is created for each file, so values parsed from one file never
                ' carry over into the next.
                Dim objLogSitefPosBO = LogSitefPosBP.Novo
                leitor = New StreamReader(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\EmProcessamento\" & o.Name)
                sTexto = leitor.ReadToEnd
                ' Lines are split on carriage return only. With CRLF endings each piece after the
                ' first starts with a line feed, which affects neither the key search nor the text
                ' taken after "=".
                Dim sLinhas As String() = sTexto.Split(Microsoft.VisualBasic.Chr(13))

                ' Every value is the text after the first "=". A line with no "=" gives IndexOf
                ' -1, so Substring(0) takes the whole line.
                For i As Integer = 0 To sLinhas.Length - 1

                    With objLogSitefPosBO
                        .CdPessoaUsuaria = BriviLio.Valor.Contexto.CdPessoaUsuaria
                        .NoLogSitefPos = Nothing
                        ' Keys are matched with IndexOf as substrings, so a longer key must be
                        ' tested before any shorter key it contains; only the first matching
                        ' branch of this chain runs.
                        If sLinhas(i).IndexOf("COMP_CUPOM_FISCAL") > -1 Then
                            ' The transaction number is taken only when the value is numeric. For
                            ' example, "COMP_CUPOM_FISCAL=000123" sets it, while an empty value
                            ' leaves it unchanged.
                            If IsNumeric(sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)) Then
                                .NoTransacaoTEF = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        ElseIf (sLinhas(i).IndexOf("EMPRESA") > -1) Then
                            .EMPRESA = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("TIPO_TRN") > -1) Then
                            If sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1) <> String.Empty Then
                                .TIPOTRN = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If

                        ElseIf (sLinhas(i).IndexOf("MOD_TRN") > -1) Then
                            If sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1) <> String.Empty Then
                                .MODTRN = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        ElseIf (sLinhas(i).IndexOf("TERMINAL") > -1) Then
                            .TERMINAL = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("COD_CLIENTE") > -1) Then
                            .CODCLIENTE = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("CODRESP") > -1) Then
                            .CODRESP = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("CODTRANS") > -1) Then
                            .CODTRANS = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("VALOR") > -1) Then
                            If sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1) <> String.Empty Then
                                .VALOR = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        ElseIf (sLinhas(i).IndexOf("REDE_AUT") > -1) Then
                            ' REDE_AUT and BANDEIRA values are converted through
                            ' ObterRedeAutorizadora and ObterBandeira instead of being stored as
                            ' raw text.
                            .REDEAUT = ObterRedeAutorizadora(sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1))
                        ElseIf (sLinhas(i).IndexOf("BANDEIRA") > -1) Then
                            .BANDEIRA = ObterBandeira(sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1))

                        ElseIf (sLinhas(i).IndexOf("NUM_PARC") > -1) Then
                            If Not String.IsNullOrEmpty(sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)) Then
                                .NUMPARC = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        ElseIf (sLinhas(i).IndexOf("TIPO_PARC") > -1) Then
                            .TIPOPARC = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NSU_SITEF_RECARGA") > -1) Then
                            .NSUSITEFRECARGA = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NSU_SITEF") > -1) Then
                            .NSUSITEF = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        End If

                        ' This second chain runs independently of the first, so one line can set
                        ' fields in both. "NSU_SITEF_RECARGA=123" sets NSUSITEFRECARGA and
                        ' NSUHOSTRECARGA to "123", and a COMP_CUPOM_FISCAL line also fills
                        ' COMPCUPOMFISCAL.
                        If (sLinhas(i).IndexOf("NSU_SITEF_RECARGA") > -1) Then
                            .NSUHOSTRECARGA = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NSU_HOST_DIGITADO") > -1) Then
                            .NSUHOSTDIGITADO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NSU_HOST_RECARGA") > -1) Then
                            .NSUHOSTRECARGA = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NSU_HOST") > -1) Then
                            .NSUHOST = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("COD_AUTORIZACAO") > -1) Then
                            .CODAUTORIZACAO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("VLTROCO") > -1) Then
                            If Not String.IsNullOrEmpty(sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)) Then
                                .VLTROCO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        ElseIf (sLinhas(i).IndexOf("COMP_CUPOM_FISCAL") > -1) Then
                            .COMPCUPOMFISCAL = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("COMP_DATA_FISCAL") > -1) Then
                            .COMPDATAFISCAL = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("COMP_HORA_FISCAL") > -1) Then
                            .COMPHORAFISCAL = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("DATAHORA_SITEF") > -1) Then
                            .DATAHORASITEF = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("PAN_CARTAO_MASCARADO") > -1) Then
                            .PANCARTAOMASCARADO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("VENCIMENTO_CARTAO") > -1) Then
                            .VENCIMENTOCARTAO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("NOME_PORTADOR") > -1) Then
                            .NOMEPORTADOR = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("SUB_NOME_FANTASIA") > -1) Then
                            .SUBNOMEFANTASIA = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                        ElseIf (sLinhas(i).IndexOf("REENVIO") > -1) Then
                            If sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1) <> String.Empty Then
                                .REENVIO = sLinhas(i).Substring(sLinhas(i).IndexOf("=") + 1)
                            End If
                        End If

                    End With
                Next
                Try
                    NoTransacao = 0
                    ' The transaction number is the file name without ".txt": "4512.txt" gives
                    ' 4512. A non-numeric name throws here, leaving NoTransacao at 0 for the error
                    ' removal.
                    NoTransacao = Integer.Parse(o.Name.Replace(".txt", ""))
                    Dim TransacaoTEFBO = TransacaoTEFBP.Obter(BriviLio.Valor.Contexto.CdPessoaUsuaria, NoTransacao)

                    If Not TransacaoTEFBO Is Nothing Then
                        ' Only transactions still in the IniciadaTefHouse or Pendente state are
                        ' changed; for those in any other state the file is still removed below.
                        If TransacaoTEFBO.NoAndamentoTransacaoTEF = Enumerador.AndamentoTransacaoTEF.IniciadaTefHouse OrElse TransacaoTEFBO.NoAndamentoTransacaoTEF = Enumerador.AndamentoTransacaoTEF.Pendente Then
                            ' An NSU host of "000000" is treated as a denial. The transaction is
                            ' recorded as Negada with 0 and the current time, and the receipt
                            ' update is skipped.
                            If objLogSitefPosBO.NSUHOST = "000000" Then
                                Me.IncluirOuAlterarTransacaoTEF(BriviLio.Valor.Contexto.CdPessoaUsuaria,
                                                                TransacaoTEFBO.NoTransacaoTEF,
                                                                Enumerador.AndamentoTransacaoTEF.Negada,
                                                                0,
                                                                Now,
                                                                Nothing,
                                                                Nothing,
                                                                Nothing, False)
                             Else
                                CaixaBP.AlterarRecebimentoPOSComBaseNoArquivo(TransacaoTEFBO, objLogSitefPosBO)
                            End If

                        End If
                    End If
                    leitor.Close()
                    leitor.Dispose()
                    ' The removal route depends only on NSUHOST, whether or not a transaction was
                    ' found. If no NSU_HOST line was read, Nothing compares as an empty string in
                    ' VB, so the file goes to the confirmed route.
                    If objLogSitefPosBO.NSUHOST = "000000" Then
                        RemoverArquivoDeTransacaoCancelada(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, NoTransacao)
                    Else
                        RemoverArquivoDeTransacaoConfirmada(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, NoTransacao)
                    End If

                Catch ex As Exception


                    ' Logs go to the terminal's TEF folder only when a user is known and the
                    ' terminal parameters are loaded; otherwise they go to the common files
                    ' folder.
                    If (Not Contexto.CdPessoaUsuaria = 0) AndAlso (Not _ParametroTerminalTEFBO Is Nothing) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    End If

                    leitor.Close()
                    ' The failing file is removed as an error under NoTransacao. After a name
                    ' parse failure that number is 0.
                    RemoverArquivoDeTransacaoComErro(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, NoTransacao)

                End Try

            Next
        Catch ex As Exception
            ' Reached when listing the folder or parsing a file outside the inner Try fails; this
            ' stops processing of all the remaining files.
            If leitor IsNot Nothing Then leitor.Close()
            If (Not Contexto.CdPessoaUsuaria = 0) AndAlso (Not _ParametroTerminalTEFBO Is Nothing) Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else
                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Throws a plain Exception carrying the inconsistency text of the first entry whose attribute
    ''' is one of the eight names listed. Entries with other names are skipped, and if none match
    ''' the method returns normally.
    ''' </summary>
    Private Sub MostrarErrosObjeto(ByVal ErroValidacao As ErroValidacaoException)
        For NoRec = 0 To ErroValidacao.ListaExceptionVO.Count - 1
            Dim ExceptionValidacaoVO = ErroValidacao.ListaExceptionVO(NoRec)
            If ExceptionValidacaoVO.NmAtributo = "CdPessoaUsuaria" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "NoRecebimento" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "VlRecebimento" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "CdTipoRecebimento" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "DtRecebimento" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "NmIdDocumentoRec" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "TpOperacao" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            ElseIf ExceptionValidacaoVO.NmAtributo = "CdCaixa" Then
                Throw New Exception(ExceptionValidacaoVO.DsInconsistencia)
            End If
        Next
    End Sub

    Private Sub ObterConexao()
        Try

            ' The configuration file is tried first; the server lookup runs only when no
            ' connection was read from it. A support message with the disk serial and machine name
            ' is logged only if both fail.
            If Not ObterConexaoArquivoDeConexao() Then
                If Not ObterConexaoServidorBrivilio() Then

                    If (Not Contexto.CdPessoaUsuaria = 0) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", "Entre em contato com suporte técnico e informe o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,Computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef'", Nothing, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", "Entre em contato com suporte técnico e informe o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,Computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef'", Nothing, Contexto.IdClienteBD)
                    End If
                End If
            End If

        Catch ex As ExecuteSqlException

            ' After a SQL execution error the configuration file is tried once more; a failure is
            ' logged unless the exception's HResult equals -2146232060.
            If Not ObterConexaoArquivoDeConexao() Then
                If ex.HResult <> -2146232060 Then
                    If (Not Contexto.CdPessoaUsuaria = 0) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", "Entre em contato com suporte técnico é informa o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,Computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef'", Nothing, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", "Entre em contato com suporte técnico é informa o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,Computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef'", Nothing, Contexto.IdClienteBD)
                    End If
                End If
            End If


        Catch ex As Exception
            ' This exact missing-file message sends control to the server lookup, and its Boolean
            ' result is ignored here.
            If ex.Message = "Não encontrado arquivo de configuração:C:\Program Files (x86)\BriviLio\ValorPosSitef.Config" Then
                ObterConexaoServidorBrivilio()
            ElseIf ex.Message.IndexOf("Timeout expirado. O timeout esgotou antes da conclusão da operação ou o servidor Nao está respondendo.") <> -1 Then
                If ex.HResult <> -2146232060 Then
                    If (Not Contexto.CdPessoaUsuaria = 0) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    End If
                    Throw ex
                End If
            Else
                If ex.HResult <> -2146232060 Then
                    If (Not Contexto.CdPessoaUsuaria = 0) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    End If
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the server holds exactly one connection for this machine name and
    ''' disk serial. Any other count, or a SQL error, gives False.
    ''' </summary>
    Private Function ObterConexaoServidorBrivilio() As Boolean

        Try
            Dim ConexaoBP As New BriviLio.Valor.Controlador.ConexaoBP(UsuarioVO)
            Dim ConexaoLista As New List(Of BriviLio.Valor.Controlador.ConexaoBO)

            ' The numeric arguments and empty strings are passed to ConsultarConexao as they
            ' stand; the filter uses this computer's name and the serial of drive C.
            ConexaoLista = ConexaoBP.ConsultarConexao(0, 0, 16, 0, My.Computer.Name, BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C"), "", "")

            ' A single match fills Contexto and UsuarioVO with the system user constants. Unlike
            ' the file path, NoModuloSistema is not set here.
            If ConexaoLista.Count = 1 Then
                Contexto.IdConexao = ConexaoLista(0).IdConexao
                Contexto.CdPessoaUsuaria = ConexaoLista(0).CdPessoaUsuaria
                Contexto.IdClienteBD = ConexaoLista(0).IdClienteBD
                Contexto.NoTipoBD = ConexaoLista(0).NoTipoBD
                Contexto.NmFantasiaCliente = ConexaoLista(0).NmFantasiaClienteBD
                Contexto.NmUsuario = Comum.Constante.USUARIOSISTEMA
                Contexto.DsCriptoSenha = Comum.Constante.SENHAUSUARIOSISTEMA
                UsuarioVO.NmUsuario = Comum.Constante.USUARIOSISTEMA
                UsuarioVO.DsSenha = Comum.Constante.SENHAUSUARIOSISTEMA


                ' The matched connection is saved locally so the next ObterConexao can succeed
                ' from the file without querying the server.
                GerarArquivoDeConfiguracao(ConexaoLista(0))

                Return True
            ElseIf ConexaoLista.Count >= 2 Then
                If (Not Contexto.CdPessoaUsuaria = 0) Then
                    LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", "Entre em contato com suporte técnico é informa o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef' esta com mais de uma configuração", Nothing, Contexto.IdClienteBD)
                Else

                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", "Entre em contato com suporte técnico é informa o número :" & BriviLio.Valor.Comum.Computador.ObterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPosSitef' esta com mais de uma configuração", Nothing, Contexto.IdClienteBD)
                End If


                Return False
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException

            If (Not Contexto.CdPessoaUsuaria = 0) Then
                LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
            Else

                LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
            End If
            Return False
        Catch ex As Exception
            ' Non-SQL errors are logged and rethrown unless their HResult equals -2146232060. In
            ' that case execution falls through to the final Return False.
            If ex.HResult <> -2146232060 Then
                If (Not Contexto.CdPessoaUsuaria = 0) Then
                    LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                Else

                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                End If
                Throw ex
            End If

        End Try


        Return False

    End Function

    ''' <summary>
    ''' Returns True when the first connection read from the "ValorPosSitef" configuration is not
    ''' Nothing. A handled exception leaves the function without a Return, so VB yields the default
    ''' False.
    ''' </summary>
    Private Function ObterConexaoArquivoDeConexao() As Boolean

        Try
            Dim Conexao As BriviLio.Valor.Comum.ConexaoVO = LerArquivoConf.ObterConexao("ValorPosSitef")(0)
            If Not Conexao Is Nothing Then

                Contexto.IdConexao = Conexao.IdConexao
                Contexto.CdPessoaUsuaria = Conexao.CdPessoaUsuaria
                Contexto.IdClienteBD = Conexao.IdClienteBD
                Contexto.NoTipoBD = Conexao.NoTipoBD
                Contexto.NmFantasiaCliente = Conexao.NmFantasiaClienteBD
                Contexto.NmUsuario = Comum.Constante.USUARIOSISTEMA
                Contexto.DsCriptoSenha = Comum.Constante.SENHAUSUARIOSISTEMA
                ' Only this path copies the module id into Contexto.NoModuloSistema.
                Contexto.NoModuloSistema = Conexao.IdModuloSistema
                UsuarioVO.NmUsuario = Comum.Constante.USUARIOSISTEMA
                UsuarioVO.DsSenha = Comum.Constante.SENHAUSUARIOSISTEMA

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' A missing configuration file is logged but not rethrown, so ObterConexao goes on to
            ' the server lookup.
            If ex.Message.IndexOf("Nao encontrado arquivo de configuracao:" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorPosSitef.Config") <> -1 Then
                If (Not Contexto.CdPessoaUsuaria = 0) Then
                    LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", "Nao encontrado arquivo de configuracao:" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorPosSitef.Config", Nothing, Contexto.IdClienteBD)
                Else

                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\", "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                End If
            Else
                ' Other errors are rethrown unless their HResult equals -2146232060, and a rethrow
                ' here lands in one of ObterConexao's handlers.
                If ex.HResult <> -2146232060 Then
                    If (Not Contexto.CdPessoaUsuaria = 0) Then
                        LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    Else

                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\", "LogErroDoPOSTEF", ex.Message, ex, Contexto.IdClienteBD)
                    End If
                    Throw ex
                End If

            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes nothing if the common files folder does not exist. Otherwise it replaces
    ''' ValorPosSitef.Config with the encrypted description of the connection.
    ''' </summary>
    Private Sub GerarArquivoDeConfiguracao(ByVal Conexao As BriviLio.Valor.Controlador.ConexaoBO)
        Dim linha As StringBuilder = New StringBuilder
        Dim DsCaminhoArquivo As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorPosSitef.Config"
        If Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS) Then
            Exit Sub
        End If

        ' Fields are written as one line of name=value pairs separated by "|". For example,
        ' IdConexao 5 and CdPessoaUsuaria 7 produce
        ' "IdConexao=5|IdServicoWeb=…|CdPessoaUsuaria=7|…".
        linha.Append("IdConexao=").Append(Conexao.IdConexao)
        linha.Append("|IdServicoWeb" & "=").Append(Conexao.IdServicoWeb)
        linha.Append("|CdPessoaUsuaria=").Append(Conexao.CdPessoaUsuaria)
        linha.Append("|IdClienteBD=").Append(Conexao.IdClienteBD)
        linha.Append("|IdClienteServicoWeb" & "=").Append(Conexao.IdClienteServicoWeb)
        linha.Append("|NoTipoBD=").Append(Conexao.NoTipoBD)
        linha.Append("|IdDispositivo" & "=").Append(Conexao.IdDispositivo)
        linha.Append("|NmDispositivo=").Append(Conexao.NmDispositivo)
        linha.Append("|DsSerie=").Append(Conexao.DsSerie)
        linha.Append("|DsCPF=").Append(Conexao.DsCPF)
        linha.Append("|IdModuloSistema=").Append(Conexao.IdModuloSistema)
        linha.Append("|CdAutomacaoBomba=").Append(Conexao.CdAutomacaoBomba)
        linha.Append("|CdMedidorDeTanque=").Append(Conexao.CdMedidorDeTanque)
        linha.Append("|NmFantasiaClienteBD=").Append(Conexao.NmFantasiaClienteBD)
        linha.Append("|ClienteBDNoInterface=").Append(Conexao.ClienteBDNoInterface)
        linha.Append("|DsConexao" & "=").Append(Conexao.DsConexao)
        linha.Append("|ClienteServicoWebNoInterface" & "=").Append(Conexao.ClienteServicoWebNoInterface)
        linha.Append("|NmServicoWeb" & "=").Append(Conexao.NmServicoWeb)
        linha.Append("|DsUrlServicoWeb" & "=").Append(Conexao.DsUrlServicoWeb)
        linha.Append("|ClienteBDNmApelido=").Append(Conexao.ClienteBDNmApelido)
        linha.Append("|ClienteServicoWebNmApelido" & "=").Append(Conexao.ClienteServicoWebNmApelido)
        linha.AppendLine()

        ' The whole line, including its trailing newline, is encrypted as one string before it is
        ' written.
        Dim ConfiguracaoCriptografado = Comum.Seguranca.Cripto.Criptografar(linha.ToString, "CHAVE_CRIPTOGRAFIA")
        GravaLinhaArquivoTexto(DsCaminhoArquivo, ConfiguracaoCriptografado.ToString)

    End Sub

    ''' <summary>
    ''' NonAction keeps MVC from routing requests to this public method as a controller action.
    ''' </summary>
    <NonAction>
    Public Sub GravaLinhaArquivoTexto(DsCaminhoArquivo As String, ArquivoTXT As String)

        ' The old file is deleted first because FileMode.OpenOrCreate does not truncate; a shorter
        ' new text would otherwise leave the tail of the previous contents behind.
        DeletarArquivoDeconfiguracao(DsCaminhoArquivo)

        Dim fs As New FileStream(DsCaminhoArquivo, FileMode.OpenOrCreate)
        Dim Writer As New StreamWriter(fs)
        ' WriteLine appends another newline after the text, which already ends with the one added
        ' before encryption.
        Writer.WriteLine(ArquivoTXT)
        Writer.Flush()
        Writer.Dispose()
        Writer.Close()

    End Sub
End Class
