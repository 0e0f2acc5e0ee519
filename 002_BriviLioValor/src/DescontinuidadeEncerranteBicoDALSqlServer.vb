''' <summary>
''' Reads and writes encerrante-bico discontinuity records on SQL Server, using the connection held
''' by a BancoDeDados and SQL text from DescontinuidadeEncerranteBicoDALSQL. Each method in the
''' public region is a private implementation of IDescontinuidadeEncerranteBicoDAL, so callers reach
''' it only through that interface. Insert, update, delete and the PAF checksum updates get a
''' command with its parameters already declared from a helper in the private region, fill in the
''' values from a BO or from codes, and then run it. Queries build their command inline, and those
''' that take codes add each parameter only when its code is non-zero. No method opens or closes the
''' connection, and every method that runs a command wraps a SqlException in ExecuteSqlException.
''' </summary>
Public Class DescontinuidadeEncerranteBicoDALSqlServer
    Implements IDescontinuidadeEncerranteBicoDAL

#Region "Métodos Públicos"

    ''' <summary>
    ''' Consulta o DescontinuidadeEncerranteBico
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade do Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa usuária.</param>
    ''' <returns>DataReader com resultado da consulta.</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdDescontinuidadeEncerranteBico As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As Data.Common.DbDataReader Implements IDescontinuidadeEncerranteBicoDAL._consultar
        ' The SQL text is built from the same two codes that decide below which parameters get
        ' added, so the text must reference only the placeholders that end up on the command.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._consultarSQLSelect(CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
        ' The cast requires BDados.Conexao to be a SqlClient.SqlConnection. Any other provider's
        ' connection throws InvalidCastException here, before the Try block is reached.
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' Integer compared with Nothing means compared with 0. A code of 0, which is also the
        ' Optional default, therefore adds no @CdDescontinuidadeEncerranteBico parameter and
        ' counts as "no filter".
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            With Comando
                .Parameters.Add("@CdDescontinuidadeEncerranteBico", SqlDbType.Int)
                .Parameters.Item("@CdDescontinuidadeEncerranteBico").Value = CdDescontinuidadeEncerranteBico
            End With
        End If
        ' The user code follows the same rule. For example, _consultar(BDados, 7) adds only
        ' @CdDescontinuidadeEncerranteBico = 7, while _consultar(BDados) sends no parameters at
        ' all.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Dim Resultado As Data.SqlClient.SqlDataReader
        Try
            ' The reader is returned still open on the shared connection, so the caller owns it.
            ' The caller must close it before running another command on that connection, unless
            ' the connection allows multiple active result sets.
            Resultado = Comando.ExecuteReader()
            Return Resultado
        Catch ex As SqlClient.SqlException
            ' The new exception's message is built from the failing command and the SQL error by
            ' MergeSqlEParametro, and the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Retorna a instancia do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade do Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa usuária.</param>
    ''' <returns>DataReader com resultado da consulta.</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements IDescontinuidadeEncerranteBicoDAL._obter
        ' This follows the same pattern as _consultar, but both codes are required arguments and
        ' are passed ByRef. The method never reassigns them, so the caller's variables are left
        ' unchanged.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._obterSQLSelect(CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' A zero code here also leaves its parameter off the command, so a caller that passes 0
        ' gets whatever _obterSQLSelect builds for a missing code.
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            With Comando
                .Parameters.Add("@CdDescontinuidadeEncerranteBico", SqlDbType.Int)
                .Parameters.Item("@CdDescontinuidadeEncerranteBico").Value = CdDescontinuidadeEncerranteBico
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Dim Resultado As Data.SqlClient.SqlDataReader
        Try
            ' As in _consultar, the open reader is handed to the caller, who must close it.
            Resultado = Comando.ExecuteReader()
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Insere o DescontinuidadeEncerranteBico
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="DescontinuidadeEncerranteBicoBO">BO de DescontinuidadeEncerranteBico.</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) Implements IDescontinuidadeEncerranteBicoDAL._incluir

        ' The helper returns a command whose parameters are all declared with their types and
        ' sizes but have no values yet. Each value is assigned by name below, so a name typed
        ' differently here than in the helper throws at run time.
        Dim ComandoSql As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ComandoSql
            'Parâmetros
            With DescontinuidadeEncerranteBicoBO
                ' Numeric codes equal to Nothing are sent as NULL rather than as 0. For example,
                ' CdBico = 0 stores NULL in Cd_Bico, while CdBico = 3 stores 3.
                If .CdBico <> Nothing Then ComandoSql.Parameters("@Cd_Bico").Value = .CdBico Else ComandoSql.Parameters("@Cd_Bico").Value = Convert.DBNull
                ' Strings are tested with IsNot Nothing, so an empty string is still sent as an
                ' empty string. Only a Nothing reference becomes NULL.
                If .CdCnpjEmpresaFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Cd_CnpjEmpresaFezManutencaoBomba").Value = .CdCnpjEmpresaFezManutencaoBomba Else ComandoSql.Parameters("@Cd_CnpjEmpresaFezManutencaoBomba").Value = Convert.DBNull
                If .CdCpfTecnicoFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Cd_CpfTecnicoFezManutencaoBomba").Value = .CdCpfTecnicoFezManutencaoBomba Else ComandoSql.Parameters("@Cd_CpfTecnicoFezManutencaoBomba").Value = Convert.DBNull
                ' The record's key is taken from the BO as is. A BO whose
                ' CdDescontinuidadeEncerranteBico is 0 sends NULL for the key.
                If .CdDescontinuidadeEncerranteBico <> Nothing Then ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = .CdDescontinuidadeEncerranteBico Else ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = Convert.DBNull
                If .CdPessoaUsuaria <> Nothing Then ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                ' The descriptive fields are declared as VarChar(50) in _consultarComandoIncluir.
                ' A longer text is cut down to that size when the parameter is sent.
                If .DsJustificativa IsNot Nothing Then ComandoSql.Parameters("@Ds_Justificativa").Value = .DsJustificativa Else ComandoSql.Parameters("@Ds_Justificativa").Value = Convert.DBNull
                If .DsLacreBombaAplicado IsNot Nothing Then ComandoSql.Parameters("@Ds_LacreBombaAplicado").Value = .DsLacreBombaAplicado Else ComandoSql.Parameters("@Ds_LacreBombaAplicado").Value = Convert.DBNull
                If .DsLacreBombaRemovido IsNot Nothing Then ComandoSql.Parameters("@Ds_LacreBombaRemovido").Value = .DsLacreBombaRemovido Else ComandoSql.Parameters("@Ds_LacreBombaRemovido").Value = Convert.DBNull
                If .DsMedidaAdotadaParaCorrecao IsNot Nothing Then ComandoSql.Parameters("@Ds_MedidaAdotadaParaCorrecao").Value = .DsMedidaAdotadaParaCorrecao Else ComandoSql.Parameters("@Ds_MedidaAdotadaParaCorrecao").Value = Convert.DBNull
                If .DsMotivo IsNot Nothing Then ComandoSql.Parameters("@Ds_Motivo").Value = .DsMotivo Else ComandoSql.Parameters("@Ds_Motivo").Value = Convert.DBNull
                ' The date is compared with Nothing, which is the default value of its type. A BO
                ' whose date was never set therefore stores NULL instead of that default.
                If .DtDescontinuidadeEncerranteBico <> Nothing Then ComandoSql.Parameters("@Dt_DescontinuidadeEncerranteBico").Value = .DtDescontinuidadeEncerranteBico Else ComandoSql.Parameters("@Dt_DescontinuidadeEncerranteBico").Value = Convert.DBNull
                ' These fields are tested with IsDBNull instead of Nothing. A value that is
                ' literally DBNull.Value goes out as NULL, and anything else, including False or
                ' 0, is sent as given.
                If Not IsDBNull(.IcHouveSubstituicaoDaCPU) Then ComandoSql.Parameters("@Ic_HouveSubstituicaoDaCPU").Value = .IcHouveSubstituicaoDaCPU Else ComandoSql.Parameters("@Ic_HouveSubstituicaoDaCPU").Value = Convert.DBNull
                If Not IsDBNull(.IcSincronizado) Then ComandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else ComandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                If .NmEmpresaFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Nm_EmpresaFezManutencaoBomba").Value = .NmEmpresaFezManutencaoBomba Else ComandoSql.Parameters("@Nm_EmpresaFezManutencaoBomba").Value = Convert.DBNull
                ' The checksum column is written from the BO on insert. The separate PAF checksum
                ' methods below recompute or check it on the server.
                If Not IsDBNull(.NoChecksumPAF) Then ComandoSql.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else ComandoSql.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                If Not IsDBNull(.NoEncerranteAntesDescontinuidade) Then ComandoSql.Parameters("@No_EncerranteAntesDescontinuidade").Value = .NoEncerranteAntesDescontinuidade Else ComandoSql.Parameters("@No_EncerranteAntesDescontinuidade").Value = Convert.DBNull
                If Not IsDBNull(.NoEncerranteAposDescontinuidade) Then ComandoSql.Parameters("@No_EncerranteAposDescontinuidade").Value = .NoEncerranteAposDescontinuidade Else ComandoSql.Parameters("@No_EncerranteAposDescontinuidade").Value = Convert.DBNull
                If Not IsDBNull(.NoSequenciaDeEncerranteAnterior) Then ComandoSql.Parameters("@No_SequenciaDeEncerranteAnterior").Value = .NoSequenciaDeEncerranteAnterior Else ComandoSql.Parameters("@No_SequenciaDeEncerranteAnterior").Value = Convert.DBNull
                If Not IsDBNull(.NoSequenciaDeEncerrantePosterior) Then ComandoSql.Parameters("@No_SequenciaDeEncerrantePosterior").Value = .NoSequenciaDeEncerrantePosterior Else ComandoSql.Parameters("@No_SequenciaDeEncerrantePosterior").Value = Convert.DBNull
                If Not IsDBNull(.QtVariacaoEncerrante) Then ComandoSql.Parameters("@Qt_VariacaoEncerrante").Value = .QtVariacaoEncerrante Else ComandoSql.Parameters("@Qt_VariacaoEncerrante").Value = Convert.DBNull
            End With
            'Executando o comando
            Try
                ' ExecuteNonQuery's row count is discarded. A statement that affects no rows
                ' returns normally, and only SQL errors reach the caller.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                ' The same wrapping used by the queries applies here, so failures from an insert
                ' are reported the same way as failures from a read.
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Altera o DescontinuidadeEncerranteBico
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="DescontinuidadeEncerranteBicoBO">BO de DescontinuidadeEncerranteBico.</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) Implements IDescontinuidadeEncerranteBicoDAL._alterar

        ' Same steps as _incluir, using the UPDATE text from _consultarSQLUpdate. The BO's key
        ' fields are bound like every other field, so the UPDATE text decides which of them select
        ' the row.
        Dim ComandoSql As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ComandoSql
            'Parametros
            With DescontinuidadeEncerranteBicoBO
                ' NULL mapping is identical to _incluir: a zero or default numeric value becomes
                ' NULL, and so a field cannot be updated to 0 through this method.
                If .CdBico <> Nothing Then ComandoSql.Parameters("@Cd_Bico").Value = .CdBico Else ComandoSql.Parameters("@Cd_Bico").Value = Convert.DBNull
                If .CdCnpjEmpresaFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Cd_CnpjEmpresaFezManutencaoBomba").Value = .CdCnpjEmpresaFezManutencaoBomba Else ComandoSql.Parameters("@Cd_CnpjEmpresaFezManutencaoBomba").Value = Convert.DBNull
                If .CdCpfTecnicoFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Cd_CpfTecnicoFezManutencaoBomba").Value = .CdCpfTecnicoFezManutencaoBomba Else ComandoSql.Parameters("@Cd_CpfTecnicoFezManutencaoBomba").Value = Convert.DBNull
                ' With a zero key the parameter is NULL. An UPDATE that filters on it would then
                ' match no row, and ExecuteNonQuery would still return without error.
                If .CdDescontinuidadeEncerranteBico <> Nothing Then ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = .CdDescontinuidadeEncerranteBico Else ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = Convert.DBNull
                If .CdPessoaUsuaria <> Nothing Then ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                If .DsJustificativa IsNot Nothing Then ComandoSql.Parameters("@Ds_Justificativa").Value = .DsJustificativa Else ComandoSql.Parameters("@Ds_Justificativa").Value = Convert.DBNull
                If .DsLacreBombaAplicado IsNot Nothing Then ComandoSql.Parameters("@Ds_LacreBombaAplicado").Value = .DsLacreBombaAplicado Else ComandoSql.Parameters("@Ds_LacreBombaAplicado").Value = Convert.DBNull
                If .DsLacreBombaRemovido IsNot Nothing Then ComandoSql.Parameters("@Ds_LacreBombaRemovido").Value = .DsLacreBombaRemovido Else ComandoSql.Parameters("@Ds_LacreBombaRemovido").Value = Convert.DBNull
                If .DsMedidaAdotadaParaCorrecao IsNot Nothing Then ComandoSql.Parameters("@Ds_MedidaAdotadaParaCorrecao").Value = .DsMedidaAdotadaParaCorrecao Else ComandoSql.Parameters("@Ds_MedidaAdotadaParaCorrecao").Value = Convert.DBNull
                If .DsMotivo IsNot Nothing Then ComandoSql.Parameters("@Ds_Motivo").Value = .DsMotivo Else ComandoSql.Parameters("@Ds_Motivo").Value = Convert.DBNull
                ' Same date rule as the insert: an unset date overwrites the stored one with NULL.
                If .DtDescontinuidadeEncerranteBico <> Nothing Then ComandoSql.Parameters("@Dt_DescontinuidadeEncerranteBico").Value = .DtDescontinuidadeEncerranteBico Else ComandoSql.Parameters("@Dt_DescontinuidadeEncerranteBico").Value = Convert.DBNull
                ' Flags and numeric readings pass through unless they are DBNull.Value, so a BO
                ' reading of 0 is written as 0 rather than as NULL.
                If Not IsDBNull(.IcHouveSubstituicaoDaCPU) Then ComandoSql.Parameters("@Ic_HouveSubstituicaoDaCPU").Value = .IcHouveSubstituicaoDaCPU Else ComandoSql.Parameters("@Ic_HouveSubstituicaoDaCPU").Value = Convert.DBNull
                If Not IsDBNull(.IcSincronizado) Then ComandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else ComandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                If .NmEmpresaFezManutencaoBomba IsNot Nothing Then ComandoSql.Parameters("@Nm_EmpresaFezManutencaoBomba").Value = .NmEmpresaFezManutencaoBomba Else ComandoSql.Parameters("@Nm_EmpresaFezManutencaoBomba").Value = Convert.DBNull
                If Not IsDBNull(.NoChecksumPAF) Then ComandoSql.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else ComandoSql.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                If Not IsDBNull(.NoEncerranteAntesDescontinuidade) Then ComandoSql.Parameters("@No_EncerranteAntesDescontinuidade").Value = .NoEncerranteAntesDescontinuidade Else ComandoSql.Parameters("@No_EncerranteAntesDescontinuidade").Value = Convert.DBNull
                If Not IsDBNull(.NoEncerranteAposDescontinuidade) Then ComandoSql.Parameters("@No_EncerranteAposDescontinuidade").Value = .NoEncerranteAposDescontinuidade Else ComandoSql.Parameters("@No_EncerranteAposDescontinuidade").Value = Convert.DBNull
                If Not IsDBNull(.NoSequenciaDeEncerranteAnterior) Then ComandoSql.Parameters("@No_SequenciaDeEncerranteAnterior").Value = .NoSequenciaDeEncerranteAnterior Else ComandoSql.Parameters("@No_SequenciaDeEncerranteAnterior").Value = Convert.DBNull
                If Not IsDBNull(.NoSequenciaDeEncerrantePosterior) Then ComandoSql.Parameters("@No_SequenciaDeEncerrantePosterior").Value = .NoSequenciaDeEncerrantePosterior Else ComandoSql.Parameters("@No_SequenciaDeEncerrantePosterior").Value = Convert.DBNull
                If Not IsDBNull(.QtVariacaoEncerrante) Then ComandoSql.Parameters("@Qt_VariacaoEncerrante").Value = .QtVariacaoEncerrante Else ComandoSql.Parameters("@Qt_VariacaoEncerrante").Value = Convert.DBNull
            End With
            'Executando o comando
            Try
                ' The affected-row count is ignored here too, so updating a record that does not
                ' exist is not reported.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Exclui o DescontinuidadeEncerranteBico
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa Usuaria.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) Implements IDescontinuidadeEncerranteBicoDAL._excluir

        ' The two codes are handed to the helper, but the helper uses them only to build the
        ' command; their values are assigned just below.
        Dim ComandoSql As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
        With ComandoSql
            'Parametros
            .Parameters("@Cd_DescontinuidadeEncerranteBico").Value = CdDescontinuidadeEncerranteBico
            ' Unlike the other methods, both codes are assigned without a zero check. A code of 0
            ' is sent as 0, not NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            'Executando o comando
            Try
                ' Deleting a record that is not there affects zero rows and returns normally.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Verifica a existência do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa Usuaria.</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IDescontinuidadeEncerranteBicoDAL._existe
        ' The same conditional-parameter rule as _consultar applies: the SQL text receives the
        ' codes so it can match the parameters actually added below.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._existeSQLSelect(CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' A zero code adds no parameter here as well, so _existeSQLSelect decides what a missing
        ' code means.
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            With Comando
                .Parameters.Add("@CdDescontinuidadeEncerranteBico", SqlDbType.Int)
                .Parameters.Item("@CdDescontinuidadeEncerranteBico").Value = CdDescontinuidadeEncerranteBico
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' Resultado is a String, so the object returned by ExecuteScalar is converted to text, and
        ' the test below depends on VB string comparison.
        Dim Resultado As String
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when the query
            ' returns no rows.
            Resultado = Comando.ExecuteScalar()
            ' In VB, a Nothing string compares equal to String.Empty. So both "no rows" and an
            ' empty first column give False, and any non-empty value, such as "1", gives True.
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Consulta o identificador do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <returns>Identificador do DescontinuidadeEncerranteBico.</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDescontinuidadeEncerranteBicoDAL._consultarIdentificador
        ' The query takes no arguments, so the command carries no parameters.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' The scalar is converted implicitly to Integer on return. A DBNull result fails that
            ' conversion with an InvalidCastException, which is not a SqlException, so it is
            ' rethrown unwrapped.
            Return Comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obtém o NoCheckSum do Descontinuidade Encerrante Bico
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa Usuaria.</param>
    ''' <returns>Código Número CheckSum da Descontinuidade Encerrante Bico.</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IDescontinuidadeEncerranteBicoDAL._obterNoCheckSum
        ' The codes pick the record whose checksum is read. A zero code again adds no parameter,
        ' matching the text from _obterNoCheckSumSQLSelect.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._obterNoCheckSumSQLSelect(CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' The same zero test as in the other queries decides which of the two parameters exist.
        If CdDescontinuidadeEncerranteBico <> Nothing Then
            With Comando
                .Parameters.Add("@CdDescontinuidadeEncerranteBico", SqlDbType.Int)
                .Parameters.Item("@CdDescontinuidadeEncerranteBico").Value = CdDescontinuidadeEncerranteBico
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The first execution only tests whether the stored checksum is NULL. The value itself
            ' is read by a second execution below.
            If IsDBNull(Comando.ExecuteScalar()) Then
                ' Nothing returned from an Integer function becomes 0, so a NULL checksum reaches
                ' the caller as 0 and cannot be told apart from a real 0.
                Return Nothing
            Else
                ' The query runs again here, and its result is converted to Integer on return.
                Return Comando.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Atualiza o Check Sum de Registro do PAF.
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="DescontinuidadeEncerranteBicoBO">BO de DescontinuidadeEncerranteBico.</param>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) Implements IDescontinuidadeEncerranteBicoDAL._atualizarCheckSumDeRegistroPAF
        ' The helper declares the two key parameters. The recomputation itself is in the SQL text
        ' from _selectUpDateCheckSumDeRegistroPAFSQL.
        Dim ComandoSql As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ComandoSql
            'Parâmetros
            With DescontinuidadeEncerranteBicoBO
                ' Zero codes are sent as NULL, so a BO without a key updates no specific record.
                If .CdDescontinuidadeEncerranteBico <> Nothing Then ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = .CdDescontinuidadeEncerranteBico Else ComandoSql.Parameters("@Cd_DescontinuidadeEncerranteBico").Value = Convert.DBNull
                If .CdPessoaUsuaria <> Nothing Then ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else ComandoSql.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End With
            'Executando o comando
            Try
                ' As with the other writes, the number of rows touched is not checked.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Atualiza o Check Sum de tabela do PAF.
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IDescontinuidadeEncerranteBicoDAL._atualizarCheckSumDeTabelaPAF
        ' This command has no parameters and acts on the whole table, whatever the SQL text from
        ' _selectUpDateCheckSumDeTabelaPAFSQL covers.
        Dim ComandoSql As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With ComandoSql
            'Executando o comando
            Try
                ' Any SQL error is wrapped in the same way as the other writes.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    '''  Verifica o CheckSum da Tabela do PAF
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <returns>True quando o resultado da verificação é 0.</returns>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IDescontinuidadeEncerranteBicoDAL._validarCheckSumDeTabelaPAF

        ' The validation query is fixed text without parameters. Its scalar is read as a count or
        ' flag where 0 means valid.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' The result starts False and is switched to True only by a 0 result, so any other value
        ' means invalid.
        Dim Resultado As Boolean = False
        Try
            ' ExecuteScalar returns Object, so the comparison with 0 is late-bound. A numeric
            ' result such as 0 gives True, and 2 leaves False.
            If Comando.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    '''  Verifica o CheckSum de Registro do PAF
    ''' </summary>
    ''' <param name="BDados">Banco de dados.</param>
    ''' <param name="DescontinuidadeEncerranteBicoBO">BO de DescontinuidadeEncerranteBicoBO.</param>
    ''' <returns>True quando o resultado da verificação é 0.</returns>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) As Boolean Implements IDescontinuidadeEncerranteBicoDAL._validarCheckSumDeRegistroPAF
        ' The SQL text takes no arguments, so it always references both key parameters. Both codes
        ' must be non-zero for the parameters it expects to be present.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' A Boolean starts as False, so only a 0 result changes the answer.
        Dim Resultado As Boolean
        With DescontinuidadeEncerranteBicoBO
            ' These parameters use the underscored names @Cd_..., not the @Cd... names used by
            ' _consultar, _obter, _existe and _obterNoCheckSum. The SQL text has to match this
            ' spelling.
            If .CdDescontinuidadeEncerranteBico <> Nothing Then
                Comando.Parameters.Add("@Cd_DescontinuidadeEncerranteBico", SqlDbType.Int)
                Comando.Parameters.Item("@Cd_DescontinuidadeEncerranteBico").Value = .CdDescontinuidadeEncerranteBico
            End If
            ' A zero user code leaves @Cd_PessoaUsuaria off the command.
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
        End With
        Try
            ' A scalar of 0 means the stored record checksum passed the check, and the method
            ' returns True. Any other value returns False.
            If Comando.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Retorna o comando para inclusão do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="Conexao">Conexão.</param>
    ''' <returns>Command.</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        ' This helper only creates the command. The caller assigns every value before running it,
        ' and the command is tied to the same connection.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._consultarSQLInsert()
        ' The same cast rule applies: only a SqlConnection is accepted.
        Dim SQLCommand As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))
        With SQLCommand
            ' The fourth argument is the SourceColumn used by data adapters. Here the values are
            ' assigned directly, so it only documents the column. For Int the size argument is
            ' ignored because the type has a fixed width.
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            ' Size 18 limits the CNPJ text sent. The CPF field below is limited to 14, and longer
            ' values are cut down to those lengths.
            .Parameters.Add("@Cd_CnpjEmpresaFezManutencaoBomba", SqlDbType.VarChar, 18, "Cd_CnpjEmpresaFezManutencaoBomba")
            .Parameters.Add("@Cd_CpfTecnicoFezManutencaoBomba", SqlDbType.VarChar, 14, "Cd_CpfTecnicoFezManutencaoBomba")
            .Parameters.Add("@Cd_DescontinuidadeEncerranteBico", SqlDbType.Int, 10, "Cd_DescontinuidadeEncerranteBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 50, "Ds_Justificativa")
            .Parameters.Add("@Ds_LacreBombaAplicado", SqlDbType.VarChar, 50, "Ds_LacreBombaAplicado")
            .Parameters.Add("@Ds_LacreBombaRemovido", SqlDbType.VarChar, 50, "Ds_LacreBombaRemovido")
            .Parameters.Add("@Ds_MedidaAdotadaParaCorrecao", SqlDbType.VarChar, 50, "Ds_MedidaAdotadaParaCorrecao")
            .Parameters.Add("@Ds_Motivo", SqlDbType.VarChar, 50, "Ds_Motivo")
            ' The size given for a DateTime parameter has no effect, because the type has a fixed
            ' width.
            .Parameters.Add("@Dt_DescontinuidadeEncerranteBico", SqlDbType.DateTime, 10, "Dt_DescontinuidadeEncerranteBico")
            ' Bit parameters carry True or False. The size 6 does not change what is sent.
            .Parameters.Add("@Ic_HouveSubstituicaoDaCPU", SqlDbType.Bit, 6, "Ic_HouveSubstituicaoDaCPU")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_EmpresaFezManutencaoBomba", SqlDbType.VarChar, 30, "Nm_EmpresaFezManutencaoBomba")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            ' Only a size is given for the Decimal readings, so precision and scale follow the
            ' values assigned.
            .Parameters.Add("@No_EncerranteAntesDescontinuidade", SqlDbType.Decimal, 15, "No_EncerranteAntesDescontinuidade")
            .Parameters.Add("@No_EncerranteAposDescontinuidade", SqlDbType.Decimal, 15, "No_EncerranteAposDescontinuidade")
            .Parameters.Add("@No_SequenciaDeEncerranteAnterior", SqlDbType.Int, 10, "No_SequenciaDeEncerranteAnterior")
            .Parameters.Add("@No_SequenciaDeEncerrantePosterior", SqlDbType.Int, 10, "No_SequenciaDeEncerrantePosterior")
            ' Float maps to a double. The value of QtVariacaoEncerrante is sent as given.
            .Parameters.Add("@Qt_VariacaoEncerrante", SqlDbType.Float, 15, "Qt_VariacaoEncerrante")
        End With
        ' The returned command has every insert parameter declared without a value. The parameter
        ' names here and the value assignments in _incluir must stay in step.
        Return SQLCommand
    End Function

    ''' <summary>
    ''' Retorna o comando para alteração do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="Conexao">Conexão.</param>
    ''' <returns>Command.</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        ' The UPDATE command is built the same way as the insert, using _consultarSQLUpdate.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._consultarSQLUpdate()
        Dim SQLCommand As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))
        With SQLCommand
            ' The parameter list matches _consultarComandoIncluir exactly, so _alterar can fill
            ' both commands with the same assignments. A column added to one list must also be
            ' added to the other.
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_CnpjEmpresaFezManutencaoBomba", SqlDbType.VarChar, 18, "Cd_CnpjEmpresaFezManutencaoBomba")
            .Parameters.Add("@Cd_CpfTecnicoFezManutencaoBomba", SqlDbType.VarChar, 14, "Cd_CpfTecnicoFezManutencaoBomba")
            .Parameters.Add("@Cd_DescontinuidadeEncerranteBico", SqlDbType.Int, 10, "Cd_DescontinuidadeEncerranteBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 50, "Ds_Justificativa")
            .Parameters.Add("@Ds_LacreBombaAplicado", SqlDbType.VarChar, 50, "Ds_LacreBombaAplicado")
            .Parameters.Add("@Ds_LacreBombaRemovido", SqlDbType.VarChar, 50, "Ds_LacreBombaRemovido")
            .Parameters.Add("@Ds_MedidaAdotadaParaCorrecao", SqlDbType.VarChar, 50, "Ds_MedidaAdotadaParaCorrecao")
            .Parameters.Add("@Ds_Motivo", SqlDbType.VarChar, 50, "Ds_Motivo")
            .Parameters.Add("@Dt_DescontinuidadeEncerranteBico", SqlDbType.DateTime, 10, "Dt_DescontinuidadeEncerranteBico")
            .Parameters.Add("@Ic_HouveSubstituicaoDaCPU", SqlDbType.Bit, 6, "Ic_HouveSubstituicaoDaCPU")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_EmpresaFezManutencaoBomba", SqlDbType.VarChar, 30, "Nm_EmpresaFezManutencaoBomba")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_EncerranteAntesDescontinuidade", SqlDbType.Decimal, 15, "No_EncerranteAntesDescontinuidade")
            .Parameters.Add("@No_EncerranteAposDescontinuidade", SqlDbType.Decimal, 15, "No_EncerranteAposDescontinuidade")
            .Parameters.Add("@No_SequenciaDeEncerranteAnterior", SqlDbType.Int, 10, "No_SequenciaDeEncerranteAnterior")
            .Parameters.Add("@No_SequenciaDeEncerrantePosterior", SqlDbType.Int, 10, "No_SequenciaDeEncerrantePosterior")
            .Parameters.Add("@Qt_VariacaoEncerrante", SqlDbType.Float, 15, "Qt_VariacaoEncerrante")
        End With
        ' The values are assigned by _alterar after this returns.
        Return SQLCommand
    End Function

    ''' <summary>
    ''' Retorna o comando para exclusão do DescontinuidadeEncerranteBico.
    ''' </summary>
    ''' <param name="Conexao">Conexão.</param>
    ''' <param name="CdDescontinuidadeEncerranteBico">Descontinuidade Encerrante Bico.</param>
    ''' <param name="CdPessoaUsuaria">Pessoa Usuaria.</param>
    ''' <returns>Command.</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdDescontinuidadeEncerranteBico As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand
        ' The delete text takes no arguments, so it always references both parameters declared
        ' below.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._consultarSQLDelete()
        Dim SQLCommand As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))
        With SQLCommand
            ' The codes passed to this helper are not used here. _excluir assigns the values after
            ' the command is returned.
            .Parameters.Add("@Cd_DescontinuidadeEncerranteBico", SqlDbType.Int, 10, "Cd_DescontinuidadeEncerranteBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return SQLCommand
    End Function

    ''' <summary>
    ''' Retorna o comando para atualizar o Check Sum de Registro do PAF..
    ''' </summary>
    ''' <param name="Conexao">Conexão.</param>
    ''' <returns>Command.</returns>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        ' This is an update command even though the SQL function's name says select. It recomputes
        ' the checksum of the record identified by the two parameters.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim SQLCommand As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))
        With SQLCommand
            ' The names match those assigned in _atualizarCheckSumDeRegistroPAF, which may set
            ' them to NULL when a code is zero.
            .Parameters.Add("@Cd_DescontinuidadeEncerranteBico", SqlDbType.Int, 10, "Cd_DescontinuidadeEncerranteBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return SQLCommand
    End Function

    ''' <param name="conexao">Conexão.</param>
    ''' <returns>Command.</returns>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        ' The table-wide checksum update needs no parameters, so the command is returned exactly
        ' as built.
        Dim SQL As String = DescontinuidadeEncerranteBicoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim SQLCommand As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))
        ' The caller runs the command on the shared connection.
        Return SQLCommand
    End Function

#End Region

End Class
