' Builds the SQL Server commands behind the INotaSaidaDAL implementation: insert, update and
' delete, plus two PAF checksum commands. Each method takes its SQL text from a matching shared
' function of NotaSaidaDALSQL and binds it to the caller's connection. It then declares typed
' parameters whose SourceColumn equals the column name, so a DataAdapter can fill each value from
' the DataRow column of that name. No method opens the connection, assigns values or executes
' anything. The caller owns the connection, the command's lifetime and any transaction.
Imports System.Data.SqlClient

Partial Public Class NotaSaidaDALSqlServer
Implements INotaSaidaDAL

#Region "Comandos"

    ''' <summary>
    ''' Returns the insert command with one parameter per column written by the SQL from
    ''' NotaSaidaDALSQL._consultarSQLInsert. SqlClient binds parameters by name, so their order here
    ''' does not matter. However, every placeholder in that SQL must have a parameter of the same
    ''' name, or SQL Server reports an undeclared variable when the command runs. A new column
    ''' therefore needs a line here, the same line in _consultarComandoAtualizar, and a change to
    ''' the SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = NotaSaidaDALSQL._consultarSQLInsert()

        ' The cast throws InvalidCastException if the connection is not a SqlConnection. The
        ' command only references the connection, which may still be closed. A caller that has
        ' begun a SqlTransaction on it must set the command's Transaction before executing, or
        ' SqlClient refuses to run it.
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        ' The fourth argument sets SourceColumn, which is what lets a DataAdapter copy the row's
        ' "Cd_PessoaUsuaria" value into this parameter on each row it processes. For fixed-length
        ' types such as Int, DateTime and Bit, the size argument has no effect on what is sent.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        comando.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        ' For VarChar parameters the size is the maximum sent. A longer string is cut to that
        ' length before reaching the server; here a CFOP value of 9 characters would arrive as its
        ' first 7.
        comando.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 7, "Cd_Cfop")
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_SequencialNota", SqlDbType.Int, 10, "Cd_SequencialNota")
        comando.Parameters.Add("@Cd_Transportador", SqlDbType.Int, 10, "Cd_Transportador")
        comando.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Cd_Vendedor", SqlDbType.Int, 10, "Cd_Vendedor")
        comando.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        comando.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        comando.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 50, "Ds_ChaveNfe")
        comando.Parameters.Add("@Ds_ChaveNfeOrigem", SqlDbType.VarChar, 44, "Ds_ChaveNfeOrigem")
        comando.Parameters.Add("@Ds_ImpostoIBPT", SqlDbType.VarChar, 250, "Ds_ImpostoIBPT")
        comando.Parameters.Add("@Ds_LoteSefaz", SqlDbType.VarChar, 30, "Ds_LoteSefaz")
        comando.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        comando.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        comando.Parameters.Add("@Ds_ProtocoloNfe", SqlDbType.VarChar, 30, "Ds_ProtocoloNfe")
        ' DateTime parameters carry both date and time. Hr_Emissao is stored separately below as
        ' an 8-character string.
        comando.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        comando.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        comando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        ' Bit parameters take Boolean values from the row; a DBNull in the column is passed
        ' through as SQL NULL.
        comando.Parameters.Add("@Fl_FatUnicoCupom", SqlDbType.Bit, 6, "Fl_FatUnicoCupom")
        comando.Parameters.Add("@Fl_FatVariosCupons", SqlDbType.Bit, 6, "Fl_FatVariosCupons")
        comando.Parameters.Add("@Fl_NfServicosDeCupom", SqlDbType.Bit, 6, "Fl_NfServicosDeCupom")
        comando.Parameters.Add("@Hr_Emissao", SqlDbType.VarChar, 8, "Hr_Emissao")
        comando.Parameters.Add("@Ic_Cancelada", SqlDbType.Bit, 6, "Ic_Cancelada")
        comando.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        comando.Parameters.Add("@Ic_DestacadoIcmsST", SqlDbType.Int, 10, "Ic_DestacadoIcmsST")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_IdCliente", SqlDbType.VarChar, 60, "Nm_IdCliente")
        comando.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 5000, "Nm_Observacao")
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        comando.Parameters.Add("@No_CupomFinal", SqlDbType.Int, 10, "No_CupomFinal")
        comando.Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
        comando.Parameters.Add("@No_StatusNFe", SqlDbType.Int, 10, "No_StatusNFe")
        ' Decimal parameters are declared with a size but no Precision or Scale. How the value is
        ' rounded on storage therefore depends on the column definition used by the SQL text.
        comando.Parameters.Add("@Tx_Iss", SqlDbType.Decimal, 15, "Tx_Iss")
        comando.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
        comando.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        comando.Parameters.Add("@Vl_BasCalIcmsST", SqlDbType.Decimal, 15, "Vl_BasCalIcmsST")
        comando.Parameters.Add("@Vl_BasCalIss", SqlDbType.Decimal, 15, "Vl_BasCalIss")
        comando.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        comando.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        comando.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        comando.Parameters.Add("@Vl_IcmsST", SqlDbType.Decimal, 15, "Vl_IcmsST")
        comando.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        comando.Parameters.Add("@Vl_IPI", SqlDbType.Decimal, 15, "Vl_IPI")
        comando.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        comando.Parameters.Add("@Vl_Iss", SqlDbType.Decimal, 15, "Vl_Iss")
        comando.Parameters.Add("@Vl_IssRetido", SqlDbType.Decimal, 15, "Vl_IssRetido")
        comando.Parameters.Add("@Vl_OutrasDespesas", SqlDbType.Decimal, 15, "Vl_OutrasDespesas")
        comando.Parameters.Add("@Vl_Seguro", SqlDbType.Decimal, 15, "Vl_Seguro")
        comando.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        comando.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        comando.Parameters.Add("@Vl_TotalLiquido", SqlDbType.Decimal, 15, "Vl_TotalLiquido")
        comando.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        comando.Parameters.Add("@Vl_TotSer", SqlDbType.Decimal, 15, "Vl_TotSer")
        comando.Parameters.Add("@Dt_LimiteTransmissaoNf", SqlDbType.DateTime, 15, "Dt_LimiteTransmissaoNf")
        ' SqlDbType.Date sends only the date part, so a DataRow value of 15:30 on a given day is
        ' stored as that day with no time. Dt_LimiteTransmissaoNf above, as DateTime, keeps its
        ' time.
        comando.Parameters.Add("@Dt_Faturamento", SqlDbType.Date, 15, "Dt_Faturamento")
        comando.Parameters.Add("@Ds_SerieComputador", SqlDbType.VarChar, 50, "Ds_SerieComputador")
        comando.Parameters.Add("@No_AndamentoVenda", SqlDbType.Int, 10, "No_AndamentoVenda")
        comando.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        comando.Parameters.Add("@Ic_FazerEntrega", SqlDbType.Bit, 6, "Ic_FazerEntrega")
        comando.Parameters.Add("@No_AndamentoEntrega", SqlDbType.Int, 10, "No_AndamentoEntrega")
        comando.Parameters.Add("@No_SenhaChamadaCliente", SqlDbType.Int, 10, "No_SenhaChamadaCliente")
        ' Vl_Entrega is the one Decimal here declared with size 10 rather than 15. The same
        ' difference appears in the update command, so keep them matched if either changes.
        comando.Parameters.Add("@Vl_Entrega", SqlDbType.Decimal, 10, "Vl_Entrega")
        comando.Parameters.Add("@Tx_Desconto", SqlDbType.Decimal, 15, "Tx_Desconto")
        comando.Parameters.Add("@Ic_ParaViagem", SqlDbType.Bit, 6, "Ic_ParaViagem")
        comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        ' The size Integer.MaxValue lets the whole byte array in the Ds_XML column be sent without
        ' being cut at 8000 bytes. The row value must therefore be a Byte() or DBNull, not a
        ' string.
        comando.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        comando.Parameters.Add("@Ic_Faturado", SqlDbType.Bit, 6, "Ic_Faturado")
        comando.Parameters.Add("@Ds_MesAnoReferencia", SqlDbType.VarChar, 7, "Ds_MesAnoReferencia")
        comando.Parameters.Add("@Dt_EfetuadoFaturamento", SqlDbType.Date, 15, "Dt_EfetuadoFaturamento")
        comando.Parameters.Add("@No_KmAnterior", SqlDbType.Int, 10, "No_KmAnterior")
        comando.Parameters.Add("@Qt_MediaKmPorLitro", SqlDbType.Decimal, 15, "Qt_MediaKmPorLitro")
        comando.Parameters.Add("@Qt_KmRodado", SqlDbType.Decimal, 15, "Qt_KmRodado")
        comando.Parameters.Add("@No_Requisicao", SqlDbType.Int, 10, "No_Requisicao")
        comando.Parameters.Add("@Nm_Motorista", SqlDbType.VarChar, 100, "Nm_Motorista")
        comando.Parameters.Add("@Ds_Pedido", SqlDbType.VarChar, 30, "Ds_Pedido")
        comando.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        comando.Parameters.Add("@No_ModalidadeDoFrete", SqlDbType.Int, 10, "No_ModalidadeDoFrete")
        comando.Parameters.Add("@Ds_EspecieDoVolumeTransportado", SqlDbType.VarChar, 60, "Ds_EspecieDoVolumeTransportado")
        ' Qt_VolumeTransportado is the only BigInt parameter, so the row value must fit a 64-bit
        ' integer.
        comando.Parameters.Add("@Qt_VolumeTransportado", SqlDbType.BigInt, 15, "Qt_VolumeTransportado")
        comando.Parameters.Add("@Qt_PesoLiquido", SqlDbType.Decimal, 15, "Qt_PesoLiquido")
        comando.Parameters.Add("@Qt_PesoBruto", SqlDbType.Decimal, 15, "Qt_PesoBruto")
        comando.Parameters.Add("@Ds_ChaveDaNotaSubstituta", SqlDbType.VarChar, 44, "Ds_ChaveDaNotaSubstituta")
        comando.Parameters.Add("@Cd_Destinatario", SqlDbType.Int, 10, "Cd_Destinatario")

        ' The command is handed back unexecuted with empty parameter values. Disposal falls to the
        ' caller; the connection itself is not disposed by disposing the command.
        Return comando
    End Function

    ''' <summary>
    ''' Returns the update command for the SQL from NotaSaidaDALSQL._consultarSQLUpdate. Its
    ''' parameter list is identical, name for name and size for size, to the insert command. The
    ''' same DataRow can therefore feed either command, and the SQL's WHERE clause must be written
    ''' with these same names, as no separate original-value parameters are declared.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = NotaSaidaDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        ' Cd_PessoaUsuaria, Cd_TipoNF and No_Nota are the three columns that the delete and PAF
        ' checksum commands below use to identify a single record. The update SQL can locate its
        ' row through these same parameters.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        comando.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        comando.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 7, "Cd_Cfop")
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_SequencialNota", SqlDbType.Int, 10, "Cd_SequencialNota")
        comando.Parameters.Add("@Cd_Transportador", SqlDbType.Int, 10, "Cd_Transportador")
        comando.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Cd_Vendedor", SqlDbType.Int, 10, "Cd_Vendedor")
        comando.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        comando.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        comando.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 50, "Ds_ChaveNfe")
        comando.Parameters.Add("@Ds_ChaveNfeOrigem", SqlDbType.VarChar, 44, "Ds_ChaveNfeOrigem")
        comando.Parameters.Add("@Ds_ImpostoIBPT", SqlDbType.VarChar, 250, "Ds_ImpostoIBPT")
        comando.Parameters.Add("@Ds_LoteSefaz", SqlDbType.VarChar, 30, "Ds_LoteSefaz")
        comando.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        comando.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        comando.Parameters.Add("@Ds_ProtocoloNfe", SqlDbType.VarChar, 30, "Ds_ProtocoloNfe")
        comando.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        comando.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        comando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        comando.Parameters.Add("@Fl_FatUnicoCupom", SqlDbType.Bit, 6, "Fl_FatUnicoCupom")
        comando.Parameters.Add("@Fl_FatVariosCupons", SqlDbType.Bit, 6, "Fl_FatVariosCupons")
        comando.Parameters.Add("@Fl_NfServicosDeCupom", SqlDbType.Bit, 6, "Fl_NfServicosDeCupom")
        comando.Parameters.Add("@Hr_Emissao", SqlDbType.VarChar, 8, "Hr_Emissao")
        comando.Parameters.Add("@Ic_Cancelada", SqlDbType.Bit, 6, "Ic_Cancelada")
        comando.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        comando.Parameters.Add("@Ic_DestacadoIcmsST", SqlDbType.Int, 10, "Ic_DestacadoIcmsST")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_IdCliente", SqlDbType.VarChar, 60, "Nm_IdCliente")
        comando.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 5000, "Nm_Observacao")
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        comando.Parameters.Add("@No_CupomFinal", SqlDbType.Int, 10, "No_CupomFinal")
        comando.Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
        comando.Parameters.Add("@No_StatusNFe", SqlDbType.Int, 10, "No_StatusNFe")
        comando.Parameters.Add("@Tx_Iss", SqlDbType.Decimal, 15, "Tx_Iss")
        comando.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
        comando.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        comando.Parameters.Add("@Vl_BasCalIcmsST", SqlDbType.Decimal, 15, "Vl_BasCalIcmsST")
        comando.Parameters.Add("@Vl_BasCalIss", SqlDbType.Decimal, 15, "Vl_BasCalIss")
        comando.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        comando.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        comando.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        comando.Parameters.Add("@Vl_IcmsST", SqlDbType.Decimal, 15, "Vl_IcmsST")
        comando.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        comando.Parameters.Add("@Vl_IPI", SqlDbType.Decimal, 15, "Vl_IPI")
        comando.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        comando.Parameters.Add("@Vl_Iss", SqlDbType.Decimal, 15, "Vl_Iss")
        comando.Parameters.Add("@Vl_IssRetido", SqlDbType.Decimal, 15, "Vl_IssRetido")
        comando.Parameters.Add("@Vl_OutrasDespesas", SqlDbType.Decimal, 15, "Vl_OutrasDespesas")
        comando.Parameters.Add("@Vl_Seguro", SqlDbType.Decimal, 15, "Vl_Seguro")
        comando.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        comando.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        comando.Parameters.Add("@Vl_TotalLiquido", SqlDbType.Decimal, 15, "Vl_TotalLiquido")
        comando.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        comando.Parameters.Add("@Vl_TotSer", SqlDbType.Decimal, 15, "Vl_TotSer")
        comando.Parameters.Add("@Dt_LimiteTransmissaoNf", SqlDbType.DateTime, 15, "Dt_LimiteTransmissaoNf")
        comando.Parameters.Add("@Dt_Faturamento", SqlDbType.Date, 15, "Dt_Faturamento")
        comando.Parameters.Add("@Ds_SerieComputador", SqlDbType.VarChar, 50, "Ds_SerieComputador")
        comando.Parameters.Add("@No_AndamentoVenda", SqlDbType.Int, 10, "No_AndamentoVenda")
        comando.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        comando.Parameters.Add("@Ic_FazerEntrega", SqlDbType.Bit, 6, "Ic_FazerEntrega")
        comando.Parameters.Add("@No_AndamentoEntrega", SqlDbType.Int, 10, "No_AndamentoEntrega")
        comando.Parameters.Add("@No_SenhaChamadaCliente", SqlDbType.Int, 10, "No_SenhaChamadaCliente")
        comando.Parameters.Add("@Vl_Entrega", SqlDbType.Decimal, 10, "Vl_Entrega")
        comando.Parameters.Add("@Tx_Desconto", SqlDbType.Decimal, 15, "Tx_Desconto")
        comando.Parameters.Add("@Ic_ParaViagem", SqlDbType.Bit, 6, "Ic_ParaViagem")
        comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        comando.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        comando.Parameters.Add("@Ic_Faturado", SqlDbType.Bit, 6, "Ic_Faturado")
        comando.Parameters.Add("@Ds_MesAnoReferencia", SqlDbType.VarChar, 7, "Ds_MesAnoReferencia")
        comando.Parameters.Add("@Dt_EfetuadoFaturamento", SqlDbType.Date, 15, "Dt_EfetuadoFaturamento")
        comando.Parameters.Add("@No_KmAnterior", SqlDbType.Int, 10, "No_KmAnterior")
        comando.Parameters.Add("@Qt_MediaKmPorLitro", SqlDbType.Decimal, 15, "Qt_MediaKmPorLitro")
        comando.Parameters.Add("@Qt_KmRodado", SqlDbType.Decimal, 15, "Qt_KmRodado")
        comando.Parameters.Add("@No_Requisicao", SqlDbType.Int, 10, "No_Requisicao")
        comando.Parameters.Add("@Nm_Motorista", SqlDbType.VarChar, 100, "Nm_Motorista")
        comando.Parameters.Add("@Ds_Pedido", SqlDbType.VarChar, 30, "Ds_Pedido")
        comando.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        comando.Parameters.Add("@No_ModalidadeDoFrete", SqlDbType.Int, 10, "No_ModalidadeDoFrete")
        comando.Parameters.Add("@Ds_EspecieDoVolumeTransportado", SqlDbType.VarChar, 60, "Ds_EspecieDoVolumeTransportado")
        comando.Parameters.Add("@Qt_VolumeTransportado", SqlDbType.BigInt, 15, "Qt_VolumeTransportado")
        comando.Parameters.Add("@Qt_PesoLiquido", SqlDbType.Decimal, 15, "Qt_PesoLiquido")
        comando.Parameters.Add("@Qt_PesoBruto", SqlDbType.Decimal, 15, "Qt_PesoBruto")
        comando.Parameters.Add("@Ds_ChaveDaNotaSubstituta", SqlDbType.VarChar, 44, "Ds_ChaveDaNotaSubstituta")
        ' Last column in the shared insert and update list. A column added to one list and not the
        ' other leaves the two commands out of step with their SQL texts.
        comando.Parameters.Add("@Cd_Destinatario", SqlDbType.Int, 10, "Cd_Destinatario")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command from NotaSaidaDALSQL._consultarSQLDelete with only the three key
    ''' parameters. Values are taken by SourceColumn from the row being deleted, so the row must
    ''' still expose Cd_PessoaUsuaria, Cd_TipoNF and No_Nota.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As System.Data.Common.DbCommand
        Dim sql As String
        sql = NotaSaidaDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Cd_TipoNF is declared as Int here, matching the insert and update commands, even though
        ' the method signature carries it as a Byte.
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the command for the record-level PAF checksum SQL from
    ''' NotaSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL. It is keyed by the same three
    ''' parameters as delete, so the caller must set all three before executing.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = NotaSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the table-level PAF checksum command from
    ''' NotaSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL. No parameters are added, so that SQL
    ''' text must contain no placeholders or it will fail at execution.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = NotaSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        ' As with the other builders, the caller executes the command on its open connection and
        ' disposes of it afterwards.
        Return comando
    End Function

#End Region

End Class
