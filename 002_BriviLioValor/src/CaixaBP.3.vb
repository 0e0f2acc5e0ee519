' Returns the cash-register records that match a set of optional filters, as a list of CaixaBO
' objects. The function first checks that the user may consult, then gets a data-access object
' from FabricaDeDados and asks it for a reader over the matching rows. It copies each row field by
' field into a new CaixaBO that shares this object's BDados, and adds it to the list. The reader
' is closed in the Finally block whether the mapping succeeds or fails, so the caller only ever
' receives the finished list or an exception.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class CaixaBP

   ''' <summary>
   ''' Each filter has a default (0, Nothing, empty string, or -1 for IcUniaoDeCaixa), and every
   ''' argument is forwarded unchanged to DAL._consultar. This method adds no filtering of its own.
   ''' If the query yields no rows, the result is an empty list rather than Nothing.
   ''' </summary>
   Friend Function _consultar(Optional CdCaixa As Int32 = 0,
                              Optional CdFuncionario As Int32 = 0,
                              Optional CdPessoaUsuaria As Int32 = 0,
                              Optional CdSituacao As Byte = 0,
                              Optional DtAbertura As Date = Nothing,
                              Optional DtAberturaInicial As Date = Nothing,
                              Optional DtAberturaFinal As Date = Nothing,
                              Optional DtFechamentoInicial As Date = Nothing,
                              Optional DtFechamentoFinal As Date = Nothing,
                              Optional NmFuncionario As String = "",
                              Optional NoSequencial As Byte = 0,
                              Optional DsSituacao As String = "",
                              Optional IcUniaoDeCaixa As Integer = -1) As List(Of CaixaBO)
      ' A new data-access object is built from the factory on every call, so no data-access state
      ' carries over between consultations.
      Dim DAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
      ' This starts as Nothing so the Finally block can tell whether a reader was ever obtained.
      ' For example, a failed permission check throws before any reader exists.
      Dim drSelecao As DbDataReader = Nothing
      ' The list is created outside the Try, so a successful call always returns a non-null list,
      ' even when no row is read.
      Dim listaBO As New List(Of CaixaBO)

      Try
         ' The permission check runs before any database access. A refused user gets
         ' ErroGenericoException, which the Catch below passes straight on to the caller.
         If Not Me._acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' The thirteen filters are passed by position, so their order here must match the
         ' parameter order of DAL._consultar. Swapping two arguments of the same type, such as the
         ' date ranges, would compile but filter on the wrong column.
         drSelecao = DAL._consultar(Me.BDados, CdCaixa, CdFuncionario, CdPessoaUsuaria, CdSituacao, DtAbertura, DtAberturaInicial, DtAberturaFinal, DtFechamentoInicial, DtFechamentoFinal, NmFuncionario, NoSequencial, DsSituacao, IcUniaoDeCaixa)
         ' Each Read advances to the next row and returns False after the last one, which ends the
         ' loop. An empty result skips the body entirely.
         Do While drSelecao.Read()
            ' Every mapped object is constructed with this object's BDados, so the returned items
            ' work against the same database handle as the object that consulted them.
            Dim BO As New CaixaBO(Me.BDados)
            With BO
               ' Each line follows the same rule. A DBNull column becomes the property's neutral
               ' value (0, Nothing, String.Empty or False), and any other value is converted to
               ' the property's type. Every named column must exist in the result set, or the read
               ' fails for the whole call.
               If drSelecao.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = 0 Else .CdCaixa = CType(drSelecao.Item("Cd_Caixa"), Int32)
               If drSelecao.Item("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = 0 Else .CdFuncionario = CType(drSelecao.Item("Cd_Funcionario"), Int32)
               If drSelecao.Item("Cd_FuncionarioControladorEstoquePv") Is DBNull.Value Then .CdFuncionarioControladorEstoquePv = 0 Else .CdFuncionarioControladorEstoquePv = CType(drSelecao.Item("Cd_FuncionarioControladorEstoquePv"), Int32)
               If drSelecao.Item("Cd_FuncionarioEstoquePvAnterior") Is DBNull.Value Then .CdFuncionarioEstoquePvAnterior = 0 Else .CdFuncionarioEstoquePvAnterior = CType(drSelecao.Item("Cd_FuncionarioEstoquePvAnterior"), Int32)
               If drSelecao.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = 0 Else .CdPessoaUsuaria = CType(drSelecao.Item("Cd_PessoaUsuaria"), Int32)
               ' Byte conversions fail with an overflow if the stored number is outside 0 to 255.
               ' For example, a stored 300 would abort the whole consultation, not just this row.
               If drSelecao.Item("Cd_Situacao") Is DBNull.Value Then .CdSituacao = 0 Else .CdSituacao = CType(drSelecao.Item("Cd_Situacao"), Byte)
               If drSelecao.Item("Cd_TipoCaixa") Is DBNull.Value Then .CdTipoCaixa = 0 Else .CdTipoCaixa = CType(drSelecao.Item("Cd_TipoCaixa"), Byte)
               ' A null date becomes Nothing, which for a Date is its default value
               ' (Date.MinValue), not an empty marker. Callers that need to spot a missing date
               ' must compare against that default.
               If drSelecao.Item("Dt_Abertura") Is DBNull.Value Then .DtAbertura = Nothing Else .DtAbertura = CType(drSelecao.Item("Dt_Abertura"), Date)
               If drSelecao.Item("Dt_AberturaControladorEstoquePv") Is DBNull.Value Then .DtAberturaControladorEstoquePv = Nothing Else .DtAberturaControladorEstoquePv = CType(drSelecao.Item("Dt_AberturaControladorEstoquePv"), Date)
               If drSelecao.Item("Dt_AberturaEstoquePvAnterior") Is DBNull.Value Then .DtAberturaEstoquePvAnterior = Nothing Else .DtAberturaEstoquePvAnterior = CType(drSelecao.Item("Dt_AberturaEstoquePvAnterior"), Date)
               If drSelecao.Item("Dt_Fechamento") Is DBNull.Value Then .DtFechamento = Nothing Else .DtFechamento = CType(drSelecao.Item("Dt_Fechamento"), Date)
               If drSelecao.Item("Dt_LancamentoCaixaGeral") Is DBNull.Value Then .DtLancamentoCaixaGeral = Nothing Else .DtLancamentoCaixaGeral = CType(drSelecao.Item("Dt_LancamentoCaixaGeral"), Date)
               If drSelecao.Item("Fl_Conferido") Is DBNull.Value Then .FlConferido = 0 Else .FlConferido = CType(drSelecao.Item("Fl_Conferido"), Byte)
               If drSelecao.Item("Fl_Recebimentos") Is DBNull.Value Then .FlRecebimentos = 0 Else .FlRecebimentos = CType(drSelecao.Item("Fl_Recebimentos"), Byte)
               If drSelecao.Item("Fl_TotCombustiveisVendidos") Is DBNull.Value Then .FlTotCombustiveisVendidos = 0 Else .FlTotCombustiveisVendidos = CType(drSelecao.Item("Fl_TotCombustiveisVendidos"), Byte)
               If drSelecao.Item("Fl_TotContasRec") Is DBNull.Value Then .FlTotContasRec = 0 Else .FlTotContasRec = CType(drSelecao.Item("Fl_TotContasRec"), Byte)
               If drSelecao.Item("Fl_TotProdutosVend") Is DBNull.Value Then .FlTotProdutosVend = 0 Else .FlTotProdutosVend = CType(drSelecao.Item("Fl_TotProdutosVend"), Byte)
               If drSelecao.Item("Fl_TotServicos") Is DBNull.Value Then .FlTotServicos = 0 Else .FlTotServicos = CType(drSelecao.Item("Fl_TotServicos"), Byte)
               If drSelecao.Item("Fl_VendaCredito") Is DBNull.Value Then .FlVendaCredito = 0 Else .FlVendaCredito = CType(drSelecao.Item("Fl_VendaCredito"), Byte)
               ' The opening time is stored as separate text, apart from Dt_Abertura, and a null
               ' becomes an empty string. Combining date and time is left to whoever uses the
               ' object.
               If drSelecao.Item("Hr_Abertura") Is DBNull.Value Then .HrAbertura = String.Empty Else .HrAbertura = CType(drSelecao.Item("Hr_Abertura"), String)
               If drSelecao.Item("Hr_Fechamento") Is DBNull.Value Then .HrFechamento = String.Empty Else .HrFechamento = CType(drSelecao.Item("Hr_Fechamento"), String)
               ' A null synchronization flag reads as False, so a null cannot be told apart from
               ' an explicit False after mapping.
               If drSelecao.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = False Else .IcSincronizado = CType(drSelecao.Item("Ic_Sincronizado"), Boolean)
               If drSelecao.Item("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos") Is DBNull.Value Then .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0 Else .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = CType(drSelecao.Item("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos"), Integer)
               If drSelecao.Item("No_ModoControleEstoqueProdutos") Is DBNull.Value Then .NoModoControleEstoqueProdutos = 0 Else .NoModoControleEstoqueProdutos = CType(drSelecao.Item("No_ModoControleEstoqueProdutos"), Integer)
               If drSelecao.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = 0 Else .NoSequencial = CType(drSelecao.Item("No_Sequencial"), Byte)
               If drSelecao.Item("No_SequencialControladorEstoquePv") Is DBNull.Value Then .NoSequencialControladorEstoquePv = 0 Else .NoSequencialControladorEstoquePv = CType(drSelecao.Item("No_SequencialControladorEstoquePv"), Byte)
               If drSelecao.Item("No_SequencialEstoquePvAnterior") Is DBNull.Value Then .NoSequencialEstoquePvAnterior = 0 Else .NoSequencialEstoquePvAnterior = CType(drSelecao.Item("No_SequencialEstoquePvAnterior"), Byte)
               ' Some Decimal properties default to the integer literal 0 and others to 0D. Both
               ' produce a decimal zero, so the difference has no effect.
               If drSelecao.Item("Vl_AbastecimentosPendentes") Is DBNull.Value Then .VlAbastecimentosPendentes = 0 Else .VlAbastecimentosPendentes = CType(drSelecao.Item("Vl_AbastecimentosPendentes"), Decimal)
               If drSelecao.Item("Vl_Comissao") Is DBNull.Value Then .VlComissao = 0D Else .VlComissao = CType(drSelecao.Item("Vl_Comissao"), Decimal)
               If drSelecao.Item("Vl_CredOutroCaixa") Is DBNull.Value Then .VlCredOutroCaixa = 0D Else .VlCredOutroCaixa = CType(drSelecao.Item("Vl_CredOutroCaixa"), Decimal)
               If drSelecao.Item("Vl_DebOutroCaixa") Is DBNull.Value Then .VlDebOutroCaixa = 0D Else .VlDebOutroCaixa = CType(drSelecao.Item("Vl_DebOutroCaixa"), Decimal)
               If drSelecao.Item("Vl_DescontoCF") Is DBNull.Value Then .VlDescontoCF = 0D Else .VlDescontoCF = CType(drSelecao.Item("Vl_DescontoCF"), Decimal)
               If drSelecao.Item("Vl_Diferenca") Is DBNull.Value Then .VlDiferenca = 0D Else .VlDiferenca = CType(drSelecao.Item("Vl_Diferenca"), Decimal)
               If drSelecao.Item("Vl_FaltaSangria") Is DBNull.Value Then .VlFaltaSangria = 0D Else .VlFaltaSangria = CType(drSelecao.Item("Vl_FaltaSangria"), Decimal)
               If drSelecao.Item("Vl_OutrosCreditos") Is DBNull.Value Then .VlOutrosCreditos = 0 Else .VlOutrosCreditos = CType(drSelecao.Item("Vl_OutrosCreditos"), Decimal)
               If drSelecao.Item("Vl_OutrosDebitos") Is DBNull.Value Then .VlOutrosDebitos = 0 Else .VlOutrosDebitos = CType(drSelecao.Item("Vl_OutrosDebitos"), Decimal)
               If drSelecao.Item("Vl_Recebimentos") Is DBNull.Value Then .VlRecebimentos = 0 Else .VlRecebimentos = CType(drSelecao.Item("Vl_Recebimentos"), Decimal)
               If drSelecao.Item("Vl_Resultado") Is DBNull.Value Then .VlResultado = 0D Else .VlResultado = CType(drSelecao.Item("Vl_Resultado"), Decimal)
               If drSelecao.Item("Vl_SobraSangria") Is DBNull.Value Then .VlSobraSangria = 0D Else .VlSobraSangria = CType(drSelecao.Item("Vl_SobraSangria"), Decimal)
               If drSelecao.Item("Vl_Suprimento") Is DBNull.Value Then .VlSuprimento = 0D Else .VlSuprimento = CType(drSelecao.Item("Vl_Suprimento"), Decimal)
               If drSelecao.Item("Vl_TotCombustiveisVend") Is DBNull.Value Then .VlTotCombustiveisVend = 0D Else .VlTotCombustiveisVend = CType(drSelecao.Item("Vl_TotCombustiveisVend"), Decimal)
               If drSelecao.Item("Vl_TotContasRec") Is DBNull.Value Then .VlTotContasRec = 0D Else .VlTotContasRec = CType(drSelecao.Item("Vl_TotContasRec"), Decimal)
               If drSelecao.Item("Vl_TotCreditos") Is DBNull.Value Then .VlTotCreditos = 0D Else .VlTotCreditos = CType(drSelecao.Item("Vl_TotCreditos"), Decimal)
               If drSelecao.Item("Vl_TotDebitos") Is DBNull.Value Then .VlTotDebitos = 0D Else .VlTotDebitos = CType(drSelecao.Item("Vl_TotDebitos"), Decimal)
               If drSelecao.Item("Vl_TotProdutosVend") Is DBNull.Value Then .VlTotProdutosVend = 0D Else .VlTotProdutosVend = CType(drSelecao.Item("Vl_TotProdutosVend"), Decimal)
               If drSelecao.Item("Vl_TotServicos") Is DBNull.Value Then .VlTotServicos = 0D Else .VlTotServicos = CType(drSelecao.Item("Vl_TotServicos"), Decimal)
               If drSelecao.Item("Vl_Vales") Is DBNull.Value Then .VlVales = 0 Else .VlVales = CType(drSelecao.Item("Vl_Vales"), Decimal)
               If drSelecao.Item("Vl_VendaCredito") Is DBNull.Value Then .VlVendaCredito = 0D Else .VlVendaCredito = CType(drSelecao.Item("Vl_VendaCredito"), Decimal)
               If drSelecao.Item("Vl_AjusteSangria") Is DBNull.Value Then .VlAjusteSangria = 0D Else .VlAjusteSangria = CType(drSelecao.Item("Vl_AjusteSangria"), Decimal)
               If drSelecao.Item("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = String.Empty Else .NmFuncionario = CType(drSelecao.Item("Nm_Funcionario"), String)
               If drSelecao.Item("Ds_Situacao") Is DBNull.Value Then .DsSituacao = String.Empty Else .DsSituacao = CType(drSelecao.Item("Ds_Situacao"), String)
               If drSelecao.Item("Nm_TipoCaixa") Is DBNull.Value Then .NmTipoCaixa = String.Empty Else .NmTipoCaixa = CType(drSelecao.Item("Nm_TipoCaixa"), String)

               ' The union flag is read as a Boolean here, while the matching filter parameter is
               ' an Integer defaulting to -1. The filter value and the property therefore use
               ' different types.
               If drSelecao.Item("Ic_UniaoDeCaixa") Is DBNull.Value Then .IcUniaoDeCaixa = False Else .IcUniaoDeCaixa = CType(drSelecao.Item("Ic_UniaoDeCaixa"), Boolean)
               If drSelecao.Item("Ds_Caixa") Is DBNull.Value Then .DsCaixa = String.Empty Else .DsCaixa = CType(drSelecao.Item("Ds_Caixa"), String)
               ' CDec and CInt perform the same conversions as the CType calls above. A
               ' non-numeric value would still throw.
               If drSelecao.Item("Vl_TotalEntrega") Is DBNull.Value Then .VlTotalEntrega = 0D Else .VlTotalEntrega = CDec(drSelecao.Item("Vl_TotalEntrega"))
               If drSelecao.Item("Cd_FolhaDePagamento") Is DBNull.Value Then .CdFolhaDePagamento = 0 Else .CdFolhaDePagamento = CInt(drSelecao.Item("Cd_FolhaDePagamento"))
               ' The checksum is copied exactly as stored, and nothing here recomputes or verifies
               ' it.
               If drSelecao.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = 0 Else .NoCheckSum = CType(drSelecao.Item("No_CheckSum"), Integer)
            End With
            ' An object is added only after all of its fields are set. If any conversion throws,
            ' that row and all later rows are lost, because the exception ends the call.
            listaBO.Add(BO)
         Loop
      Catch ex As Exception
         ' Every failure, whether from the permission check, the query or a conversion, is passed
         ' on to the caller. No partial list is ever returned.
         Throw ex
      Finally
         ' The reader is closed after both normal completion and an exception, and is skipped when
         ' it was never obtained.
         If Not (drSelecao Is Nothing) Then
            drSelecao.Close()
         End If
      End Try
      ' This return is reached only when no exception occurred, and it hands back every row read,
      ' in the order the reader produced them.
      Return listaBO
   End Function

End Class
