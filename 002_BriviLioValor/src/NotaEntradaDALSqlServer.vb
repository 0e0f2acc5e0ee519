' Builds the SQL Server commands for an entry-invoice table by pairing SQL text from
' NotaEntradaDALSQL with a SqlCommand on the caller's connection. Each parameter is declared with
' a name, SqlDbType, size and source column but no value, so the commands act as templates: a
' DataAdapter fills each parameter from the same-named column of the DataRow it is saving, or the
' caller assigns values before executing. None of these methods opens, executes or disposes
' anything, and none sets a transaction; the caller owns both the connection and the returned
' command. Parameter names here must match the placeholders in the SQL text that NotaEntradaDALSQL
' produces.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.SqlClient


Partial Public Class NotaEntradaDALSqlServer

#Region " Métodos Generated "

    ''' <summary>
    ''' Returns the insert command, with one parameter for every column the insert writes. The
    ''' result is assigned to the function's own name, which Visual Basic returns at End Function.
    ''' conexao is passed ByRef but never reassigned, so the caller's variable is not changed.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As SqlClient.SqlCommand
        ' The SQL text is kept in the class that produces it, and only parameter binding happens
        ' here, so a renamed column has to be changed both there and in this list.
        Dim cmdSQL As String = NotaEntradaDALSQL._consultarSQLInsert()
        _consultarComandoIncluir = New SqlClient.SqlCommand(cmdSQL, conexao)

        ' The fourth argument is the source column, so an adapter reads Cd_Cfop from the row's
        ' current version into @Cd_Cfop. For VarChar the size sets the parameter length: Cd_Cfop
        ' allows up to 4 characters, and a longer string is cut to that length when sent.
        _consultarComandoIncluir.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 4, "Cd_Cfop")
        _consultarComandoIncluir.Parameters.Add("@Cd_ForFrete", SqlDbType.Int, 10, "Cd_ForFrete")
        _consultarComandoIncluir.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        _consultarComandoIncluir.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        _consultarComandoIncluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _consultarComandoIncluir.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        _consultarComandoIncluir.Parameters.Add("@Cd_Veiculo1", SqlDbType.VarChar, 8, "Cd_Veiculo1")
        _consultarComandoIncluir.Parameters.Add("@Cd_Veiculo2", SqlDbType.VarChar, 8, "Cd_Veiculo2")
        _consultarComandoIncluir.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        _consultarComandoIncluir.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 3, "Ds_Serie")
        ' For fixed-length types such as DateTime, Int and Bit, SqlClient ignores the size
        ' argument, so the 10 and 6 used below do not limit the value.
        _consultarComandoIncluir.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        _consultarComandoIncluir.Parameters.Add("@Dt_Entrega", SqlDbType.DateTime, 10, "Dt_Entrega")
        _consultarComandoIncluir.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        _consultarComandoIncluir.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        _consultarComandoIncluir.Parameters.Add("@Ic_NotaAvulsa", SqlDbType.Bit, 6, "Ic_NotaAvulsa")
        _consultarComandoIncluir.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _consultarComandoIncluir.Parameters.Add("@No_ConhFrete", SqlDbType.VarChar, 11, "No_ConhFrete")
        _consultarComandoIncluir.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        _consultarComandoIncluir.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        _consultarComandoIncluir.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        _consultarComandoIncluir.Parameters.Add("@No_TipoEntrada", SqlDbType.Int, 10, "No_TipoEntrada")
        _consultarComandoIncluir.Parameters.Add("@No_TipoFrete", SqlDbType.Int, 10, "No_TipoFrete")
        ' For Decimal, 15 is a byte size and not a precision or scale. Precision and scale are
        ' left unset here, so SqlClient takes them from each value sent.
        _consultarComandoIncluir.Parameters.Add("@Vl_AcrescimoGeral", SqlDbType.Decimal, 15, "Vl_AcrescimoGeral")
        _consultarComandoIncluir.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        _consultarComandoIncluir.Parameters.Add("@Vl_BasCalIcmsST", SqlDbType.Decimal, 15, "Vl_BasCalIcmsST")
        _consultarComandoIncluir.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        _consultarComandoIncluir.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        _consultarComandoIncluir.Parameters.Add("@Vl_DescontoGeral", SqlDbType.Decimal, 15, "Vl_DescontoGeral")
        _consultarComandoIncluir.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        _consultarComandoIncluir.Parameters.Add("@Vl_FreteCTRC", SqlDbType.Decimal, 15, "Vl_FreteCTRC")
        _consultarComandoIncluir.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        _consultarComandoIncluir.Parameters.Add("@Vl_IcmsST", SqlDbType.Decimal, 15, "Vl_IcmsST")
        _consultarComandoIncluir.Parameters.Add("@Vl_IPI", SqlDbType.Decimal, 15, "Vl_IPI")
        _consultarComandoIncluir.Parameters.Add("@Vl_OutrasDespesas", SqlDbType.Decimal, 15, "Vl_OutrasDespesas")
        _consultarComandoIncluir.Parameters.Add("@Vl_Seguro", SqlDbType.Decimal, 15, "Vl_Seguro")
        _consultarComandoIncluir.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        _consultarComandoIncluir.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        ' Ds_ChaveNfeOrigem uses the same 44-character length as Ds_ChaveNfe, so a value copied
        ' from one into the other fits without being shortened.
        _consultarComandoIncluir.Parameters.Add("@Ds_ChaveNfeOrigem", SqlDbType.VarChar, 44, "Ds_ChaveNfeOrigem")
        ' The text columns below have very different limits (500 for Ds_MotivoRejeicao, 30 for the
        ' protocols, 5000 for Nm_Observacao). A longer limit in the table needs the size raised
        ' here too, or the text is still cut on the way in.
        _consultarComandoIncluir.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        _consultarComandoIncluir.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        _consultarComandoIncluir.Parameters.Add("@Ds_ProtocoloNfe", SqlDbType.VarChar, 30, "Ds_ProtocoloNfe")
        _consultarComandoIncluir.Parameters.Add("@Ic_Cancelada", SqlDbType.Bit, 5, "Ic_Cancelada")
        _consultarComandoIncluir.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 5000, "Nm_Observacao")
        _consultarComandoIncluir.Parameters.Add("@No_StatusNFe", SqlDbType.Int, 10, "No_StatusNFe")
        _consultarComandoIncluir.Parameters.Add("@Vl_FCP", SqlDbType.Decimal, 15, "Vl_FCP")
        _consultarComandoIncluir.Parameters.Add("@Vl_FCPST", SqlDbType.Decimal, 15, "Vl_FCPST")
        _consultarComandoIncluir.Parameters.Add("@Vl_FCPSTRet", SqlDbType.Decimal, 15, "Vl_FCPSTRet")
        ' Ds_MesAnoReferencia holds at most 7 characters, so a longer value would be cut before it
        ' reaches the server.
        _consultarComandoIncluir.Parameters.Add("@Ds_MesAnoReferencia", SqlDbType.VarChar, 7, "Ds_MesAnoReferencia")

    End Function

    ''' <summary>
    ''' Returns the update command. Its parameters match the insert list one for one, with the same
    ''' names, types, sizes and source columns, so a column added to the insert must be added here
    ''' as well. Any columns the update's WHERE clause needs are also among these parameters.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As SqlClient.SqlCommand
        Dim cmdSQL As String = NotaEntradaDALSQL._consultarSQLUpdate()
        _consultarComandoAtualizar = New SqlClient.SqlCommand(cmdSQL, conexao)

        ' Because every column is bound, the update writes each column from the row's current
        ' values. Columns left null in the row are sent as null, not skipped.
        _consultarComandoAtualizar.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 4, "Cd_Cfop")
        _consultarComandoAtualizar.Parameters.Add("@Cd_ForFrete", SqlDbType.Int, 10, "Cd_ForFrete")
        _consultarComandoAtualizar.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        _consultarComandoAtualizar.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        _consultarComandoAtualizar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _consultarComandoAtualizar.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        _consultarComandoAtualizar.Parameters.Add("@Cd_Veiculo1", SqlDbType.VarChar, 8, "Cd_Veiculo1")
        _consultarComandoAtualizar.Parameters.Add("@Cd_Veiculo2", SqlDbType.VarChar, 8, "Cd_Veiculo2")
        _consultarComandoAtualizar.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        _consultarComandoAtualizar.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 3, "Ds_Serie")
        _consultarComandoAtualizar.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        _consultarComandoAtualizar.Parameters.Add("@Dt_Entrega", SqlDbType.DateTime, 10, "Dt_Entrega")
        _consultarComandoAtualizar.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        _consultarComandoAtualizar.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        _consultarComandoAtualizar.Parameters.Add("@Ic_NotaAvulsa", SqlDbType.Bit, 6, "Ic_NotaAvulsa")
        _consultarComandoAtualizar.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _consultarComandoAtualizar.Parameters.Add("@No_ConhFrete", SqlDbType.VarChar, 11, "No_ConhFrete")
        _consultarComandoAtualizar.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        _consultarComandoAtualizar.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        _consultarComandoAtualizar.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        _consultarComandoAtualizar.Parameters.Add("@No_TipoEntrada", SqlDbType.Int, 10, "No_TipoEntrada")
        _consultarComandoAtualizar.Parameters.Add("@No_TipoFrete", SqlDbType.Int, 10, "No_TipoFrete")
        _consultarComandoAtualizar.Parameters.Add("@Vl_AcrescimoGeral", SqlDbType.Decimal, 15, "Vl_AcrescimoGeral")
        _consultarComandoAtualizar.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        _consultarComandoAtualizar.Parameters.Add("@Vl_BasCalIcmsST", SqlDbType.Decimal, 15, "Vl_BasCalIcmsST")
        _consultarComandoAtualizar.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        _consultarComandoAtualizar.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        _consultarComandoAtualizar.Parameters.Add("@Vl_DescontoGeral", SqlDbType.Decimal, 15, "Vl_DescontoGeral")
        _consultarComandoAtualizar.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        _consultarComandoAtualizar.Parameters.Add("@Vl_FreteCTRC", SqlDbType.Decimal, 15, "Vl_FreteCTRC")
        _consultarComandoAtualizar.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        _consultarComandoAtualizar.Parameters.Add("@Vl_IcmsST", SqlDbType.Decimal, 15, "Vl_IcmsST")
        _consultarComandoAtualizar.Parameters.Add("@Vl_IPI", SqlDbType.Decimal, 15, "Vl_IPI")
        _consultarComandoAtualizar.Parameters.Add("@Vl_OutrasDespesas", SqlDbType.Decimal, 15, "Vl_OutrasDespesas")
        _consultarComandoAtualizar.Parameters.Add("@Vl_Seguro", SqlDbType.Decimal, 15, "Vl_Seguro")
        _consultarComandoAtualizar.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        _consultarComandoAtualizar.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        _consultarComandoAtualizar.Parameters.Add("@Ds_ChaveNfeOrigem", SqlDbType.VarChar, 44, "Ds_ChaveNfeOrigem")
        _consultarComandoAtualizar.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        _consultarComandoAtualizar.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        _consultarComandoAtualizar.Parameters.Add("@Ds_ProtocoloNfe", SqlDbType.VarChar, 30, "Ds_ProtocoloNfe")
        _consultarComandoAtualizar.Parameters.Add("@Ic_Cancelada", SqlDbType.Bit, 5, "Ic_Cancelada")
        _consultarComandoAtualizar.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 5000, "Nm_Observacao")
        _consultarComandoAtualizar.Parameters.Add("@No_StatusNFe", SqlDbType.Int, 10, "No_StatusNFe")
        _consultarComandoAtualizar.Parameters.Add("@Vl_FCP", SqlDbType.Decimal, 15, "Vl_FCP")
        _consultarComandoAtualizar.Parameters.Add("@Vl_FCPST", SqlDbType.Decimal, 15, "Vl_FCPST")
        _consultarComandoAtualizar.Parameters.Add("@Vl_FCPSTRet", SqlDbType.Decimal, 15, "Vl_FCPSTRet")
        _consultarComandoAtualizar.Parameters.Add("@Ds_MesAnoReferencia", SqlDbType.VarChar, 7, "Ds_MesAnoReferencia")

    End Function

    ''' <summary>
    ''' Returns the delete command, whose only parameters are the four columns Cd_Fornecedor,
    ''' Cd_PessoaUsuaria, Cd_TipoNF and No_Nota. The four ByRef integers are not read in this
    ''' method, so parameter values come from the adapter's row or from the caller, not from these
    ''' arguments.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) As SqlClient.SqlCommand
        ' _consultarSQLDelete is called without parentheses, which Visual Basic accepts for a call
        ' with no arguments. Every @ name that the delete SQL refers to must be added below, or
        ' execution fails with a missing-parameter error.
        Dim cmdSQL As String = NotaEntradaDALSQL._consultarSQLDelete
        _consultarComandoExcluir = New SqlClient.SqlCommand(cmdSQL, conexao)

        ' Because the source columns are set, an adapter deleting a row reads these four values
        ' from that row. No SourceVersion is set, so the default, the current version, is used.
        _consultarComandoExcluir.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        _consultarComandoExcluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _consultarComandoExcluir.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        _consultarComandoExcluir.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

    End Function

#End Region

#Region " Métodos Analista "

    ''' <summary>
    ''' Returns the row-level checksum command. It binds the same four columns as the delete
    ''' command, so the checksum work is aimed at a single invoice row picked out by those four
    ''' values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As SqlClient.SqlCommand
        Dim cmdSQL As String = NotaEntradaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        _obterComandoCheckSumDeRegistroPAF = New SqlClient.SqlCommand(cmdSQL, conexao)

        ' These parameter names must match the placeholders in
        ' _selectUpDateCheckSumDeRegistroPAFSQL, in the same way as for the delete.
        _obterComandoCheckSumDeRegistroPAF.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        _obterComandoCheckSumDeRegistroPAF.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _obterComandoCheckSumDeRegistroPAF.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        _obterComandoCheckSumDeRegistroPAF.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

    End Function

    ''' <summary>
    ''' Returns the table-level checksum command as the base DbCommand type, although the object it
    ''' builds is a SqlCommand. It adds no parameters, so the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must not depend on any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdSQL As String = NotaEntradaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        ' The command is only bound to conexao. The caller still has to open the connection,
        ' attach any transaction and execute the command.
        _obterComandoAtualizarCheckSumDeTabelaPAF = New SqlClient.SqlCommand(cmdSQL, conexao)

    End Function
#End Region


End Class
