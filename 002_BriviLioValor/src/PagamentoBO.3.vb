' Loads, validates and writes one payment record through the data-access object returned by
' FabricaDeDados.FabricarPagamentoDAL, always passing the object's BDados context. _consultar
' copies one database row into the properties. _salvar picks _incluir or _alterar from
' NoEdicaoObjeto, or from whether the key pair already exists. Both paths run _validar first.
' _alterar writes only when a freshly reloaded copy differs from this object. _validar gathers
' every failed rule into one list and throws a single ErroValidacaoException. The last two methods
' delete linked cash records through other business objects.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Util
Imports BriviLio.Valor.Comum

Partial Public Class PagamentoBO

   Private _idConexaoCarregada As Int32

   ''' <summary>
   ''' Requires both CdPagamento and CdPessoaUsuaria, because the data-access query is keyed on the
   ''' pair. The reader is always closed in Finally, even when a column read throws.
   ''' </summary>
   Friend Sub _consultar()
       ' Comparing an Int32 to Nothing compares it to 0, so a key of 0 counts as not informed.
       If Me.CdPagamento = Nothing OrElse Me.CdPessoaUsuaria = Nothing Then
           Throw New Exception("Erro na consulta da Pagamento, não foi informado o código para pesquisa")
       End If

       Dim dal As IPagamentoDAL = FabricaDeDados.FabricarPagamentoDAL()
       Dim dr As DbDataReader = Nothing
       Try
           dr = dal._consultar(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
           ' Only the first row is read. If no row matches, every property keeps its previous
           ' value, and the change flag is still cleared below.
           If dr.Read Then
               ' Every column follows the same rule: DBNull becomes the type's default (0, False,
               ' Date.MinValue, or String.Empty for text properties). Each assignment goes through
               ' the property setter, which can raise _icFoiAtualizado.
               If dr("Cd_Pagamento") IsNot DBNull.Value Then
                   Me.CdPagamento = dr("Cd_Pagamento")
               Else
                   Me.CdPagamento = Nothing
               End If
               If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                   Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
               Else
                   Me.CdPessoaUsuaria = Nothing
               End If
               If dr("Dt_Pagamento") IsNot DBNull.Value Then
                   Me.DtPagamento = dr("Dt_Pagamento")
               Else
                   Me.DtPagamento = Nothing
               End If
               If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                   Me.IcSincronizado = dr("Ic_Sincronizado")
               Else
                   Me.IcSincronizado = Nothing
               End If
               If dr("No_PagamentoDe") IsNot DBNull.Value Then
                   Me.NoPagamentoDe = dr("No_PagamentoDe")
               Else
                   Me.NoPagamentoDe = Nothing
               End If
               If dr("No_PagamentoPor") IsNot DBNull.Value Then
                   Me.NoPagamentoPor = dr("No_PagamentoPor")
               Else
                   Me.NoPagamentoPor = Nothing
               End If
               If dr("Vl_MoraOuMulta") IsNot DBNull.Value Then
                   Me.VlMoraOuMulta = dr("Vl_MoraOuMulta")
               Else
                   Me.VlMoraOuMulta = Nothing
               End If
               If dr("Vl_Pagamento") IsNot DBNull.Value Then
                   Me.VlPagamento = dr("Vl_Pagamento")
               Else
                   Me.VlPagamento = Nothing
               End If
               If dr("Vl_Principal") IsNot DBNull.Value Then
                   Me.VlPrincipal = dr("Vl_Principal")
               Else
                   Me.VlPrincipal = Nothing
               End If
               If dr("Ds_PagamentoPor") IsNot DBNull.Value Then
                   Me.DsPagamentoPor = dr("Ds_PagamentoPor")
               Else
                   Me.DsPagamentoPor = String.Empty
               End If
               If dr("Ds_PagamentoDe") IsNot DBNull.Value Then
                   Me.DsPagamentoDe = dr("Ds_PagamentoDe")
               Else
                   Me.DsPagamentoDe = String.Empty
               End If
               If dr("Cd_Pessoa") IsNot DBNull.Value Then
                   Me.CdPessoa = dr("Cd_Pessoa")
               Else
                   Me.CdPessoa = Nothing
               End If
               If dr("Nm_Pessoa") IsNot DBNull.Value Then
                   Me.NmPessoa = dr("Nm_Pessoa")
               Else
                   Me.NmPessoa = String.Empty
               End If
               If dr("Cd_FolhaDePagamento") IsNot DBNull.Value Then
                   Me.CdFolhaDePagamento = dr("Cd_FolhaDePagamento")
               Else
                   Me.CdFolhaDePagamento = Nothing
               End If
               If dr("No_ContasAPagar") IsNot DBNull.Value Then
                   Me.NoContasAPagar = dr("No_ContasAPagar")
               Else
                   Me.NoContasAPagar = Nothing
               End If
               If dr("Cd_Banco") IsNot DBNull.Value Then
                   Me.CdBanco = dr("Cd_Banco")
               Else
                   Me.CdBanco = Nothing
               End If
               If dr("Cd_Agencia") IsNot DBNull.Value Then
                   Me.CdAgencia = dr("Cd_Agencia")
               Else
                   Me.CdAgencia = Nothing
               End If
               ' An empty string is treated like DBNull here, so a blank check digit leaves
               ' DvAgencia at 0 instead of being converted.
               If (dr("Dv_Agencia") IsNot DBNull.Value) AndAlso (Not dr("Dv_Agencia") = String.Empty) Then
                   Me.DvAgencia = dr("Dv_Agencia")
               Else
                   Me.DvAgencia = Nothing
               End If
               If dr("Cd_Conta") IsNot DBNull.Value Then
                   Me.CdConta = dr("Cd_Conta")
               Else
                   Me.CdConta = Nothing
               End If
               If (dr("Dv_Conta") IsNot DBNull.Value) AndAlso (Not dr("Dv_Conta") = String.Empty) Then
                   Me.DvConta = dr("Dv_Conta")
               Else
                   Me.DvConta = Nothing
               End If
               If dr("FuncionarioCd_Banco") IsNot DBNull.Value Then
                   Me.FuncionarioCdBanco = dr("FuncionarioCd_Banco")
               Else
                   Me.FuncionarioCdBanco = Nothing
               End If
               If dr("FuncionarioCd_Agencia") IsNot DBNull.Value Then
                   Me.FuncionarioCdAgencia = dr("FuncionarioCd_Agencia")
               Else
                   Me.FuncionarioCdAgencia = String.Empty
               End If
               If dr("FuncionarioDv_Agencia") IsNot DBNull.Value Then
                   Me.FuncionarioDvAgencia = dr("FuncionarioDv_Agencia")
               Else
                   Me.FuncionarioDvAgencia = Nothing
               End If
               If dr("FuncionarioCd_Conta") IsNot DBNull.Value Then
                   Me.FuncionarioCdConta = dr("FuncionarioCd_Conta")
               Else
                   Me.FuncionarioCdConta = String.Empty
               End If
               If dr("FuncionarioDv_Conta") IsNot DBNull.Value Then
                   Me.FuncionarioDvConta = dr("FuncionarioDv_Conta")
               Else
                   Me.FuncionarioDvConta = Nothing
               End If
               If dr("Ds_ConvenioNoBanco") IsNot DBNull.Value Then
                   Me.DsConvenioNoBanco = dr("Ds_ConvenioNoBanco")
               Else
                   Me.DsConvenioNoBanco = String.Empty
               End If
               ' The checksum loaded here is the value _validar later compares against the
               ' database's current checksum when altering; a NULL column becomes 0.
               If dr("No_CheckSum") IsNot DBNull.Value Then
                   Me.NoCheckSum = dr("No_CheckSum")
               Else
                   Me.NoCheckSum = 0
               End If
           End If
           ' The setters above raise the change flag while loading, so it is reset to make a
           ' freshly loaded object report no pending changes.
           Me._icFoiAtualizado = False
       Catch ex As Exception
           Throw ex
       Finally
           If dr IsNot Nothing Then
               dr.Close()
           End If
       End Try

   End Sub

   ''' <summary>
   ''' Incluir and Alterar go straight to their method. Any other mode asks the database whether the
   ''' key pair exists. In that branch NoEdicaoObjeto is not Alterar, so _validar skips the checksum
   ''' check. With Excluir the linked-bank-entry count is still checked.
   ''' </summary>
   Friend Sub _salvar()
       Try
           Select Case Me.NoEdicaoObjeto
               Case Enumerador.TipoEdicao.Incluir
                   Me._incluir()
               Case Enumerador.TipoEdicao.Alterar
                   Me._alterar()
               Case Else
                   Dim dal As IPagamentoDAL = FabricaDeDados.FabricarPagamentoDAL()
                   If dal._existe(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria) Then
                       Me._alterar()
                   Else
                       Me._incluir()
                   End If
           End Select
       Catch ex As Exception
           Throw ex
       End Try

   End Sub

   ''' <summary>
   ''' Returns the key of the inserted record, which the DAL may have generated.
   ''' </summary>
   Friend Function _incluir() As Int32
       Try
           ''validadores 
           Dim dal As IPagamentoDAL = FabricaDeDados.FabricarPagamentoDAL()
           ' The identifier is fetched before _validar on purpose; otherwise a new record with
           ' CdPagamento 0 would fail the required-CdPagamento rule.
           If Me.CdPagamento = Nothing Then Me.CdPagamento = _consultarIdentificadorPagamento(dal)
           Me._validar()
           dal._incluir(Me.BDados, Me)
       Catch ex As Exception
           Throw ex
       End Try

       Return Me.CdPagamento

   End Function

   ''' <summary>
   ''' Validation runs before the change check, so a stale checksum throws even when nothing
   ''' differs. When the database copy matches, Exit Function returns the Int32 default 0 instead of
   ''' CdPagamento, so callers can tell that no write happened.
   ''' </summary>
   Friend Function _alterar() As Int32
       Dim dal As IPagamentoDAL
       Try
           Me._validar()
           dal = FabricaDeDados.FabricarPagamentoDAL()
           If Me._registroFoiAlterado() Then
               dal._alterar(Me.BDados, Me)
           Else
               Exit Function
           End If
       Catch ex As Exception
           Throw ex
       End Try
       Return Me.CdPagamento
   End Function

   ''' <summary>
   ''' Deletes by the same key pair used by _consultar; no validation runs on this path.
   ''' </summary>
   Friend Sub _excluir()
       Try
           Dim dal As IPagamentoDAL
           dal = FabricaDeDados.FabricarPagamentoDAL()
           dal._excluir(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
           If Me.CdPagamento > 0 Then
           End If
           If Me.NoLancamentoCaixaGeral > 0 Then
           End If
       Catch ex As Exception
           Throw ex
       End Try
   End Sub

   ''' <summary>
   ''' Costs one extra query. The clone carries only the keys and nine compared fields, and
   ''' _consultar overwrites them with current database values. If no row exists the clone keeps
   ''' this object's values, so the result is False and _alterar writes nothing. If a key is 0,
   ''' _consultar throws.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean
       Dim PagamentoBOA As PagamentoBO = Me._clonarObjeto()
       'carrega valores mais novos..
       PagamentoBOA._consultar()
       Return Not Me._objetoEIgual(PagamentoBOA)
   End Function

   ''' <summary>
   ''' Copies exactly the nine fields that _objetoEIgual compares. The clone shares this object's
   ''' BDados, so its reload uses the same connection context.
   ''' </summary>
   Friend Function _clonarObjeto() As PagamentoBO
       Dim PagamentoBO As New PagamentoBO(Me.BDados)
       With PagamentoBO
           .CdPagamento = Me.CdPagamento
           .CdPessoaUsuaria = Me.CdPessoaUsuaria
           .DtPagamento = Me.DtPagamento
           .IcSincronizado = Me.IcSincronizado
           .NoPagamentoDe = Me.NoPagamentoDe
           .NoPagamentoPor = Me.NoPagamentoPor
           .VlMoraOuMulta = Me.VlMoraOuMulta
           .VlPagamento = Me.VlPagamento
           .VlPrincipal = Me.VlPrincipal
       End With
       Return PagamentoBO
   End Function

   ''' <summary>
   ''' Only nine fields are compared. A change limited to other properties, for example CdBanco from
   ''' 1 to 2 or DsPagamentoDe, returns True, so _alterar skips the write.
   ''' </summary>
   Friend Function _objetoEIgual(ByVal PagamentoBO As PagamentoBO) As Boolean
       With PagamentoBO
           If Not (.CdPagamento = Me.CdPagamento) Then
               Return False
           ElseIf Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
               Return False
           ElseIf Not (.DtPagamento = Me.DtPagamento) Then
               Return False
           ElseIf Not (.IcSincronizado = Me.IcSincronizado) Then
               Return False
           ElseIf Not (.NoPagamentoDe = Me.NoPagamentoDe) Then
               Return False
           ElseIf Not (.NoPagamentoPor = Me.NoPagamentoPor) Then
               Return False
           ElseIf Not (.VlMoraOuMulta = Me.VlMoraOuMulta) Then
               Return False
           ElseIf Not (.VlPagamento = Me.VlPagamento) Then
               Return False
           ElseIf Not (.VlPrincipal = Me.VlPrincipal) Then
               Return False
           End If
       End With
       Return True
   End Function

   ''' <summary>
   ''' Asks the DAL for a new payment identifier on this object's BDados.
   ''' </summary>
   Private Function _consultarIdentificadorPagamento(ByRef dal As IPagamentoDAL) As Int32
       Return (dal._consultarIdentificador(Me.BDados))
   End Function

   ''' <summary>
   ''' All rules are evaluated before throwing, so the caller gets every failing field at once
   ''' rather than only the first.
   ''' </summary>
   Private Sub _validar()
       Dim dal As IPagamentoDAL = FabricaDeDados.FabricarPagamentoDAL()
       Dim lista As New List(Of ExceptionValidacaoVO)
       Dim icTemErro As Boolean = False
       '########################################################
       'não validar pois foi feito via sincronização
       If Me.IcSincronizando Then Exit Sub
       '########################################################
       If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
           'se esta alterando verifica se o checkSum esta ok
           Dim intCheckSumAtual As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
           ' Optimistic concurrency check. If the object was loaded with NoCheckSum 5 and the
           ' database now reports 6, the update is refused until the record is read again.
           If intCheckSumAtual <> Me.NoCheckSum Then
               lista.Add(New ExceptionValidacaoVO("CdPagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
               icTemErro = True
           End If
       End If
       ' Required-field rules rely on defaults: 0 for Int32 and Decimal, Date.MinValue for
       ' DtPagamento. A VlPagamento or VlPrincipal of exactly 0 is rejected, while VlMoraOuMulta
       ' may be 0.
       If Me.CdPessoaUsuaria = Nothing Then
           lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no Pagamento"))
           icTemErro = True
       End If
       If Me.CdPagamento = Nothing Then
           lista.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório CdPagamento no Pagamento"))
           icTemErro = True
       End If
       If Me.NoPagamentoDe = Nothing Then
           lista.Add(New ExceptionValidacaoVO("NoPagamentoDe", "Não foi informado se esse pagamento é referente a uma conta ou despesa"))
           icTemErro = True
       End If
       If Me.DtPagamento = Nothing Then
           lista.Add(New ExceptionValidacaoVO("DtPagamento", " É obrigatório informar a data do pagamento"))
           icTemErro = True
       End If
       If Me.VlPagamento = Nothing Then
           lista.Add(New ExceptionValidacaoVO("VlPagamento", " É obrigatório informar o valor do pagamento"))
           icTemErro = True
       End If
       If Me.VlPrincipal = Nothing Then
           lista.Add(New ExceptionValidacaoVO("VlPrincipal", "É obrigatório informar o valor principal"))
           icTemErro = True
       End If


       ' _excluir never calls _validar. This Excluir branch is reached only when _salvar runs in
       ' Excluir mode and falls through to _alterar or _incluir.
       If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar OrElse Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Excluir Then
           'Não é possível alterar esse pagamento, pois mais de um pagamento está vinculado a ele em um único lançamento bancário
           If dal._obterQuantidadePagamentoMesmoLancamentoBancario(Me.BDados, Me.CdPessoaUsuaria, Me.CdPagamento) > 1 Then
               lista.Add(New ExceptionValidacaoVO("CdPagamento", "Esse pagamento foi somado ao pagamento de outra(s) conta(s) em um mesmo lançamento bancário, consequentemente não é permitido alterá-lo"))
               icTemErro = True
           End If
       End If

       ' The message includes CdPagamento, and the collected list travels with the exception as
       ' its validation detail.
       If icTemErro Then
           Throw New ErroValidacaoException(String.Format("Erro na validação da Pagamento {0}", Me.CdPagamento.ToString()), Nothing, lista)
       End If
   End Sub

   ''' <summary>
   ''' Exclui o pagamento por caixa do Pagamento da Conta.
   ''' </summary>
   Friend Sub _excluirPagamentoPorCaixa()
       ' Needs NoLancamentoCaixaGeral, which _consultar in this class does not load, so the caller
       ' must set it first. The child object is loaded before _excluir so it works with its stored
       ' state.
       Dim pagamentoPorCaixaBO As New PagamentoPorCaixaBO(Me.BDados)
       With pagamentoPorCaixaBO
           .CdPessoaUsuaria = Me.CdPessoaUsuaria
           .CdPagamento = Me.CdPagamento
           .DtLancamento = Me.DtPagamento
           .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
           ._consultar()
           ._excluir()
       End With
   End Sub

   ''' <summary>
   ''' Exclui o lançamento na tabela Base.Lan_CaixaGeral.
   ''' </summary>
   Friend Sub _excluirLanCaixaGeral()
       ' Identified only by user and cash-ledger number, so NoLancamentoCaixaGeral must already be
       ' set, as above.
       Dim lanCaixaGeralBO As New LanCaixaGeralBO(Me.BDados)
       With lanCaixaGeralBO
           .CdPessoaUsuaria = Me.CdPessoaUsuaria
           .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
           ._consultar()
           ._excluir()
       End With
   End Sub
End Class
