' Read-only queries for a cash register ("caixa"), each returning a list of value objects. Every
' public method follows the same path: it gets an ICaixaDAL from FabricaDeDados, opens the
' connection held in Me.BDados, asks the DAL for a DbDataReader, copies each row into a new object
' and returns the list. Database nulls become 0, an empty string or Nothing. The only shared state
' is Me.BDados, which each method opens and closes itself, so the methods need no calling order.
' Me.BDados must be set before any of them runs.
Imports BriviLio.Valor.Comum


Partial Public Class CaixaBP
#Region " Métodos "

    ''' <summary>
    ''' Lists the receipts that carry a discount for the given user and register. Each reader row
    ''' becomes one CaixaDescontoNoCupomFiscalVO. If no rows come back, the caller gets an empty
    ''' list, never Nothing.
    ''' </summary>
    Public Function ConsultarCaixaDescontoNoCupomFiscal(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaDescontoNoCupomFiscalVO)
        ' A new DAL instance is made on each call, so no DAL state carries over between queries.
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call ever returned a
        ' reader.
        Dim drCaixaDesconto As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaDescontoNoCupomFiscalVO)

        Try
            ' The connection has to be open before the DAL call, because the DAL receives
            ' Me.BDados and reads through it.
            Me.BDados.AbrirConexao()

            drCaixaDesconto = daoCaixa._consultarCaixaDescontoNoCupomFiscal(Me.BDados, CdPessoaUsuaria, CdCaixa)
            ' Read returns False at once when there are no rows, so the loop body is skipped and
            ' the empty list is returned.
            While drCaixaDesconto.Read
                ' A fresh object per row keeps each list entry independent, so changing one never
                ' touches another.
                Dim caixaDesconto As New CaixaDescontoNoCupomFiscalVO
                With caixaDesconto
                    ' Every column follows the same rule: a database null maps to a neutral
                    ' default instead of failing the CType cast. For example, a row with
                    ' No_CupomFiscal null and Vl_DescontoCF 5.00 yields NoCupomFiscal = 0 and
                    ' VlDescontoCF = 5.00. A stored zero and a null therefore look the same to
                    ' callers.
                    If (drCaixaDesconto("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = CType(drCaixaDesconto("No_Impressora"), Integer) Else .NoImpressora = 0
                    If (drCaixaDesconto("No_CupomFiscal") IsNot DBNull.Value) Then .NoCupomFiscal = CType(drCaixaDesconto("No_CupomFiscal"), Integer) Else .NoCupomFiscal = 0
                    ' A null emission date is stored as Nothing rather than a date, so callers
                    ' must check for that before formatting or comparing it.
                    If (drCaixaDesconto("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = CType(drCaixaDesconto("Dt_Emissao"), Date) Else .DtEmissao = Nothing
                    If (drCaixaDesconto("Nm_Pessoa") IsNot DBNull.Value) Then .NmPessoa = CType(drCaixaDesconto("Nm_Pessoa"), String) Else .NmPessoa = ""
                    If (drCaixaDesconto("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = CType(drCaixaDesconto("Vl_TotalLiquido"), Decimal) Else .VlTotalLiquido = 0.0
                    If (drCaixaDesconto("Vl_DescontoCF") IsNot DBNull.Value) Then .VlDescontoCF = CType(drCaixaDesconto("Vl_DescontoCF"), Decimal) Else .VlDescontoCF = 0.0
                End With
                resultado.Add(caixaDesconto)
            End While
        Catch excecao As Exception
            ' The exception is re-raised to the caller. The Finally block still runs first, so the
            ' connection is closed even when the query or a cast fails.
            Throw excecao
        Finally
            ' Runs on both success and failure, so every call leaves the connection closed and the
            ' next method can open it again.
            Me.BDados.FecharConexao()
            ' The Nothing check covers a failure in AbrirConexao or in the DAL call, where no
            ' reader was ever assigned.
            If drCaixaDesconto IsNot Nothing Then drCaixaDesconto.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Maps each row to a CaixaBO built on this instance's BDados, and reads only No_Impressora
    ''' from the row. No return type is declared, so the list reaches callers typed as Object and
    ''' they must cast it to List(Of CaixaBO) to use it.
    ''' </summary>
    Public Function ConsultarCaixaDescontoNoItemCupomFiscal(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drCaixa As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaBO)

        Try
            Me.BDados.AbrirConexao()

            drCaixa = daoCaixa._consultarCaixaDescontoNoItemCupomFiscal(Me.BDados, CdPessoaUsuaria, CdCaixa)
            While drCaixa.Read
                ' Each CaixaBO receives the same Me.BDados object this query uses. The returned
                ' objects therefore share that connection holder with this instance.
                Dim caixa As New CaixaBO(Me.BDados)
                With caixa
                    If (drCaixa("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = CType(drCaixa("No_Impressora"), Integer) Else .NoImpressora = 0

                End With
                resultado.Add(caixa)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drCaixa IsNot Nothing Then drCaixa.Close()
        End Try

        Return resultado
    End Function


    ''' <summary>
    ''' Lists the pending fuel dispensings for the user and register. Each row is copied into a
    ''' CaixaAbastecimentoPendenteVO.
    ''' </summary>
    Public Function ConsultarCaixaAbastecimentoPendente(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaAbastecimentoPendenteVO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drAbastecimentoPendente As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaAbastecimentoPendenteVO)

        Try
            Me.BDados.AbrirConexao()

            drAbastecimentoPendente = daoCaixa._consultarCaixaAbastecimentoPendente(Me.BDados, CdPessoaUsuaria, CdCaixa)
            While drAbastecimentoPendente.Read
                Dim caixa As New CaixaAbastecimentoPendenteVO
                With caixa
                    If (drAbastecimentoPendente("Nm_Produto") IsNot DBNull.Value) Then .NmProduto = CType(drAbastecimentoPendente("Nm_Produto"), String) Else .NmProduto = ""
                    ' Cd_Bico and Cd_Abastecimento become 0 when null. Callers that look a row up
                    ' by these codes should treat 0 as "no code".
                    If (drAbastecimentoPendente("Cd_Bico") IsNot DBNull.Value) Then .CdBico = CType(drAbastecimentoPendente("Cd_Bico"), Integer) Else .CdBico = 0
                    If (drAbastecimentoPendente("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = CType(drAbastecimentoPendente("Cd_Abastecimento"), Integer) Else .CdAbastecimento = 0
                    If (drAbastecimentoPendente("Tp_OrigemRegistro") IsNot DBNull.Value) Then .TpOrigemRegistro = CType(drAbastecimentoPendente("Tp_OrigemRegistro"), Integer) Else .TpOrigemRegistro = 0
                    ' A null Dt_Termino is stored as Nothing, the same rule the other date columns
                    ' in this class follow.
                    If (drAbastecimentoPendente("Dt_Termino") IsNot DBNull.Value) Then .DtTermino = CType(drAbastecimentoPendente("Dt_Termino"), Date) Else .DtTermino = Nothing
                    If (drAbastecimentoPendente("No_Contador") IsNot DBNull.Value) Then .NoContador = CType(drAbastecimentoPendente("No_Contador"), Integer) Else .NoContador = 0
                    ' Quantity, price and total are read as separate columns and never recomputed
                    ' here. VlTotal is whatever the query returned, not QtLitros multiplied by
                    ' VlPreco.
                    If (drAbastecimentoPendente("Qt_Litros") IsNot DBNull.Value) Then .QtLitros = CType(drAbastecimentoPendente("Qt_Litros"), Decimal) Else .QtLitros = 0.0
                    If (drAbastecimentoPendente("Vl_Preco") IsNot DBNull.Value) Then .VlPreco = CType(drAbastecimentoPendente("Vl_Preco"), Decimal) Else .VlPreco = 0.0
                    If (drAbastecimentoPendente("Vl_Total") IsNot DBNull.Value) Then .VlTotal = CType(drAbastecimentoPendente("Vl_Total"), Decimal) Else .VlTotal = 0.0
                    ' NoEncerranteFechamento is cast to Decimal, while NoContador above is cast to
                    ' Integer. A change in either column's database type has to match these casts,
                    ' or the cast will throw.
                    If (drAbastecimentoPendente("No_EncerranteFechamento") IsNot DBNull.Value) Then .NoEncerranteFechamento = CType(drAbastecimentoPendente("No_EncerranteFechamento"), Decimal) Else .NoEncerranteFechamento = 0.0
                    ' Each row keeps its own Cd_Caixa as returned by the query, rather than the
                    ' CdCaixa argument passed in.
                    If (drAbastecimentoPendente("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = CType(drAbastecimentoPendente("Cd_Caixa"), Integer) Else .CdCaixa = 0
                End With
                resultado.Add(caixa)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drAbastecimentoPendente IsNot Nothing Then drAbastecimentoPendente.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Lists the supply entries recorded for the user and register, one CaixaSuprimentoVO per row.
    ''' </summary>
    Public Function ConsultarCaixaSuprimentos(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaSuprimentoVO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drSuprimentos As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaSuprimentoVO)

        Try
            Me.BDados.AbrirConexao()

            drSuprimentos = daoCaixa._consultarCaixaSuprimentos(Me.BDados, CdPessoaUsuaria, CdCaixa)
            While drSuprimentos.Read
                Dim caixaSuprimento As New CaixaSuprimentoVO
                With caixaSuprimento
                    If (drSuprimentos("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = CType(drSuprimentos("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    If (drSuprimentos("Nm_IdDocumentoRec") IsNot DBNull.Value) Then .NmIdDocumentoRec = CType(drSuprimentos("Nm_IdDocumentoRec"), String) Else .NmIdDocumentoRec = ""
                    If (drSuprimentos("Vl_Recebimento") IsNot DBNull.Value) Then .VlRecebimento = CType(drSuprimentos("Vl_Recebimento"), Decimal) Else .VlRecebimento = 0.0
                    If (drSuprimentos("Nm_TipoRecebimento") IsNot DBNull.Value) Then .NmTipoRecebimento = CType(drSuprimentos("Nm_TipoRecebimento"), String) Else .NmTipoRecebimento = ""
                    ' No_Estado and Ds_Estado are read independently, so a row can end up with a
                    ' state number but an empty description, or the reverse.
                    If (drSuprimentos("No_Estado") IsNot DBNull.Value) Then .NoEstado = CType(drSuprimentos("No_Estado"), Integer) Else .NoEstado = 0
                    ' String.Empty is the same value as the "" used in the other mappings. Either
                    ' form gives callers an empty string, never Nothing.
                    If (drSuprimentos("Ds_Estado") IsNot DBNull.Value) Then .DsEstado = CType(drSuprimentos("Ds_Estado"), String) Else .DsEstado = String.Empty
                End With
                resultado.Add(caixaSuprimento)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drSuprimentos IsNot Nothing Then drSuprimentos.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Takes only the register code. Unlike most queries here, there is no user argument, so the
    ''' filter is by register alone.
    ''' </summary>
    Public Function ConsultarCaixaOutrosDebitos(CdCaixa As Integer) As List(Of CaixaOutrosDebitosVO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drOutrosDebitos As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaOutrosDebitosVO)

        Try
            Me.BDados.AbrirConexao()

            drOutrosDebitos = daoCaixa._consultarCaixaOutrosDebitos(Me.BDados, CdCaixa)
            While drOutrosDebitos.Read
                Dim caixaOutraDebito As New CaixaOutrosDebitosVO
                With caixaOutraDebito
                    ' The column set here matches ConsultarCaixaOutrosCreditos. Both read the same
                    ' seven fields into VOs of their own type.
                    If (drOutrosDebitos("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = CType(drOutrosDebitos("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If (drOutrosDebitos("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value) Then .CdTipoDivergenciaCaixa = CType(drOutrosDebitos("Cd_TipoDivergenciaCaixa"), Integer) Else .CdTipoDivergenciaCaixa = 0
                    If (drOutrosDebitos("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = CType(drOutrosDebitos("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If (drOutrosDebitos("No_NaturezaDivergencia") IsNot DBNull.Value) Then .NoNaturezaDivergencia = CType(drOutrosDebitos("No_NaturezaDivergencia"), Integer) Else .NoNaturezaDivergencia = 0
                    If (drOutrosDebitos("Ds_DivergenciaCaixa") IsNot DBNull.Value) Then .DsDivergenciaCaixa = CType(drOutrosDebitos("Ds_DivergenciaCaixa"), String) Else .DsDivergenciaCaixa = String.Empty
                    If (drOutrosDebitos("Ds_Divergencia") IsNot DBNull.Value) Then .DsDivergencia = CType(drOutrosDebitos("Ds_Divergencia"), String) Else .DsDivergencia = String.Empty
                    ' Vl_Divergencia is copied as stored, and no sign is applied here. Whether the
                    ' amount counts as a debit comes from the DAL query that was chosen, not from
                    ' this value.
                    If (drOutrosDebitos("Vl_Divergencia") IsNot DBNull.Value) Then .VlDivergencia = CType(drOutrosDebitos("Vl_Divergencia"), Decimal) Else .VlDivergencia = 0.0
                End With
                resultado.Add(caixaOutraDebito)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drOutrosDebitos IsNot Nothing Then drOutrosDebitos.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Lists the other credits for a register. It mirrors ConsultarCaixaOutrosDebitos field for
    ''' field and differs only in the DAL method and the VO type.
    ''' </summary>
    Public Function ConsultarCaixaOutrosCreditos(CdCaixa As Integer) As List(Of CaixaOutrosCreditosVO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        ' Data.Common.DbDataReader is the same type the other methods write as
        ' Common.DbDataReader.
        Dim drOutrosCreditos As Data.Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaOutrosCreditosVO)
        ' Declared outside the loop, but reassigned with New on every row. Without that New, every
        ' list entry would point to one object holding the last row's values.
        Dim vazio As CaixaOutrosCreditosVO
        Try
            Me.BDados.AbrirConexao()

            drOutrosCreditos = daoCaixa._consultarCaixaOutrosCreditos(Me.BDados, CdCaixa)
            While drOutrosCreditos.Read
                vazio = New CaixaOutrosCreditosVO
                With vazio
                    If (drOutrosCreditos("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = CType(drOutrosCreditos("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If (drOutrosCreditos("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value) Then .CdTipoDivergenciaCaixa = CType(drOutrosCreditos("Cd_TipoDivergenciaCaixa"), Integer) Else .CdTipoDivergenciaCaixa = 0
                    If (drOutrosCreditos("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = CType(drOutrosCreditos("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If (drOutrosCreditos("No_NaturezaDivergencia") IsNot DBNull.Value) Then .NoNaturezaDivergencia = CType(drOutrosCreditos("No_NaturezaDivergencia"), Integer) Else .NoNaturezaDivergencia = 0
                    If (drOutrosCreditos("Ds_DivergenciaCaixa") IsNot DBNull.Value) Then .DsDivergenciaCaixa = CType(drOutrosCreditos("Ds_DivergenciaCaixa"), String) Else .DsDivergenciaCaixa = String.Empty
                    If (drOutrosCreditos("Ds_Divergencia") IsNot DBNull.Value) Then .DsDivergencia = CType(drOutrosCreditos("Ds_Divergencia"), String) Else .DsDivergencia = String.Empty
                    If (drOutrosCreditos("Vl_Divergencia") IsNot DBNull.Value) Then .VlDivergencia = CType(drOutrosCreditos("Vl_Divergencia"), Decimal) Else .VlDivergencia = 0.0
                End With
                ' The object just filled is added before the next Read, so each row is captured
                ' before the loop moves on.
                resultado.Add(vazio)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drOutrosCreditos IsNot Nothing Then drOutrosCreditos.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Lists the account receipts for the user and register, one CaixaContaRecebidaVO per row.
    ''' </summary>
    Public Function ConsultarCaixaContasRecebidas(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaContaRecebidaVO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drContasRecebidas As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaContaRecebidaVO)

        Try
            Me.BDados.AbrirConexao()

            drContasRecebidas = daoCaixa._consultarCaixaContasRecebidas(Me.BDados, CdPessoaUsuaria, CdCaixa)
            While drContasRecebidas.Read
                Dim caixaContaRecebida As New CaixaContaRecebidaVO
                With caixaContaRecebida
                    ' No_Sangria is carried on each receipt. Rows with no value get 0.
                    If (drContasRecebidas("No_Sangria") IsNot DBNull.Value) Then .NoSangria = CType(drContasRecebidas("No_Sangria"), Integer) Else .NoSangria = 0
                    If (drContasRecebidas("Nm_TipoRecebimento") IsNot DBNull.Value) Then .NmTipoRecebimento = CType(drContasRecebidas("Nm_TipoRecebimento"), String) Else .NmTipoRecebimento = ""
                    If (drContasRecebidas("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = CType(drContasRecebidas("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    If (drContasRecebidas("Nm_IdDocumentoRec") IsNot DBNull.Value) Then .NmIdDocumentoRec = CType(drContasRecebidas("Nm_IdDocumentoRec"), String) Else .NmIdDocumentoRec = ""
                    ' Dt_Recebimento is converted with CType to String, so callers receive text,
                    ' not a Date. The text format depends on the column's type and the current
                    ' culture, and a null gives "".
                    If (drContasRecebidas("Dt_Recebimento") IsNot DBNull.Value) Then .DtRecebimento = CType(drContasRecebidas("Dt_Recebimento"), String) Else .DtRecebimento = ""
                    If (drContasRecebidas("Vl_Recebimento") IsNot DBNull.Value) Then .VlRecebimento = CType(drContasRecebidas("Vl_Recebimento"), Decimal) Else .VlRecebimento = 0.0
                    ' Cd_ContaAReceber is 0 when null, so a 0 here means the row has no linked
                    ' receivable code.
                    If (drContasRecebidas("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = CType(drContasRecebidas("Cd_ContaAReceber"), Integer) Else .CdContaAReceber = 0
                    If (drContasRecebidas("Nm_Pessoa") IsNot DBNull.Value) Then .NmPessoa = CType(drContasRecebidas("Nm_Pessoa"), String) Else .NmPessoa = ""
                    If (drContasRecebidas("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = CType(drContasRecebidas("Cd_Caixa"), Integer) Else .CdCaixa = 0
                End With
                resultado.Add(caixaContaRecebida)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drContasRecebidas IsNot Nothing Then drContasRecebidas.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' First-level summary of receipts for the user and register, with one
    ''' CaixaRecebimentoSinteticoN1VO per row as grouped by the DAL query.
    ''' </summary>
    Public Function ConsultarRecebimentoCaixaSinteticoN1(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaRecebimentoSinteticoN1VO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drRecebimentoSinteticoCaixa As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaRecebimentoSinteticoN1VO)

        Try
            Me.BDados.AbrirConexao()

            drRecebimentoSinteticoCaixa = daoCaixa._consultarRecebimentoCaixaSinteticoN1(Me.BDados, CdPessoaUsuaria, CdCaixa)
            While drRecebimentoSinteticoCaixa.Read
                Dim caixaContaRecebidaSintetico As New CaixaRecebimentoSinteticoN1VO
                With caixaContaRecebidaSintetico
                    ' NoTipoPagamento is the value ConsultarRecebimentoCaixaSinteticoN2 takes as
                    ' its third argument. Passing it from an N1 row fetches that row's next-level
                    ' detail.
                    If (drRecebimentoSinteticoCaixa("No_TipoPagamento") IsNot DBNull.Value) Then .NoTipoPagamento = CType(drRecebimentoSinteticoCaixa("No_TipoPagamento"), Integer) Else .NoTipoPagamento = 0
                    If (drRecebimentoSinteticoCaixa("Nm_GrupoRecebimento") IsNot DBNull.Value) Then .NmGrupoRecebimento = CType(drRecebimentoSinteticoCaixa("Nm_GrupoRecebimento"), String) Else .NmGrupoRecebimento = ""
                    If (drRecebimentoSinteticoCaixa("Qt_Lancamentos") IsNot DBNull.Value) Then .QtLancamentos = CType(drRecebimentoSinteticoCaixa("Qt_Lancamentos"), Integer) Else .QtLancamentos = 0
                    ' The non-TEF, TEF and total amounts are three separate columns. The total is
                    ' not summed here, so it reflects only what the query returned.
                    If (drRecebimentoSinteticoCaixa("Vl_RecebimentoNaoTEF") IsNot DBNull.Value) Then .VlRecebimentoNaoTEF = CType(drRecebimentoSinteticoCaixa("Vl_RecebimentoNaoTEF"), Decimal) Else .VlRecebimentoNaoTEF = 0.0
                    If (drRecebimentoSinteticoCaixa("Vl_RecebimentoTEF") IsNot DBNull.Value) Then .VlRecebimentoTEF = CType(drRecebimentoSinteticoCaixa("Vl_RecebimentoTEF"), Decimal) Else .VlRecebimentoTEF = 0.0
                    If (drRecebimentoSinteticoCaixa("Vl_TotalRecebimento") IsNot DBNull.Value) Then .VlTotalRecebimento = CType(drRecebimentoSinteticoCaixa("Vl_TotalRecebimento"), Decimal) Else .VlTotalRecebimento = 0.0
                End With
                resultado.Add(caixaContaRecebidaSintetico)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drRecebimentoSinteticoCaixa IsNot Nothing Then drRecebimentoSinteticoCaixa.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Second-level summary, narrowed by NoTipoPagamento. Its rows add Cd_TipoRecebimento and
    ''' Nm_TipoRecebimento to the N1 fields.
    ''' </summary>
    Public Function ConsultarRecebimentoCaixaSinteticoN2(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoTipoPagamento As Integer) As List(Of CaixaRecebimentoSinteticoN2VO)
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim drRecebimentoSinteticoCaixa As Common.DbDataReader = Nothing
        Dim resultado As New List(Of CaixaRecebimentoSinteticoN2VO)

        Try
            Me.BDados.AbrirConexao()

            ' This is the only DAL call in the class with a third filter argument. The other two
            ' arguments have the same meaning as in N1.
            drRecebimentoSinteticoCaixa = daoCaixa._consultarRecebimentoCaixaSinteticoN2(Me.BDados, CdPessoaUsuaria, CdCaixa, NoTipoPagamento)
            While drRecebimentoSinteticoCaixa.Read
                Dim caixaContaRecebidaSintetico As New CaixaRecebimentoSinteticoN2VO
                With caixaContaRecebidaSintetico
                    If (drRecebimentoSinteticoCaixa("No_TipoPagamento") IsNot DBNull.Value) Then .NoTipoPagamento = CType(drRecebimentoSinteticoCaixa("No_TipoPagamento"), Integer) Else .NoTipoPagamento = 0
                    If (drRecebimentoSinteticoCaixa("Cd_TipoRecebimento") IsNot DBNull.Value) Then .CdTipoRecebimento = CType(drRecebimentoSinteticoCaixa("Cd_TipoRecebimento"), Integer) Else .CdTipoRecebimento = 0
                    If (drRecebimentoSinteticoCaixa("Nm_GrupoRecebimento") IsNot DBNull.Value) Then .NmGrupoRecebimento = CType(drRecebimentoSinteticoCaixa("Nm_GrupoRecebimento"), String) Else .NmGrupoRecebimento = ""
                    If (drRecebimentoSinteticoCaixa("Nm_TipoRecebimento") IsNot DBNull.Value) Then .NmTipoRecebimento = CType(drRecebimentoSinteticoCaixa("Nm_TipoRecebimento"), String) Else .NmTipoRecebimento = ""
                    ' Qt_Lancamentos is cast to Decimal here, while
                    ' ConsultarRecebimentoCaixaSinteticoN1 casts the same column name to Integer.
                    ' The VO property types must keep matching these casts.
                    If (drRecebimentoSinteticoCaixa("Qt_Lancamentos") IsNot DBNull.Value) Then .QtLancamentos = CType(drRecebimentoSinteticoCaixa("Qt_Lancamentos"), Decimal) Else .QtLancamentos = 0.0
                    If (drRecebimentoSinteticoCaixa("Vl_RecebimentoNaoTEF") IsNot DBNull.Value) Then .VlRecebimentoNaoTEF = CType(drRecebimentoSinteticoCaixa("Vl_RecebimentoNaoTEF"), Decimal) Else .VlRecebimentoNaoTEF = 0.0
                    If (drRecebimentoSinteticoCaixa("Vl_RecebimentoTEF") IsNot DBNull.Value) Then .VlRecebimentoTEF = CType(drRecebimentoSinteticoCaixa("Vl_RecebimentoTEF"), Decimal) Else .VlRecebimentoTEF = 0.0
                    If (drRecebimentoSinteticoCaixa("Vl_TotalRecebimento") IsNot DBNull.Value) Then .VlTotalRecebimento = CType(drRecebimentoSinteticoCaixa("Vl_TotalRecebimento"), Decimal) Else .VlTotalRecebimento = 0.0
                End With
                resultado.Add(caixaContaRecebidaSintetico)
            End While
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If drRecebimentoSinteticoCaixa IsNot Nothing Then drRecebimentoSinteticoCaixa.Close()
        End Try

        ' Returns the list after Finally has closed the connection and the reader. The objects
        ' hold copied values, so they stay valid once the reader is gone.
        Return resultado
    End Function


#End Region

End Class
