' Handles the adjustment of a saved sale note when its sale type changes, and reads note data for
' cash and integration queries. `_ajustar` reloads the stored note by its key and compares its
' sale type with the edited one. It then creates a full receipt, or deletes the existing receipts
' and checks credit, depending on which code range each type falls in. The three reader functions
' each run one DAL query and map every row into an object, putting zero, an empty string or
' Nothing in place of database nulls, and always close the reader in Finally. Every DAL call and
' every new business object is handed the class's `BDados` connection.
Option Explicit On

Imports BriviLio.Valor.Comum.Enumerador
Imports FirebirdSql.Data.FirebirdClient
Imports System.Text
Imports Npgsql
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBP

    ''' <summary>
    ''' Reconciles receipts when an edited note moves between sale type ranges. The argument carries
    ''' the new values, and a fresh copy loaded from the database carries the stored ones. Nothing
    ''' is written if the note already has a TEF receipt, if the type pair matches no branch, or if
    ''' a validation exception is thrown before a DAL call.
    ''' </summary>
    Private Sub _ajustar(ByRef NotaSaidaBO As NotaSaidaBO)
        Dim ibd As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ' This second object exists only to read the stored `CdTipoVenda`, so the old type can be
        ' compared with the new type held in `NotaSaidaBO`.
        Dim NotaSaidaBODebio As New NotaSaidaBO(BDados)

        With NotaSaidaBODebio
            .CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
            .CdTipoNF = NotaSaidaBO.CdTipoNF
            .NoNota = NotaSaidaBO.NoNota
            ' `_consultar` runs after the three key properties are set, because those properties
            ' identify which stored note gets loaded.
            ._consultar()
        End With

        ' This check runs before any receipt is created or deleted. Any positive count aborts the
        ' whole adjustment with no changes made.
        If (ibd._verificaSeExisteValorRecebimentoTEF(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota) > 0) Then
            Throw New Exception("Não é permitido alterar a NFCE porque ela foi recebida em TEF")
        End If

        ' The stored type is in the range 11 to 18 (at least 11 and below 19). For example, a
        ' stored 12 changing to a new 21 creates a receipt. A stored 12 changing to 14 matches
        ' neither inner case, so nothing is done.
        If NotaSaidaBODebio.CdTipoVenda >= 11 AndAlso NotaSaidaBODebio.CdTipoVenda < 19 Then


            ' A receipt is created only when the new type is exactly 21 or 22. Other new types
            ' leave this branch without any action.
            If NotaSaidaBO.CdTipoVenda = 21 OrElse NotaSaidaBO.CdTipoVenda = 22 Then
                ' The new receipt is marked as executed and dated today. It has account 0, no days
                ' overdue, and zero interest and late fee.
                Dim oRecebimentoBO As New RecebimentoBO(BDados)

                With oRecebimentoBO
                    .CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
                    .TpDocDebito = TipoDocumentoFinanceiro.NotaSaida
                    .CdContaAReceber = 0
                    .CdTipoRecebimento = TipoRecebimento.Executado
                    .DtRecebimento = Now.Date
                    ' The received value and the amortized value are both the note's net total.
                    ' With zero interest and late fee, the receipt settles exactly that amount.
                    ' For a net total of 150.00, both fields are 150.00.
                    .VlRecebimento = NotaSaidaBO.VlTotalLiquido
                    .QtDiasAtraso = 0
                    .VlAmortizacao = NotaSaidaBO.VlTotalLiquido
                    .VlJurosRec = 0
                    .TxMoraRec = 0
                    .DtLancamento = Now.Date
                    .CdCaixa = NotaSaidaBO.CdCaixa
                    .NoSangria = 0
                    .IcSuprimento = False
                    .IcAjusteTipoRecebimento = False
                    .CdTipoNF = NotaSaidaBO.CdTipoNF
                    .NoNota = NotaSaidaBO.NoNota
                    ' The edit mode flag is set before `_incluir`. How `RecebimentoBO` uses it is
                    ' decided inside that class.
                    .NoEdicaoObjeto = TipoEdicao.comDelete
                    ._incluir()
                End With

            End If

        ElseIf NotaSaidaBODebio.CdTipoVenda >= 21 And NotaSaidaBODebio.CdTipoVenda < 59 Then
            ' Reached when the stored type is in the range 21 to 58 and the new type is 11, 12 or
            ' 14. For example, a stored 30 changing to 14 deletes the note's receipts and then
            ' validates the customer, vehicle and credit.
            If (NotaSaidaBO.CdTipoVenda = 11 OrElse NotaSaidaBO.CdTipoVenda = 12) OrElse NotaSaidaBO.CdTipoVenda = 14 Then
                'o codigo abaixo foi incluido para desabilitar esta verificação e deletar o recebimento, apenas quando a Nfce 
                'esta mudando de algum Tipo de Venda a Vista como: Dinheiro, Credito, Debito, Cheque, para venda a Credito ja foi 
                'ajustada esta inconsistência. Agora o resto dos tipos de pagamento que tiverem alterados para Credito continua
                'igual
                ibd._excluirRecebimentos(BDados, NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdTipoNF, NotaSaidaBO.NoNota)
                ' The credit check runs only when both a vehicle and a customer are set, and it is
                ' passed the note's net total.
                If NotaSaidaBO.CdVeiculo <> String.Empty AndAlso NotaSaidaBO.CdPessoa <> 0 Then
                    _verificarCredito(NotaSaidaBO.CdPessoaUsuaria, NotaSaidaBO.CdVeiculo, NotaSaidaBO.CdPessoa, NotaSaidaBO.VlTotalLiquido)
                ElseIf NotaSaidaBO.CdPessoa = 0 Then
                    ' Reached whenever the customer code is 0, whether or not a vehicle is set. If
                    ' both are missing, the customer message is the one raised.
                    Throw New Exception("Quando o tipo venda e a Credito com placa e obrigatório informar o Cliente")
                ElseIf NotaSaidaBO.CdVeiculo = String.Empty Then
                    ' Reached only when a customer is set and the vehicle is empty.
                    Throw New Exception("Quando o tipo venda e a Credito com placa e obrigatório informar o Veiculo")
                End If

                ' Runs on the edited object, and only when the customer and vehicle checks above
                ' did not throw.
                NotaSaidaBO._verificarFaturamentoEVencimento()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one `NotaSaidaBO` per row of the DAL's receipts-and-change query for one user and
    ''' one cash register. Each object carries the note key, emission date, net total, summed
    ''' received value, employee, sequence number and opening date. When there are no rows, the
    ''' result is an empty list rather than Nothing.
    ''' </summary>
    Friend Function _recebimentosETrocoNfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of NotaSaidaBO)

        Dim ind As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call returned a reader
        ' before failing.
        Dim dr As Common.DbDataReader = Nothing

        Dim oNotaSaidaListaBO As New List(Of NotaSaidaBO)

        Try

            dr = ind._recebimentosETrocoNfce(BDados, CdPessoaUsuaria, CdCaixa)

            While dr.Read
                ' A new object is built for each row and shares the class's `BDados` connection.
                Dim oNotaSaidaBO As New NotaSaidaBO(BDados)

                With oNotaSaidaBO
                    ' Every column is tested against `DBNull` before assignment, because assigning
                    ' `DBNull` to a typed property would fail the conversion.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = dr("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If Not dr("No_Nota") Is DBNull.Value Then
                        .NoNota = dr("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If Not dr("Dt_Emissao") Is DBNull.Value Then
                        .dtEmissao = dr("Dt_Emissao")
                    Else
                        ' Assigning Nothing to a Date in Visual Basic yields `Date.MinValue`, so a
                        ' missing emission date reads as 1/1/0001 rather than null.
                        .dtEmissao = Nothing
                    End If
                    If Not dr("Vl_TotalLiquido") Is DBNull.Value Then
                        .VlTotalLiquido = dr("Vl_TotalLiquido")
                    Else
                        .VlTotalLiquido = 0
                    End If

                    ' `SomaVl_Recebimento` is a column produced by the DAL query, not a stored
                    ' note field. A null there, such as a note with no receipts, becomes 0.
                    If Not dr("SomaVl_Recebimento") Is DBNull.Value Then
                        .SomaVlRecebimento = dr("SomaVl_Recebimento")
                    Else
                        .SomaVlRecebimento = 0
                    End If

                    If Not dr("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not dr("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = dr("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If

                    If Not dr("Dt_Abertura") Is DBNull.Value Then
                        .DtAbertura = dr("Dt_Abertura")
                    Else
                        ' As with the emission date, a missing opening date becomes
                        ' `Date.MinValue`.
                        .DtAbertura = Nothing
                    End If

                End With

                oNotaSaidaListaBO.Add(oNotaSaidaBO)
            End While

        Catch ex As Exception
            ' Rethrows the same exception object. The Finally block still closes the reader during
            ' unwinding.
            Throw ex
        Finally
            ' The reader is closed on both normal and failing paths. It stays Nothing only if the
            ' DAL call itself threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Objects appear in the same order the query returned the rows.
        Return oNotaSaidaListaBO

    End Function

    ''' <summary>
    ''' Passes the user and cash register straight to the DAL along with `BDados`. All of the
    ''' correction logic happens there.
    ''' </summary>
    Friend Sub _corrigirUltimoItemComoDuplicacaoDoPenultimo(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim ind As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ind._corrigirUltimoItemComoDuplicacaoDoPenultimo(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' A thin wrapper that returns whatever date the DAL query produces for this user.
    ''' </summary>
    Friend Function _consultarDataUltimaNotaEmitida(ByVal CdPessoaUsuaria As Integer) As Date

        Dim ind As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Return ind._consultarDataUltimaNotaEmitida(BDados, CdPessoaUsuaria)

    End Function

    ''' <summary>
    ''' Returns one `VendaIntegracaoVO` per row of the DAL's sale query for a single note key, with
    ''' one object per item row. Columns use uppercase names, and each null becomes 0, an empty
    ''' string or Nothing according to the field. The reader is closed in Finally.
    ''' </summary>
    Friend Function _consultarVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of VendaIntegracaoVO)

        Dim ind As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim vendaIntegracao As New List(Of VendaIntegracaoVO)

        Try
            dr = ind._consultarVenda(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            While dr.Read
                Dim VendaItem As New VendaIntegracaoVO

                With VendaItem
                    If Not dr("NROPEDIDO") Is DBNull.Value Then
                        ' The order number is read as text and trimmed, so a padded value such as
                        ' "  123 " becomes "123". The null fallback here is 0, whereas
                        ' `_consultarNotaSaida` uses `String.Empty` for the same column.
                        .NroPedido = dr("NROPEDIDO").ToString.Trim
                    Else
                        .NroPedido = 0
                    End If

                    If Not dr("NROSERIE") Is DBNull.Value Then
                        ' Series number, cupom number and product code follow the same pattern:
                        ' the value is copied when present, and a text or zero default is used
                        ' when null.
                        .NroSerie = dr("NROSERIE")
                    Else
                        .NroSerie = String.Empty
                    End If

                    If Not dr("NROCUPOM") Is DBNull.Value Then
                        .NroCupom = dr("NROCUPOM")
                    Else
                        .NroCupom = 0
                    End If

                    If Not dr("CODPRODUTO") Is DBNull.Value Then
                        .CodProduto = dr("CODPRODUTO")
                    Else
                        .CodProduto = 0
                    End If

                    If Not dr("Id_Empresa") Is DBNull.Value Then
                        .IdEmpresa = dr("Id_Empresa")
                    Else
                        .IdEmpresa = 0
                    End If

                    If Not dr("VRVENDA") Is DBNull.Value Then
                        .VrVenda = dr("VRVENDA")
                    Else
                        .VrVenda = 0
                    End If

                    If Not dr("QTDE") Is DBNull.Value Then
                        .QtDe = dr("QTDE")
                    Else
                        .QtDe = 0
                    End If

                    If Not dr("PROMOCAO") Is DBNull.Value Then
                        .Promocao = dr("PROMOCAO")
                    Else
                        .Promocao = String.Empty
                    End If

                    If Not dr("DESCRICAO") Is DBNull.Value Then
                        .Descricao = dr("DESCRICAO")
                    Else
                        .Descricao = String.Empty
                    End If

                    If Not dr("UNIDADE") Is DBNull.Value Then
                        .Unidade = dr("UNIDADE")
                    Else
                        .Unidade = String.Empty
                    End If

                    If Not dr("ALIQUOTA") Is DBNull.Value Then
                        .Aliquota = dr("ALIQUOTA")
                    Else
                        .Aliquota = String.Empty
                    End If

                    ' A null sale date becomes `Date.MinValue`.
                    If Not dr("DTVENDA") Is DBNull.Value Then
                        .DtVenda = dr("DTVENDA")
                    Else
                        .DtVenda = Nothing
                    End If

                    If Not dr("OPERADOR") Is DBNull.Value Then
                        .Operador = dr("OPERADOR")
                    Else
                        .Operador = 0
                    End If

                    If Not dr("NROITEM") Is DBNull.Value Then
                        .NroItem = dr("NROITEM")
                    Else
                        .NroItem = 0
                    End If

                    If Not dr("CODDPTO") Is DBNull.Value Then
                        .CodDpto = dr("CODDPTO")
                    Else
                        .CodDpto = 0
                    End If

                    If Not dr("CODGRUPO") Is DBNull.Value Then
                        .CodGrupo = dr("CODGRUPO")
                    Else
                        .CodGrupo = 0
                    End If

                    If Not dr("CODSUBGRUPO") Is DBNull.Value Then
                        .CodSubGrupo = dr("CODSUBGRUPO")
                    Else
                        .CodSubGrupo = 0
                    End If

                    If Not dr("COMISSAO") Is DBNull.Value Then
                        .Comissao = dr("COMISSAO")
                    Else
                        .Comissao = 0
                    End If

                    If Not dr("CODVENDEDOR") Is DBNull.Value Then
                        .CodVendedor = dr("CODVENDEDOR")
                    Else
                        .CodVendedor = 0
                    End If

                    ' `DESC_ACRE` is read separately from `DESC_ACRE_MEDIO` and `DESC_ACRE_ITEM`
                    ' further down. Each of the three falls back to 0 on its own.
                    If Not dr("DESC_ACRE") Is DBNull.Value Then
                        .DescAcre = dr("DESC_ACRE")
                    Else
                        .DescAcre = 0
                    End If

                    If Not dr("PIS") Is DBNull.Value Then
                        .Pis = dr("PIS")
                    Else
                        .Pis = String.Empty
                    End If

                    If Not dr("CODPARCEIRO") Is DBNull.Value Then
                        .CodParceiro = dr("CODPARCEIRO")
                    Else
                        .CodParceiro = 0
                    End If

                    If Not dr("STATE") Is DBNull.Value Then
                        .State = dr("STATE")
                    Else
                        .State = String.Empty
                    End If

                    If Not dr("CCF") Is DBNull.Value Then
                        .Ccf = dr("CCF")
                    Else
                        .Ccf = 0
                    End If

                    If Not dr("CANCELADO") Is DBNull.Value Then
                        .Cancelado = dr("CANCELADO")
                    Else
                        .Cancelado = String.Empty
                    End If

                    If Not dr("TIPOCANC") Is DBNull.Value Then
                        .TipoCanc = dr("TIPOCANC")
                    Else
                        .TipoCanc = String.Empty
                    End If

                    If Not dr("RAZAO") Is DBNull.Value Then
                        .Razao = dr("RAZAO")
                    Else
                        .Razao = String.Empty
                    End If

                    If Not dr("IDPISCOFINS") Is DBNull.Value Then
                        .IdPisCofins = dr("IDPISCOFINS")
                    Else
                        .IdPisCofins = 0
                    End If

                    If Not dr("MARGEM_COMISSAO") Is DBNull.Value Then
                        .MargemComissao = dr("MARGEM_COMISSAO")
                    Else
                        .MargemComissao = 0
                    End If

                    If Not dr("QTDELIBAMBEV") Is DBNull.Value Then
                        .QtDelibAmbev = dr("QTDELIBAMBEV")
                    Else
                        .QtDelibAmbev = 0
                    End If

                    If Not dr("DESCLIBAMBEV") Is DBNull.Value Then
                        .DesclibAmbev = dr("DESCLIBAMBEV")
                    Else
                        .DesclibAmbev = 0
                    End If

                    If Not dr("CNPJ_CPF") Is DBNull.Value Then
                        .CnpjCpf = dr("CNPJ_CPF")
                    Else
                        .CnpjCpf = String.Empty
                    End If

                    If Not dr("NROCOMANDA") Is DBNull.Value Then
                        .NroComanda = dr("NROCOMANDA")
                    Else
                        .NroComanda = String.Empty
                    End If

                    ' `ID_CUPOM` and `ID_CUPOM_PROD` are mapped independently, and either one can
                    ' be 0 while the other has a value.
                    If Not dr("ID_CUPOM") Is DBNull.Value Then
                        .IdCupom = dr("ID_CUPOM")
                    Else
                        .IdCupom = 0
                    End If

                    If Not dr("ID_CUPOM_PROD") Is DBNull.Value Then
                        .IdCupomProd = dr("ID_CUPOM_PROD")
                    Else
                        .IdCupomProd = 0
                    End If

                    If Not dr("VRCUSTOREP") Is DBNull.Value Then
                        .VrCustoRep = dr("VRCUSTOREP")
                    Else
                        .VrCustoRep = 0
                    End If

                    If Not dr("IAT") Is DBNull.Value Then
                        .IAT = dr("IAT")
                    Else
                        .IAT = String.Empty
                    End If

                    If Not dr("VRCUSTO") Is DBNull.Value Then
                        .VrCusto = dr("VRCUSTO")
                    Else
                        .VrCusto = 0
                    End If


                    If Not dr("DESC_ACRE_MEDIO") Is DBNull.Value Then
                        .DescAcreMedio = dr("DESC_ACRE_MEDIO")
                    Else
                        .DescAcreMedio = 0
                    End If

                    If Not dr("DESC_ACRE_ITEM") Is DBNull.Value Then
                        .DescAcreItem = dr("DESC_ACRE_ITEM")
                    Else
                        .DescAcreItem = 0
                    End If

                    If Not dr("VENDA_NFC") Is DBNull.Value Then
                        .VendaNFC = dr("VENDA_NFC")
                    Else
                        .VendaNFC = String.Empty
                    End If

                    ' `CHAVE` is the last column mapped. A row missing any of the named columns
                    ' makes the indexer throw, and the exception is passed up through the Catch.
                    If Not dr("CHAVE") Is DBNull.Value Then
                        .Chave = dr("CHAVE")
                    Else
                        .Chave = String.Empty
                    End If

                End With

                ' Items are appended in query order, so callers see them in the sequence the DAL
                ' returned.
                vendaIntegracao.Add(VendaItem)

            End While

        Catch ex As Exception
            ' Rethrows after the Finally below has closed the reader.
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Returns an empty list when the note has no rows.
        Return vendaIntegracao

    End Function

    ''' <summary>
    ''' Returns `VendaNotaSaidaIntegracaoVO` objects built from the DAL's note query for one note
    ''' key. Each object holds header totals, status and protocol fields, dates, and the stored XML
    ''' decoded as text. The null handling and reader closing follow the same pattern as
    ''' `_consultarVenda`.
    ''' </summary>
    Friend Function _consultarNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of VendaNotaSaidaIntegracaoVO)

        Dim ind As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim vendaIntegracao As New List(Of VendaNotaSaidaIntegracaoVO)

        Try
            dr = ind._consultarNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            While dr.Read
                Dim VendaItem As New VendaNotaSaidaIntegracaoVO

                With VendaItem

                    If Not dr("CODNFC") Is DBNull.Value Then
                        .CODNFC = dr("CODNFC")
                    Else
                        .CODNFC = 0
                    End If

                    If Not dr("TIPO") Is DBNull.Value Then
                        .TIPO = dr("TIPO")
                    Else
                        .TIPO = String.Empty
                    End If

                    If Not dr("NRONF") Is DBNull.Value Then
                        .NRONF = dr("NRONF")
                    Else
                        .NRONF = String.Empty
                    End If

                    If Not dr("NROPEDIDO") Is DBNull.Value Then
                        ' Trimmed like the order number in `_consultarVenda`, but here a null
                        ' becomes an empty string instead of 0.
                        .NROPEDIDO = dr("NROPEDIDO").ToString.Trim
                    Else
                        .NROPEDIDO = String.Empty
                    End If

                    ' `DTEMISSAO`, `DTCADASTRO`, `DTHORASAIDA` and `DTPROCESSAMENTO` all become
                    ' `Date.MinValue` when null.
                    If Not dr("DTEMISSAO") Is DBNull.Value Then
                        .DTEMISSAO = dr("DTEMISSAO")
                    Else
                        .DTEMISSAO = Nothing
                    End If

                    ' The four totals (note, products, ICMS and discount) each default to 0
                    ' independently, so a partly null row can still produce a consistent object
                    ' with zeroed totals.
                    If Not dr("TOTALNF") Is DBNull.Value Then
                        .TOTALNF = dr("TOTALNF")
                    Else
                        .TOTALNF = 0
                    End If

                    If Not dr("TOTALPROD") Is DBNull.Value Then
                        .TOTALPROD = dr("TOTALPROD")
                    Else
                        .TOTALPROD = 0
                    End If

                    If Not dr("TOTALICM") Is DBNull.Value Then
                        .TOTALICM = dr("TOTALICM")
                    Else
                        .TOTALICM = 0
                    End If

                    If Not dr("TOTALDESC") Is DBNull.Value Then
                        .TOTALDESC = dr("TOTALDESC")
                    Else
                        .TOTALDESC = 0
                    End If

                    If Not dr("PROC") Is DBNull.Value Then
                        .PROC = dr("PROC")
                    Else
                        .PROC = String.Empty
                    End If

                    If Not dr("CANCELADA") Is DBNull.Value Then
                        .CANCELADA = dr("CANCELADA")
                    Else
                        .CANCELADA = String.Empty
                    End If

                    If Not dr("MODELO") Is DBNull.Value Then
                        .MODELO = dr("MODELO")
                    Else
                        .MODELO = 0
                    End If

                    If Not dr("SERIE") Is DBNull.Value Then
                        .SERIE = dr("SERIE")
                    Else
                        .SERIE = String.Empty
                    End If

                    If Not dr("IDEMPRESA") Is DBNull.Value Then
                        .IDEMPRESA = dr("IDEMPRESA")
                    Else
                        .IDEMPRESA = 0
                    End If

                    If Not dr("CHAVENFE") Is DBNull.Value Then
                        .CHAVENFE = dr("CHAVENFE")
                    Else
                        .CHAVENFE = String.Empty
                    End If

                    If Not dr("STATUSNFE") Is DBNull.Value Then
                        .STATUSNFE = dr("STATUSNFE")
                    Else
                        .STATUSNFE = String.Empty
                    End If

                    If Not dr("PROTOCOLO_NFE") Is DBNull.Value Then
                        .PROTOCOLO_NFE = dr("PROTOCOLO_NFE")
                    Else
                        .PROTOCOLO_NFE = String.Empty
                    End If

                    If Not dr("CODVENDEDOR") Is DBNull.Value Then
                        .CODVENDEDOR = dr("CODVENDEDOR")
                    Else
                        .CODVENDEDOR = 0
                    End If

                    If Not dr("DTCADASTRO") Is DBNull.Value Then
                        .DTCADASTRO = dr("DTCADASTRO")
                    Else
                        .DTCADASTRO = Nothing
                    End If

                    If Not dr("PROTOCOLO_CANCELAMENTO") Is DBNull.Value Then
                        .PROTOCOLO_CANCELAMENTO = dr("PROTOCOLO_CANCELAMENTO")
                    Else
                        .PROTOCOLO_CANCELAMENTO = String.Empty
                    End If

                    If Not dr("ARQUIVO_XML") Is DBNull.Value Then
                        ' The column value is converted to a byte array and decoded as UTF-8. A
                        ' value that is not a byte array fails that conversion at run time, and
                        ' the exception leaves through the Catch below.
                        .ARQUIVO_XML = System.Text.Encoding.UTF8.GetString(dr("ARQUIVO_XML"))
                    Else
                        .ARQUIVO_XML = String.Empty
                    End If

                    If Not dr("DTHORASAIDA") Is DBNull.Value Then
                        .DTHORASAIDA = dr("DTHORASAIDA")
                    Else
                        .DTHORASAIDA = Nothing
                    End If

                    If Not dr("CHAVE") Is DBNull.Value Then
                        .CHAVE = dr("CHAVE")
                    Else
                        .CHAVE = String.Empty
                    End If

                    If Not dr("DTPROCESSAMENTO") Is DBNull.Value Then
                        .DTPROCESSAMENTO = dr("DTPROCESSAMENTO")
                    Else
                        .DTPROCESSAMENTO = Nothing
                    End If

                    ' The payment indicator falls back to 0 when null.
                    If Not dr("IND_PGTO") Is DBNull.Value Then
                        .IND_PGTO = dr("IND_PGTO")
                    Else
                        .IND_PGTO = 0
                    End If

                End With

                ' One object is added per returned row, in query order.
                vendaIntegracao.Add(VendaItem)

            End While

        Catch ex As Exception
            ' Rethrows the same exception. The reader is still closed in Finally.
            Throw ex
        Finally
            ' Closing here releases the reader even if the XML decoding or any column read threw
            ' partway through a row.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Returns an empty list when the query yields no rows.
        Return vendaIntegracao

    End Function

End Class
