' Reads one NotaSaida record by its three-part key and copies every column of the returned row
' into a new NotaSaidaBO. Obter checks the key, opens the shared BDados connection, checks the
' "Consultar" permission, gets a reader from the data-access object built by FabricaDeDados, and
' maps the first row field by field. Database nulls become type defaults. The connection is closed
' in Finally on every path, so the caller gets either a filled object or Nothing when no row
' matches. BDados serves both as the connection for the query and as the argument given to the new
' object's constructor.
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBP

    ''' <summary>
    ''' Recupera registro da tabela NotaSaida
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As NotaSaidaBO
        ' The parts are joined with And, so this throws only when all three key parts are zero. A
        ' call such as (0, 0, 15) passes the guard and goes on to the query. The parameters are
        ' ByRef, but nothing in this method assigns them, so the caller's variables come back
        ' unchanged.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0 Then Throw New System.Exception("Erro na consulta da NotaSaida, não foi informado o código para pesquisa")

        ' The data-access object is obtained through the INotaSaidaDAL interface from the factory,
        ' so this method never names a concrete implementation. It only calls _obter on it.
        Dim _dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ' Starting at Nothing lets the Finally block tell whether a reader was ever obtained. An
        ' open failure or a permission denial happens before _obter returns, and leaves dr unset.
        Dim dr As Common.DbDataReader = Nothing
        ' Stays Nothing unless a row is read. That Nothing is the value returned for "not found",
        ' so callers must test for it instead of expecting an exception.
        Dim _Nota As NotaSaidaBO = Nothing
        Try
            ' The connection is opened before the permission check, and both sit inside Try. A
            ' denied permission or any later failure therefore still reaches FecharConexao in
            ' Finally.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The open BDados is passed together with the three key values. The query and its
            ' column list live in the data-access layer, and every column name read below must
            ' exist in the reader it returns.
            dr = _dal._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Only the first row is consumed. If the query returned several rows for this key, the
            ' rest are ignored. If it returned none, the block is skipped and the method returns
            ' Nothing.
            If dr.Read Then
                ' The new object receives the same BDados instance used for the query.
                Dim _NovaNota As New NotaSaidaBO(BDados)
                With _NovaNota
                    ' Every assignment below follows one pattern. A DBNull column gets a fixed
                    ' default (0, 0D, String.Empty, False or Nothing); any other value is assigned
                    ' from Object through Visual Basic's implicit conversion. For example, a null
                    ' Cd_Caixa gives CdCaixa = 0. A column name absent from the reader makes
                    ' dr.Item throw, which aborts the whole mapping.
                    If Not dr.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = dr.Item("Cd_Caixa") Else .CdCaixa = 0
                    ' Cd_Cfop is treated as text, so its null default is String.Empty rather than
                    ' 0.
                    If Not dr.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = dr.Item("Cd_Cfop") Else .CdCfop = String.Empty
                    If Not dr.Item("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = dr.Item("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If Not dr.Item("Cd_Operacao") Is DBNull.Value Then .CdOperacao = dr.Item("Cd_Operacao") Else .CdOperacao = 0
                    If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = dr.Item("Cd_Pessoa") Else .CdPessoa = 0
                    ' CdPessoaUsuaria is taken from the row, not from the parameter. The object
                    ' reflects what the database returned for this key.
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr.Item("Cd_SequencialNota") Is DBNull.Value Then .CdSequencialNota = dr.Item("Cd_SequencialNota") Else .CdSequencialNota = 0
                    If Not dr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = dr.Item("Cd_TipoNF") Else .CdTipoNF = 0
                    If Not dr.Item("Cd_Transportador") Is DBNull.Value Then .CdTransportador = dr.Item("Cd_Transportador") Else .CdTransportador = 0
                    If Not dr.Item("Cd_CartaoFidelidade") Is DBNull.Value Then .CdCartaoFidelidade = dr.Item("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = 0
                    If Not dr.Item("Cd_TipoVenda") Is DBNull.Value Then .CdTipoVenda = dr.Item("Cd_TipoVenda") Else .CdTipoVenda = 0
                    If Not dr.Item("Cd_Vendedor") Is DBNull.Value Then .CdVendedor = dr.Item("Cd_Vendedor") Else .CdVendedor = 0
                    ' Id_Empenho and Cd_Veiculo are mapped as text even though their prefixes
                    ' resemble the numeric code columns. Their null default is therefore
                    ' String.Empty.
                    If Not dr.Item("Id_Empenho") Is DBNull.Value Then .IdEmpenho = dr.Item("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not dr.Item("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = dr.Item("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not dr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = dr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty
                    If Not dr.Item("Ds_ChaveNfeOrigem") Is DBNull.Value Then .DsChaveNfeOrigem = dr.Item("Ds_ChaveNfeOrigem") Else .DsChaveNfeOrigem = String.Empty
                    If Not dr.Item("Ds_ImpostoIBPT") Is DBNull.Value Then .DsImpostoIBPT = dr.Item("Ds_ImpostoIBPT") Else .DsImpostoIBPT = String.Empty
                    If Not dr.Item("Ds_LoteSefaz") Is DBNull.Value Then .DsLoteSefaz = dr.Item("Ds_LoteSefaz") Else .DsLoteSefaz = String.Empty
                    If Not dr.Item("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = dr.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not dr.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = dr.Item("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
                    If Not dr.Item("Ds_ProtocoloNfe") Is DBNull.Value Then .DsProtocoloNfe = dr.Item("Ds_ProtocoloNfe") Else .DsProtocoloNfe = String.Empty
                    ' For date columns, a null assigns Nothing, which becomes the default of the
                    ' property's type. For a plain Date that is Date.MinValue, so callers that
                    ' test for "no date" must compare against that value.
                    If Not dr.Item("Dt_Emissao") Is DBNull.Value Then .dtEmissao = dr.Item("Dt_Emissao") Else .dtEmissao = Nothing
                    If Not dr.Item("Dt_Saida") Is DBNull.Value Then .DtSaida = dr.Item("Dt_Saida") Else .DtSaida = Nothing
                    If Not dr.Item("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = dr.Item("Dt_Vencimento") Else .DtVencimento = Nothing
                    ' Boolean flags default to False on null. A stored value is converted
                    ' implicitly, so the column must hold something convertible to Boolean.
                    If Not dr.Item("Fl_FatUnicoCupom") Is DBNull.Value Then .FlFatUnicoCupom = dr.Item("Fl_FatUnicoCupom") Else .FlFatUnicoCupom = False
                    If Not dr.Item("Fl_FatVariosCupons") Is DBNull.Value Then .FlFatVariosCupons = dr.Item("Fl_FatVariosCupons") Else .FlFatVariosCupons = False
                    If Not dr.Item("Fl_NfServicosDeCupom") Is DBNull.Value Then .FlNfServicosDeCupom = dr.Item("Fl_NfServicosDeCupom") Else .FlNfServicosDeCupom = False
                    If Not dr.Item("Hr_Emissao") Is DBNull.Value Then .HrEmissao = dr.Item("Hr_Emissao") Else .HrEmissao = String.Empty
                    If Not dr.Item("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = dr.Item("Ic_Cancelada") Else .IcCancelada = False
                    If Not dr.Item("Ic_Concluido") Is DBNull.Value Then .IcConcluido = dr.Item("Ic_Concluido") Else .IcConcluido = False
                    ' Unlike the other Ic_ flags, IcDestacadoIcmsST defaults to the number 0, not
                    ' False. It pairs with the text column Ds_DestacadoIcmsST mapped further down.
                    If Not dr.Item("Ic_DestacadoIcmsST") Is DBNull.Value Then .IcDestacadoIcmsST = dr.Item("Ic_DestacadoIcmsST") Else .IcDestacadoIcmsST = 0
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr.Item("Nm_IdCliente") Is DBNull.Value Then .NmIdCliente = dr.Item("Nm_IdCliente") Else .NmIdCliente = String.Empty
                    If Not dr.Item("Nm_Observacao") Is DBNull.Value Then .NmObservacao = dr.Item("Nm_Observacao") Else .NmObservacao = String.Empty
                    If Not dr.Item("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = dr.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not dr.Item("No_CupomFinal") Is DBNull.Value Then .NoCupomFinal = dr.Item("No_CupomFinal") Else .NoCupomFinal = 0
                    If Not dr.Item("No_Km") Is DBNull.Value Then .NoKm = dr.Item("No_Km") Else .NoKm = 0
                    If Not dr.Item("No_Nota") Is DBNull.Value Then .NoNota = dr.Item("No_Nota") Else .NoNota = 0
                    If Not dr.Item("No_StatusNFe") Is DBNull.Value Then .NoStatusNFe = dr.Item("No_StatusNFe") Else .NoStatusNFe = 0
                    ' Rates and monetary values use the 0D Decimal literal as their null default.
                    ' Decimal precision is kept when the column is absent.
                    If Not dr.Item("Tx_Iss") Is DBNull.Value Then .TxIss = dr.Item("Tx_Iss") Else .TxIss = 0D
                    If Not dr.Item("Vl_Acrescimo") Is DBNull.Value Then .VlAcrescimo = dr.Item("Vl_Acrescimo") Else .VlAcrescimo = 0D
                    If Not dr.Item("Vl_BasCalIcms") Is DBNull.Value Then .VlBasCalIcms = dr.Item("Vl_BasCalIcms") Else .VlBasCalIcms = 0D
                    If Not dr.Item("Vl_BasCalIcmsST") Is DBNull.Value Then .VlBasCalIcmsST = dr.Item("Vl_BasCalIcmsST") Else .VlBasCalIcmsST = 0D
                    If Not dr.Item("Vl_BasCalIss") Is DBNull.Value Then .VlBasCalIss = dr.Item("Vl_BasCalIss") Else .VlBasCalIss = 0D
                    If Not dr.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then .VlBaseCalculoIcmsStAnterior = dr.Item("Vl_BaseCalculoIcmsStAnterior") Else .VlBaseCalculoIcmsStAnterior = 0D
                    If Not dr.Item("Vl_Desconto") Is DBNull.Value Then .VlDesconto = dr.Item("Vl_Desconto") Else .VlDesconto = 0D
                    If Not dr.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = dr.Item("Vl_Frete") Else .VlFrete = 0D
                    If Not dr.Item("Vl_Icms") Is DBNull.Value Then .VlIcms = dr.Item("Vl_Icms") Else .VlIcms = 0D
                    If Not dr.Item("Vl_IcmsST") Is DBNull.Value Then .VlIcmsST = dr.Item("Vl_IcmsST") Else .VlIcmsST = 0D
                    If Not dr.Item("Vl_IcmsStAnterior") Is DBNull.Value Then .VlIcmsStAnterior = dr.Item("Vl_IcmsStAnterior") Else .VlIcmsStAnterior = 0D
                    If Not dr.Item("Vl_IPI") Is DBNull.Value Then .VlIPI = dr.Item("Vl_IPI") Else .VlIPI = 0D
                    If Not dr.Item("Vl_Isentas") Is DBNull.Value Then .VlIsentas = dr.Item("Vl_Isentas") Else .VlIsentas = 0D
                    If Not dr.Item("Vl_Iss") Is DBNull.Value Then .VlIss = dr.Item("Vl_Iss") Else .VlIss = 0D
                    If Not dr.Item("Vl_IssRetido") Is DBNull.Value Then .VlIssRetido = dr.Item("Vl_IssRetido") Else .VlIssRetido = 0D
                    If Not dr.Item("Vl_OutrasDespesas") Is DBNull.Value Then .VlOutrasDespesas = dr.Item("Vl_OutrasDespesas") Else .VlOutrasDespesas = 0D
                    If Not dr.Item("Vl_Seguro") Is DBNull.Value Then .VlSeguro = dr.Item("Vl_Seguro") Else .VlSeguro = 0D
                    If Not dr.Item("Vl_SubTrib") Is DBNull.Value Then .VlSubTrib = dr.Item("Vl_SubTrib") Else .VlSubTrib = 0D
                    If Not dr.Item("Vl_Total") Is DBNull.Value Then .VlTotal = dr.Item("Vl_Total") Else .VlTotal = 0D
                    If Not dr.Item("Vl_TotalLiquido") Is DBNull.Value Then .VlTotalLiquido = dr.Item("Vl_TotalLiquido") Else .VlTotalLiquido = 0D
                    If Not dr.Item("Vl_TotProd") Is DBNull.Value Then .VlTotProd = dr.Item("Vl_TotProd") Else .VlTotProd = 0D
                    If Not dr.Item("Vl_TotSer") Is DBNull.Value Then .VlTotSer = dr.Item("Vl_TotSer") Else .VlTotSer = 0D
                    ' The Ds_ and Nm_ text columns from here on come from the same reader row as
                    ' the stored fields. They default to String.Empty, so a missing description
                    ' never yields Nothing.
                    If Not dr.Item("Ds_Operacao") Is DBNull.Value Then .DsOperacao = dr.Item("Ds_Operacao") Else .DsOperacao = String.Empty
                    If Not dr.Item("Ds_DestacadoIcmsST") Is DBNull.Value Then .DsDestacadoIcmsST = dr.Item("Ds_DestacadoIcmsST") Else .DsDestacadoIcmsST = String.Empty
                    If Not dr.Item("Ds_StatusNFe") Is DBNull.Value Then .DsStatusNFe = dr.Item("Ds_StatusNFe") Else .DsStatusNFe = String.Empty
                    If Not dr.Item("Ds_Abertura") Is DBNull.Value Then .DsAbertura = dr.Item("Ds_Abertura") Else .DsAbertura = String.Empty
                    If Not dr.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = dr.Item("No_Sequencial") Else .NoSequencial = String.Empty
                    If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = dr.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = dr.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If Not dr.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = dr.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If Not dr.Item("Dt_LimiteTransmissaoNf") Is DBNull.Value Then .DtLimiteTransmissaoNf = dr.Item("Dt_LimiteTransmissaoNf") Else .DtLimiteTransmissaoNf = Nothing
                    If Not dr.Item("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = dr.Item("Dt_Faturamento") Else .DtFaturamento = Nothing
                    If Not dr.Item("Ds_SerieComputador") Is DBNull.Value Then .DsSerieComputador = dr.Item("Ds_SerieComputador") Else .DsSerieComputador = String.Empty
                    ' CdCaixaOrigem is filled independently of CdCaixa above. Each has its own
                    ' null default of 0.
                    If Not dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = dr.Item("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0
                    If Not dr.Item("Ic_FazerEntrega") Is DBNull.Value Then .IcFazerEntrega = dr.Item("Ic_FazerEntrega") Else .IcFazerEntrega = False
                    If Not dr.Item("No_AndamentoEntrega") Is DBNull.Value Then .NoAndamentoEntrega = dr.Item("No_AndamentoEntrega") Else .NoAndamentoEntrega = 0
                    If Not dr.Item("Nm_Transportador") Is DBNull.Value Then .NmTransportador = dr.Item("Nm_Transportador") Else .NmTransportador = String.Empty
                    If Not dr.Item("Nm_Bairro") Is DBNull.Value Then .NmBairro = dr.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    ' NoSenhaChamadaCliente defaults to 0 on null, and 0 cannot be told apart from
                    ' a stored zero.
                    If Not dr.Item("No_SenhaChamadaCliente") Is DBNull.Value Then .NoSenhaChamadaCliente = dr.Item("No_SenhaChamadaCliente") Else .NoSenhaChamadaCliente = 0
                    If Not dr.Item("Vl_Entrega") Is DBNull.Value Then .VlEntrega = dr.Item("Vl_Entrega") Else .VlEntrega = 0D
                    If Not dr.Item("Tx_Desconto") Is DBNull.Value Then .TxDesconto = dr.Item("Tx_Desconto") Else .TxDesconto = 0D
                    If Not dr.Item("Ic_ParaViagem") Is DBNull.Value Then .IcParaViagem = dr.Item("Ic_ParaViagem") Else .IcParaViagem = False
                    If Not dr.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = dr.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    ' DsXML is the one text field here whose null default is Nothing instead of
                    ' String.Empty. Code reading it must check for Nothing before using string
                    ' members.
                    If Not dr.Item("Ds_XML") Is DBNull.Value Then .DsXML = dr.Item("Ds_XML") Else .DsXML = Nothing
                    If Not dr.Item("Ic_Faturado") Is DBNull.Value Then .IcFaturado = dr.Item("Ic_Faturado") Else .IcFaturado = False
                    If Not dr.Item("Ds_MesAnoReferencia") Is DBNull.Value Then .DsMesAnoReferencia = dr.Item("Ds_MesAnoReferencia") Else .DsMesAnoReferencia = String.Empty
                    If Not dr.Item("Dt_EfetuadoFaturamento") Is DBNull.Value Then .DtEfetuadoFaturamento = dr.Item("Dt_EfetuadoFaturamento") Else .DtEfetuadoFaturamento = Nothing
                    If Not dr.Item("No_KmAnterior") Is DBNull.Value Then .NoKmAnterior = dr.Item("No_KmAnterior") Else .NoKmAnterior = 0
                    ' QtMediaKmPorLitro and QtKmRodado use the integer literal 0 as default, which
                    ' is then converted to whatever numeric type the property declares.
                    If Not dr.Item("Qt_MediaKmPorLitro") Is DBNull.Value Then .QtMediaKmPorLitro = dr.Item("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = 0
                    If Not dr.Item("Qt_KmRodado") Is DBNull.Value Then .QtKmRodado = dr.Item("Qt_KmRodado") Else .QtKmRodado = 0
                    If Not dr.Item("No_Requisicao") Is DBNull.Value Then .NoRequisicao = dr.Item("No_Requisicao") Else .NoRequisicao = 0
                    If Not dr.Item("Nm_Motorista") Is DBNull.Value Then .NmMotorista = dr.Item("Nm_Motorista") Else .NmMotorista = String.Empty
                    If Not dr.Item("Ds_Pedido") Is DBNull.Value Then .DsPedido = dr.Item("Ds_Pedido") Else .DsPedido = String.Empty


                    ' The mapping continues after the blank lines with the same null-to-default
                    ' pattern. Any column added here must also be present in the reader that
                    ' _obter returns.
                    If Not dr.Item("Nm_Computador") Is DBNull.Value Then .NmComputador = dr.Item("Nm_Computador") Else .NmComputador = String.Empty
                    If Not dr.Item("Nm_PessoaCaixa") Is DBNull.Value Then .NmPessoaCaixa = dr.Item("Nm_PessoaCaixa") Else .NmPessoaCaixa = String.Empty
                    If Not dr.Item("Nm_ClienteVeiculo") Is DBNull.Value Then .NmClienteVeiculo = dr.Item("Nm_ClienteVeiculo") Else .NmClienteVeiculo = String.Empty
                    If Not dr.Item("Ds_TipoNF") Is DBNull.Value Then .DsTipoNF = dr.Item("Ds_TipoNF") Else .DsTipoNF = String.Empty
                    ' DtVencimentoContaAReceber is read from the row the same way as DtVencimento.
                    ' A null again leaves the default of the property's date type.
                    If Not dr.Item("Dt_VencimentoContaAReceber") Is DBNull.Value Then .DtVencimentoContaAReceber = dr.Item("Dt_VencimentoContaAReceber") Else .DtVencimentoContaAReceber = Nothing
                    If Not dr.Item("Nm_PessoaVendedor") Is DBNull.Value Then .NmPessoaVendedor = dr.Item("Nm_PessoaVendedor") Else .NmPessoaVendedor = String.Empty
                    If Not dr.Item("Dt_Abertura") Is DBNull.Value Then .DtAbertura = dr.Item("Dt_Abertura") Else .DtAbertura = Nothing
                    If Not dr.Item("No_ModalidadeDoFrete") Is DBNull.Value Then .NoModalidadeDoFrete = dr.Item("No_ModalidadeDoFrete") Else .NoModalidadeDoFrete = 0
                    If Not dr.Item("Ds_EspecieDoVolumeTransportado") Is DBNull.Value Then .DsEspecieDoVolumeTransportado = dr.Item("Ds_EspecieDoVolumeTransportado") Else .DsEspecieDoVolumeTransportado = String.Empty
                    If Not dr.Item("Qt_VolumeTransportado") Is DBNull.Value Then .QtVolumeTransportado = dr.Item("Qt_VolumeTransportado") Else .QtVolumeTransportado = 0
                    ' Both weights default to 0D, keeping them Decimal when the column is null.
                    If Not dr.Item("Qt_PesoLiquido") Is DBNull.Value Then .QtPesoLiquido = dr.Item("Qt_PesoLiquido") Else .QtPesoLiquido = 0D
                    If Not dr.Item("Qt_PesoBruto") Is DBNull.Value Then .QtPesoBruto = dr.Item("Qt_PesoBruto") Else .QtPesoBruto = 0D
                    If Not dr.Item("Ds_ChaveDaNotaSubstituta") Is DBNull.Value Then .DsChaveDaNotaSubstituta = dr.Item("Ds_ChaveDaNotaSubstituta") Else .DsChaveDaNotaSubstituta = String.Empty
                    If Not dr.Item("Cd_Destinatario") Is DBNull.Value Then .CdDestinatario = dr.Item("Cd_Destinatario") Else .CdDestinatario = 0
                    If Not dr.Item("Qt_ItensNota") Is DBNull.Value Then .QtItensNota = dr.Item("Qt_ItensNota") Else .QtItensNota = 0
                    If Not dr.Item("No_AndamentoVenda") Is DBNull.Value Then .NoAndamentoVenda = dr.Item("No_AndamentoVenda") Else .NoAndamentoVenda = 0
                    ' This is the last column mapped. After it, every property assigned in this
                    ' block holds either the row value or its default.
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' The object is published to _Nota only after every column has been copied. If a
                ' conversion fails partway through, the exception leaves before this line, and a
                ' half-filled object is never returned.
                _Nota = _NovaNota
            End If
        Catch ex As Exception
            ' Any failure from opening, the permission check, the query or the mapping goes to the
            ' caller after the Finally block has run.
            Throw ex
        Finally
            ' Finally runs on success, on not-found and on exception alike, so the shared
            ' connection is never left open by this method.
            BDados.FecharConexao()
            ' The Nothing test is needed because dr is still unset when the failure happens before
            ' _obter returns, for example on a permission denial.
            If Not dr Is Nothing Then dr.Close()
        End Try

        ' Returns the filled object when a row was found, or Nothing when the reader had no rows.
        Return _Nota

    End Function

End Class
