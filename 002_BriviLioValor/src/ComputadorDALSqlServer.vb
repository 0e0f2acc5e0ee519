' Reads and writes rows of a computer table in SQL Server for the IComputadorDAL contract. Each
' method builds a SqlCommand on the open connection held by the BancoDeDados argument, taking its
' SQL text from ComputadorDalSQL. This class only attaches parameters and executes, so the
' placeholder names used here must match that text. Lookups bind a filter only for a non-zero user
' code or a non-blank name or series. Insert and update fill a prepared parameter set from a
' ComputadorBO, while the four offline-related methods always bind all three key values. Every
' SqlException raised during execution is rethrown as ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' A computer row is identified by the user code together with the computer name and series.
''' _obter, _existe, _excluir and _obterNoCheckSum take these as (user, series, name), while the
''' four offline-related methods take (user, name, series), so positional calls must follow each
''' signature.
''' </summary>
Public Class ComputadorDALSqlServer
    Implements IComputadorDAL


    ''' <summary>
    ''' Consulta uma computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <param name="CdPessoaUsuaria">Chave primária do tipo inteiro longo</param>
    ''' <param name="NmComputador">Chave primária do tipo caracter</param>
    ''' <param name="DsSerie">Chave primária do tipo caracter</param>
    ''' <returns>Objeto SqlDataReader com os resultados da consulta</returns>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmComputador As String = "",
    Optional ByVal DsSerie As String = "", Optional ByVal NoTipoImpresso As Integer = 0, Optional ByVal NoModeloImpressora As Integer = 0) As Data.Common.DbDataReader Implements IComputadorDAL._consultar
        'Obter o SQL a ser executado
        Dim SQLSelect As String = ComputadorDalSQL._consultarSQLSelect(CdPessoaUsuaria, NmComputador, DsSerie,
                                                                      NoTipoImpresso, NoModeloImpressora)

        'Criando o objeto Command
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)
        'Adicionar os parâmetros de consulta ao comando
        If CdPessoaUsuaria <> 0 Then
            ' The SQL builder received the same five arguments, so every placeholder its text
            ' contains must get a parameter here under the same condition. A zero code means "no
            ' filter" and adds nothing: CdPessoaUsuaria = 0 leaves @CdPessoaUsuaria out entirely.
            With SqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Blank or whitespace-only names count as no filter, since "  " trims to "". A Nothing
        ' string would make Trim throw NullReferenceException, so callers must pass at least an
        ' empty string; the optional default "" covers omitted arguments.
        If Not NmComputador.Trim = "" Then
            With SqlComando
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If
        If Not DsSerie.Trim = "" Then
            With SqlComando
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If
        ' Both of the last two filters follow the zero-means-absent rule too, so a stored value of
        ' 0 can never be searched for through this method.
        If NoTipoImpresso <> 0 Then
            With SqlComando
                .Parameters.Add("@NoTipoImpresso", SqlDbType.Int)
                .Parameters("@NoTipoImpresso").Value = NoTipoImpresso
            End With
        End If
        If NoModeloImpressora <> 0 Then
            With SqlComando
                .Parameters.Add("@NoModeloImpressora", SqlDbType.Int)
                .Parameters("@NoModeloImpressora").Value = NoModeloImpressora
            End With
        End If
        ' The reader is returned still open on the shared connection. The caller owns it and must
        ' close it before that connection can run another command, unless the connection allows
        ' multiple active result sets.
        Try
            Return SqlComando.ExecuteReader
        Catch ex As SqlException
            ' The original SqlException stays as the inner exception. The message is built by
            ' ParaString.MergeSQLeParametro from the command and the error, so the failing
            ' statement travels with the exception.
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obtém a computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <returns>Objeto SqlDataReader com o resultado da obtenção</returns>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As Data.Common.DbDataReader Implements IComputadorDAL._obter
        'Obter o SQL a ser executado
        Dim SQLSelect As String = ComputadorDalSQL._obterSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador)
        'Criando o objeto Command
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)
        ' This uses the same conditional binding as _consultar, but without defaults. Any key left
        ' at 0 or blank is simply not bound, so the rows returned then depend on the SQL that
        ' _obterSQLSelect built for that combination.
        If CdPessoaUsuaria <> 0 Then
            With SqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NmComputador.Trim = "" Then
            With SqlComando
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If
        If Not DsSerie.Trim = "" Then
            With SqlComando
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If
        Try
            ' As in _consultar, the caller receives the open reader and is responsible for closing
            ' it.
            Return SqlComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inclui um novo registro na tabela Computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <param name="ComputadorBO">BO parâmetro para ser realizado a operação de inclusão</param>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComputadorBO As ComputadorBO) Implements IComputadorDAL._incluir

        ' The insert command arrives with all thirteen parameters declared but without values.
        ' Each one is assigned below; a parameter left without a value would make SQL Server
        ' reject the statement for a missing parameter.
        Dim Comando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ComputadorBO
            ' A user code of 0 is stored as DBNull rather than 0.
            If ComputadorBO.CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' For strings, VB's <> Nothing is true only for non-empty text, so both Nothing and ""
            ' are written as DBNull. For example, DsCertificado = "" becomes NULL in the row.
            If ComputadorBO.DsCertificado <> Nothing Then
                Comando.Parameters("@Ds_Certificado").Value = .DsCertificado
            Else
                Comando.Parameters("@Ds_Certificado").Value = Convert.DBNull
            End If
            If ComputadorBO.NmComputador <> Nothing Then
                Comando.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                Comando.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If
            If .DsSerie <> Nothing Then
                Comando.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                Comando.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If
            ' Nothing here stands for the default value of the property's type, so an unset value
            ' is sent as DBNull instead of that default.
            If ComputadorBO.DtMaximaEnvioNfeOffLine <> Nothing Then
                Comando.Parameters("@Dt_MaximaEnvioNfeOffLine").Value = .DtMaximaEnvioNfeOffLine
            Else
                Comando.Parameters("@Dt_MaximaEnvioNfeOffLine").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the value is the DBNull object itself. A value such as 0
            ' or False is therefore sent unchanged rather than as NULL, unlike the <> Nothing
            ' checks above.
            If Not IsDBNull(ComputadorBO.NoVersaoTLS) Then
                Comando.Parameters("@No_VersaoTLS").Value = .NoVersaoTLS
            Else
                Comando.Parameters("@No_VersaoTLS").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.QtMinutoNfeOffLine) Then
                Comando.Parameters("@Qt_MinutoNfeOffLine").Value = .QtMinutoNfeOffLine
            Else
                Comando.Parameters("@Qt_MinutoNfeOffLine").Value = Convert.DBNull
            End If
            ' @Ic_Sincronizado is declared as Bit, so the value assigned must convert to a
            ' boolean; True is stored as 1.
            If Not IsDBNull(ComputadorBO.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The three string fields from here on follow the same empty-to-DBNull rule as the
            ' earlier text fields.
            If ComputadorBO.DsPortaSerial <> Nothing Then
                Comando.Parameters("@Ds_PortaSerial").Value = .DsPortaSerial
            Else
                Comando.Parameters("@Ds_PortaSerial").Value = Convert.DBNull
            End If
            If ComputadorBO.DsCaminhoBaseGunnebo <> Nothing Then
                Comando.Parameters("@Ds_CaminhoBaseGunnebo").Value = .DsCaminhoBaseGunnebo
            Else
                Comando.Parameters("@Ds_CaminhoBaseGunnebo").Value = Convert.DBNull
            End If
            If ComputadorBO.DsIPServidorGunnebo <> Nothing Then
                Comando.Parameters("@Ds_IPServidorGunnebo").Value = .DsIPServidorGunnebo
            Else
                Comando.Parameters("@Ds_IPServidorGunnebo").Value = Convert.DBNull
            End If
            ' These last two values use the IsDBNull test, so they are stored as given, including
            ' zero.
            If Not IsDBNull(ComputadorBO.NoPDVGunnebo) Then
                Comando.Parameters("@No_PDVGunnebo").Value = .NoPDVGunnebo
            Else
                Comando.Parameters("@No_PDVGunnebo").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.QtSegundosEntrarOffLine) Then
                Comando.Parameters("@Qt_SegundosEntrarOffLine").Value = .QtSegundosEntrarOffLine
            Else
                Comando.Parameters("@Qt_SegundosEntrarOffLine").Value = Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Alterar um registro existente na tabela Computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <param name="ComputadorBO">BO parâmetro para ser realizada a operação de alteração</param>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComputadorBO As ComputadorBO) Implements IComputadorDAL._alterar
        ' The update binds the same thirteen parameters with the same NULL rules as _incluir. A
        ' change to one of these rules should be mirrored in _incluir, or the two writes will
        ' store the same BO differently.
        Dim Comando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ComputadorBO
            If ComputadorBO.CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If ComputadorBO.DsCertificado <> Nothing Then
                Comando.Parameters("@Ds_Certificado").Value = .DsCertificado
            Else
                Comando.Parameters("@Ds_Certificado").Value = Convert.DBNull
            End If
            If ComputadorBO.NmComputador <> Nothing Then
                Comando.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                Comando.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If
            If .DsSerie <> Nothing Then
                Comando.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                Comando.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If
            If ComputadorBO.DtMaximaEnvioNfeOffLine <> Nothing Then
                Comando.Parameters("@Dt_MaximaEnvioNfeOffLine").Value = .DtMaximaEnvioNfeOffLine
            Else
                Comando.Parameters("@Dt_MaximaEnvioNfeOffLine").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.NoVersaoTLS) Then
                Comando.Parameters("@No_VersaoTLS").Value = .NoVersaoTLS
            Else
                Comando.Parameters("@No_VersaoTLS").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.QtMinutoNfeOffLine) Then
                Comando.Parameters("@Qt_MinutoNfeOffLine").Value = .QtMinutoNfeOffLine
            Else
                Comando.Parameters("@Qt_MinutoNfeOffLine").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If ComputadorBO.DsPortaSerial <> Nothing Then
                Comando.Parameters("@Ds_PortaSerial").Value = .DsPortaSerial
            Else
                Comando.Parameters("@Ds_PortaSerial").Value = Convert.DBNull
            End If
            If ComputadorBO.DsCaminhoBaseGunnebo <> Nothing Then
                Comando.Parameters("@Ds_CaminhoBaseGunnebo").Value = .DsCaminhoBaseGunnebo
            Else
                Comando.Parameters("@Ds_CaminhoBaseGunnebo").Value = Convert.DBNull
            End If
            If ComputadorBO.DsIPServidorGunnebo <> Nothing Then
                Comando.Parameters("@Ds_IPServidorGunnebo").Value = .DsIPServidorGunnebo
            Else
                Comando.Parameters("@Ds_IPServidorGunnebo").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.NoPDVGunnebo) Then
                Comando.Parameters("@No_PDVGunnebo").Value = .NoPDVGunnebo
            Else
                Comando.Parameters("@No_PDVGunnebo").Value = Convert.DBNull
            End If
            If Not IsDBNull(ComputadorBO.QtSegundosEntrarOffLine) Then
                Comando.Parameters("@Qt_SegundosEntrarOffLine").Value = .QtSegundosEntrarOffLine
            Else
                Comando.Parameters("@Qt_SegundosEntrarOffLine").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is ignored, so an update whose values match no row completes
            ' without any error reaching the caller.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um registro na tabela Computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <param name="CdPessoaUsuaria">Chave primária do tipo inteiro longo</param>
    ''' <param name="NmComputador">Chave primária do tipo caractere</param>
    ''' <param name="DsSerie">Chave primária do tipo caractere</param>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) Implements IComputadorDAL._excluir

        ' The delete command is created with its three key parameters declared, and the lines
        ' below fill their values.
        Dim Comando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsSerie, NmComputador)
        ' Unlike insert and update, the keys are bound unconditionally: a code of 0 is sent as 0
        ' and an empty name as "", never as DBNull. A Nothing string would leave its parameter
        ' without a value and the command would fail.
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Nm_Computador").Value = NmComputador
        Comando.Parameters("@Ds_Serie").Value = DsSerie
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Verifica se determinada Computador existe
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <param name="CdPessoaUsuaria">Chave primária do tipo inteiro longo</param>
    ''' <param name="NmComputador">Chave primária do tipo caracter</param>
    ''' <param name="DsSerie">Chave primária do tipo caracter</param>
    ''' <returns>Lógico se o registro existe</returns>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As Boolean Implements IComputadorDAL._existe
        'obtém a string SQL com a clausula where com os campos chave primária
        Dim SQLSelect As String = ComputadorDalSQL._existeSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador)
        'cria o objeto comando 
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)
        ' Codigo receives the first column of the first row returned, converted to text.
        Dim Codigo As String
        'adiciona os parâmetros
        If CdPessoaUsuaria <> 0 Then
            With SqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NmComputador.Trim = "" Then
            With SqlComando
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If
        If Not DsSerie.Trim = "" Then
            With SqlComando
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        ' ExecuteScalar returns Nothing when no row comes back, and CStr keeps it Nothing. Because
        ' VB compares Nothing and "" as equal, a row whose first column converts to an empty
        ' string also yields False.
        Try
            'executa o comando
            Codigo = CStr(SqlComando.ExecuteScalar)
            'se encontrou o registro retorna verdadeiro, se não retorna falso
            If Codigo <> Nothing Then
                ' True needs only a non-empty first value; the number of matching rows is not
                ' checked.
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Consulta o próximo valor do Identificador da tabela Computadora
    ''' </summary>
    ''' <param name="BDados">Banco de Dados a ser executada a instrução</param>
    ''' <returns>Valor inteiro com o próximo Identificador disponível no sistema</returns>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IComputadorDAL._consultarIdentificador
        ' No filter is involved here: the whole query comes from ComputadorDALSQL and no
        ' parameters are added. VB names are case-insensitive, so ComputadorDALSQL and
        ' ComputadorDalSQL are the same type.
        Dim SQLSelect As String = ComputadorDALSQL._consultarSQLSelectIdentificador
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)
        Try
            ' CType turns a Nothing result, as when no row is returned, into 0. A DBNull result
            ' would throw InvalidCastException, which reaches the caller through the general
            ' catch.
            Return CType(SqlComando.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns one integer for a computer row, binding keys under the same non-zero/non-blank rules
    ''' as _obter. A NULL result is reported as 0, so callers cannot tell a NULL from a stored 0.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As Integer Implements IComputadorDAL._obterNoCheckSum
        Dim SQLSelect As String = ComputadorDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador)
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)

        'adiciona os parâmetros
        If CdPessoaUsuaria <> 0 Then
            With SqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NmComputador.Trim = "" Then
            With SqlComando
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If
        If Not DsSerie.Trim = "" Then
            With SqlComando
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        Try
            ' The scalar query runs once for the DBNull test and, when that test passes, a second
            ' time for the value. With no row, ExecuteScalar gives Nothing, which is not DBNull,
            ' and CType converts it to 0.
            If Not IsDBNull(SqlComando.ExecuteScalar) Then
                Return CType(SqlComando.ExecuteScalar, Integer)
            Else
                Return 0
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the lookups, all three key parameters are always bound, so the SQL from
    ''' _verificarSeComputadorVaiFazerNotaOffLineSQL can reference each of them. A Nothing name or
    ''' series leaves its parameter valueless and the command fails.
    ''' </summary>
    Function _verificarSeComputadorVaiFazerNotaOffLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String) As Date Implements IComputadorDAL._verificarSeComputadorVaiFazerNotaOffLine
        Dim SQLSelect As String = ComputadorDALSQL._verificarSeComputadorVaiFazerNotaOffLineSQL
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)

        With SqlComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With SqlComando
            .Parameters.Add("@NmComputador", SqlDbType.VarChar)
            .Parameters("@NmComputador").Value = NmComputador
        End With
        With SqlComando
            .Parameters.Add("@DsSerie", SqlDbType.VarChar)
            .Parameters("@DsSerie").Value = DsSerie
        End With

        Try
            ' A NULL result returns Nothing, which for Date is Date.MinValue, so callers should
            ' compare against that rather than test for null. A missing row gives the same
            ' Date.MinValue, through CType on Nothing.
            If Not IsDBNull(SqlComando.ExecuteScalar) Then
                Return CType(SqlComando.ExecuteScalar, Date)
            Else
                Return Nothing
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a non-query with the three keys bound; what it changes lies entirely in the SQL from
    ''' _colocarEmissaoNfceEmOffLineSQL. The affected-row count is not returned, so a key matching
    ''' no row goes unnoticed.
    ''' </summary>
    Sub _colocarEmissaoNfceEmOffLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String) Implements IComputadorDAL._colocarEmissaoNfceEmOffLine
        Dim SQLSelect As String = ComputadorDALSQL._colocarEmissaoNfceEmOffLineSQL
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)

        With SqlComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With SqlComando
            .Parameters.Add("@NmComputador", SqlDbType.VarChar)
            .Parameters("@NmComputador").Value = NmComputador
        End With
        With SqlComando
            .Parameters.Add("@DsSerie", SqlDbType.VarChar)
            .Parameters("@DsSerie").Value = DsSerie
        End With

        Try
            SqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Binds parameters exactly as _colocarEmissaoNfceEmOffLine does but runs the text from
    ''' _colocarEmissaoNfceEmOnLineSQL. Both keep the (user, name, series) argument order.
    ''' </summary>
    Sub _colocarEmissaoNfceEmOnLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String) Implements IComputadorDAL._colocarEmissaoNfceEmOnLine
        Dim SQLSelect As String = ComputadorDALSQL._colocarEmissaoNfceEmOnLineSQL
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)

        With SqlComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With SqlComando
            .Parameters.Add("@NmComputador", SqlDbType.VarChar)
            .Parameters("@NmComputador").Value = NmComputador
        End With
        With SqlComando
            .Parameters.Add("@DsSerie", SqlDbType.VarChar)
            .Parameters("@DsSerie").Value = DsSerie
        End With

        Try
            SqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reads one integer for the computer with all three keys always bound. NULL gives 0, so a
    ''' caller cannot tell an unset value from a stored 0.
    ''' </summary>
    Function _ObterTempoParaEntrarOffLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String) As Integer Implements IComputadorDAL._ObterTempoParaEntrarOffLine
        Dim SQLSelect As String = ComputadorDALSQL._ObterTempoParaEntrarOffLineSQL
        Dim SqlComando As New SqlCommand(SQLSelect, BDados.Conexao)

        With SqlComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With SqlComando
            .Parameters.Add("@NmComputador", SqlDbType.VarChar)
            .Parameters("@NmComputador").Value = NmComputador
        End With
        With SqlComando
            .Parameters.Add("@DsSerie", SqlDbType.VarChar)
            .Parameters("@DsSerie").Value = DsSerie
        End With

        Try
            ' As in _obterNoCheckSum, a first execution tests for DBNull and a second supplies the
            ' value, so a missing row also yields 0 through CType.
            If Not IsDBNull(SqlComando.ExecuteScalar) Then
                Return CType(SqlComando.ExecuteScalar, Integer)
            Else
                Return 0
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSQLeParametro(SqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Cria o objeto command e prepara o mesmo para ser usado para cada registro
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada</param>
    ''' <returns>Objeto Command preparado para executar a instrução SQL InsertInto</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        'Obter o SQL a ser executado
        Dim SQLInsertInto As String = ComputadorDalSQL._consultarSQLInsert
        'Criando a instrução Sql
        Dim comando As New SqlCommand(SQLInsertInto, conexao)

        'Atribuir aos parâmetros valores vazios
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Each Add gives the name, SQL type, size and source column. The size is ignored for
        ' fixed-length types such as Int, Bit and DateTime; for VarChar it sets the declared
        ' length, for example 8 for @Ds_PortaSerial and 15 for @Ds_IPServidorGunnebo. The source
        ' column matters only when a data adapter drives the command.
        comando.Parameters.Add("@Ds_Certificado", SqlDbType.VarChar, 100, "Ds_Certificado")
        comando.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        comando.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 50, "Ds_Serie")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 5, "Ic_Sincronizado")
        comando.Parameters.Add("@Dt_MaximaEnvioNfeOffLine", SqlDbType.DateTime, 15, "Dt_MaximaEnvioNfeOffLine")
        comando.Parameters.Add("@No_VersaoTLS", SqlDbType.Int, 10, "No_VersaoTLS")
        comando.Parameters.Add("@Qt_MinutoNfeOffLine", SqlDbType.Int, 10, "Qt_MinutoNfeOffLine")
        comando.Parameters.Add("@Ds_PortaSerial", SqlDbType.VarChar, 8, "Ds_PortaSerial")
        comando.Parameters.Add("@Ds_CaminhoBaseGunnebo", SqlDbType.VarChar, 100, "Ds_CaminhoBaseGunnebo")
        comando.Parameters.Add("@Ds_IPServidorGunnebo", SqlDbType.VarChar, 15, "Ds_IPServidorGunnebo")
        comando.Parameters.Add("@No_PDVGunnebo", SqlDbType.Int, 10, "No_PDVGunnebo")
        comando.Parameters.Add("@Qt_SegundosEntrarOffLine", SqlDbType.Int, 10, "Qt_SegundosEntrarOffLine")
        ' The parameters carry no values yet, and _incluir must assign every one before
        ' ExecuteNonQuery.
        Return comando

    End Function

    ''' <summary>
    ''' Cria o objeto command e prepara o mesmo para ser usado para cada registro
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada</param>
    ''' <returns>Objeto Command preparado para executar a instrução SQL Update</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        'Obter o SQL a ser executado
        Dim SQLUpdate As String = ComputadorDalSQL._consultarSQLUpdate
        'Criar a instrução SQL
        Dim comando As New SqlCommand(SQLUpdate, conexao)

        'Atribuir aos parâmetros valores vazios
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Declares the same thirteen parameters with the same types and sizes as
        ' _consultarComandoIncluir. A column change must be applied in both helpers and in both
        ' methods that fill their values.
        comando.Parameters.Add("@Ds_Certificado", SqlDbType.VarChar, 100, "Ds_Certificado")
        comando.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        comando.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 50, "Ds_Serie")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 5, "Ic_Sincronizado")
        comando.Parameters.Add("@Dt_MaximaEnvioNfeOffLine", SqlDbType.DateTime, 15, "Dt_MaximaEnvioNfeOffLine")
        comando.Parameters.Add("@No_VersaoTLS", SqlDbType.Int, 10, "No_VersaoTLS")
        comando.Parameters.Add("@Qt_MinutoNfeOffLine", SqlDbType.Int, 10, "Qt_MinutoNfeOffLine")
        comando.Parameters.Add("@Ds_PortaSerial", SqlDbType.VarChar, 8, "Ds_PortaSerial")
        comando.Parameters.Add("@Ds_CaminhoBaseGunnebo", SqlDbType.VarChar, 100, "Ds_CaminhoBaseGunnebo")
        comando.Parameters.Add("@Ds_IPServidorGunnebo", SqlDbType.VarChar, 15, "Ds_IPServidorGunnebo")
        comando.Parameters.Add("@No_PDVGunnebo", SqlDbType.Int, 10, "No_PDVGunnebo")
        comando.Parameters.Add("@Qt_SegundosEntrarOffLine", SqlDbType.Int, 10, "Qt_SegundosEntrarOffLine")
        ' The command is returned with empty values for _alterar to fill.
        Return comando

    End Function

    ''' <summary>
    ''' Cria o objeto command e prepara o mesmo para ser usado para cada registro
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada</param>
    ''' <returns>Objeto Command preparado para executar a Instrução SQL Delete</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As Data.Common.DbCommand
        'Pegar o SQL a ser executado
        Dim SQLSelect As String = ComputadorDalSQL._consultarSQLDelete
        'Cria um objeto Comando com os parâmetros passados
        Dim comando As New SqlCommand(SQLSelect, conexao)

        'Adiciona os parâmetros de exclusão ao comando
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' @Ds_Serie is declared here with length 100, against 50 in the insert and update helpers.
        comando.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 100, "Ds_Serie")
        comando.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        ' The command is returned without values, and _excluir binds the three keys on it.
        Return comando

    End Function

End Class
