' Maps the ItemReceitaBO record, keyed by CdPessoaUsuaria, CdSeqReceita and NoItemReceita, onto
' SQL Server through SqlClient commands. The statement text comes from ItemReceitaDALSQL. The
' methods here bind parameters, run the command on the connection held by the BancoDeDados
' argument, and return a reader, a scalar or nothing. Every execution wraps a SqlException in
' ExecuteSqlException and keeps the original as the inner exception. Callers reach the Private
' methods through the IItemReceitaDAL interface they implement. The helpers in the SQL Server
' region build the fixed-parameter commands used for insert, update, delete and the PAF checksum
' update. Nothing in the class opens or closes the connection, so it must already be open when any
' method runs.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' No instance state is kept and each call creates a fresh command, so one instance can serve
''' successive calls. All commands run on the single connection passed in through BDados.
''' </summary>
Public Class ItemReceitaDALSqlServer
    Implements IItemReceitaDAL
#Region "DAO"
    ''' <summary>
    ''' Executa um comando Select em SQL, PostgreSQL ou Firebird, trata erro 
    ''' da consulta com o SGDB e o prepara para carregamento do objeto business.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdSeqReceita">Cd_SeqReceita</param>
    ''' <param name="NoItemReceita">No_ItemReceita</param>
    ''' <returns>DataReader do tipo DbDataReader</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdSeqReceita As Integer = Nothing, Optional ByVal NoItemReceita As Integer = Nothing) As DbDataReader Implements IItemReceitaDAL._consultar
        Const metodo As String = "_consultar"
        ' The same three key values feed both the SQL builder and the parameter binding below. The
        ' placeholders in the generated text must therefore match the names added here, which have
        ' no underscores, unlike the insert, update and delete commands.
        Dim comando As String = ItemReceitaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
        Dim cmm As New SqlCommand(comando, BDados.Conexao)

        ' An Integer compared with Nothing is compared with 0, so a key of 0 is treated as not
        ' supplied and gets no parameter. For example, CdPessoaUsuaria = 5 with the other two keys
        ' at 0 binds only @CdPessoaUsuaria.
        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqReceita <> Nothing Then
            With cmm
                .Parameters.Add("@CdSeqReceita", SqlDbType.Int)
                .Parameters("@CdSeqReceita").Value = CdSeqReceita
            End With
        End If
        If NoItemReceita <> Nothing Then
            With cmm
                .Parameters.Add("@NoItemReceita", SqlDbType.Int)
                .Parameters("@NoItemReceita").Value = NoItemReceita
            End With
        End If

        Try
            Dim reader As SqlDataReader
            ' The reader is returned open and the caller owns it and must close it. While it is
            ' open, the shared connection cannot run another command unless multiple active result
            ' sets are enabled.
            reader = cmm.ExecuteReader()
            Return reader
        Catch ex As SqlException
            ' The SQL error is rethrown as ExecuteSqlException, with a message composed by
            ' ParaString.MergeSqlEParametro from the command and the error, and with the
            ' SqlException as inner exception. Any other exception propagates through the second
            ' Catch.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa um comando Select em SQL, PostgreSQL ou Firebird, trata erro 
    ''' da consulta com o SGDB e o prepara para carregamento do objeto business.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdSeqReceita">Cd_SeqReceita</param>
    ''' <param name="NoItemReceita">No_ItemReceita</param>
    ''' <returns>DataReader do tipo DbDataReader</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As DbDataReader Implements IItemReceitaDAL._obter
        Const metodo As String = "_obter"
        ' Binds the same way as _consultar, but all three keys are required arguments passed
        ' ByRef. A key of 0 still means its parameter is omitted.
        Dim comando As String = ItemReceitaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
        Dim cmm As New SqlCommand(comando, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqReceita <> Nothing Then
            With cmm
                .Parameters.Add("@CdSeqReceita", SqlDbType.Int)
                .Parameters("@CdSeqReceita").Value = CdSeqReceita
            End With
        End If
        If NoItemReceita <> Nothing Then
            With cmm
                .Parameters.Add("@NoItemReceita", SqlDbType.Int)
                .Parameters("@NoItemReceita").Value = NoItemReceita
            End With
        End If

        Try
            Dim reader As SqlDataReader
            reader = cmm.ExecuteReader()
            Return reader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa um comando Insert em SQL, PostgreSQL ou Firebird, trata erro da
    ''' inserção com o SGDB.
    ''' </summary>
    ''' <param name="ItemReceitaBO">Objeto business</param>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO) Implements IItemReceitaDAL._incluir
        Const metodo As String = "_incluir"
        ' The command arrives with all eight parameters declared but without values, so each one
        ' must be assigned here before ExecuteNonQuery.
        Dim cmm As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ItemReceitaBO
            ' Integer columns use 0 as their null marker: CdCentroDeResultado = 0 is stored as
            ' NULL, while 12 is stored as 12.
            If .CdCentroDeResultado <> Nothing Then cmm.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado Else cmm.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
            If .CdContaGerencial <> Nothing Then cmm.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmm.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdSeqReceita <> Nothing Then cmm.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita Else cmm.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            ' IcSincronizado and VlLancamento are tested with IsDBNull instead of against Nothing.
            ' A False or 0 is therefore sent as that value, and only a DBNull held in the property
            ' becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' Only a Nothing reference becomes NULL; any string object is sent, cut to the
            ' 200-character parameter size declared in _consultarComandoIncluir.
            If .NmHistoricoComplementar IsNot Nothing Then cmm.Parameters("@Nm_HistoricoComplementar").Value = .NmHistoricoComplementar Else cmm.Parameters("@Nm_HistoricoComplementar").Value = Convert.DBNull
            ' Key columns follow the same 0-to-NULL rule, so an item whose NoItemReceita is still
            ' 0 is inserted with NULL in that column; _obterNoItemReceita is the method here that
            ' produces a value for it.
            If .NoItemReceita <> Nothing Then cmm.Parameters("@No_ItemReceita").Value = .NoItemReceita Else cmm.Parameters("@No_ItemReceita").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamento) Then cmm.Parameters("@Vl_Lancamento").Value = .VlLancamento Else cmm.Parameters("@Vl_Lancamento").Value = Convert.DBNull
        End With
        Try
            ' The insert returns nothing to the caller; _consultarIdentificador reads the last
            ' identifier through a separate query on the same connection.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Executa um comando Update em SQL, PostgreSQL ou Firebird, trata erro 
    ''' da atualização com o SGDB e o prepara para carregamento do objeto 
    ''' business.
    ''' </summary>
    ''' <param name="ItemReceitaBO">Objeto business</param>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO) Implements IItemReceitaDAL._alterar
        Const metodo As String = "_alterar"
        ' Binds exactly the same eight values as _incluir with the same null rules, including the
        ' key columns. Which of them the UPDATE uses to pick the row is set by the text from
        ' ItemReceitaDALSQL._consultarSQLUpdate.
        Dim cmm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ItemReceitaBO
            If .CdCentroDeResultado <> Nothing Then cmm.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado Else cmm.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
            If .CdContaGerencial <> Nothing Then cmm.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmm.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdSeqReceita <> Nothing Then cmm.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita Else cmm.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If .NmHistoricoComplementar IsNot Nothing Then cmm.Parameters("@Nm_HistoricoComplementar").Value = .NmHistoricoComplementar Else cmm.Parameters("@Nm_HistoricoComplementar").Value = Convert.DBNull
            If .NoItemReceita <> Nothing Then cmm.Parameters("@No_ItemReceita").Value = .NoItemReceita Else cmm.Parameters("@No_ItemReceita").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamento) Then cmm.Parameters("@Vl_Lancamento").Value = .VlLancamento Else cmm.Parameters("@Vl_Lancamento").Value = Convert.DBNull
        End With
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Executa um comando Delete em SQL, PostgreSQL ou Firebird, trata erro 
    ''' da atualização com o SGDB e o prepara para carregamento do objeto 
    ''' business.
    ''' </summary>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) Implements IItemReceitaDAL._excluir
        Const metodo As String = "_excluir"
        ' The delete command comes back with three declared parameters whose values are set on the
        ' next lines.
        Dim cmm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
        ' Unlike the query methods, the keys are sent as given with no 0 test, so a key of 0 is
        ' sent as the value 0 rather than dropped or turned into NULL.
        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmm.Parameters("@Cd_SeqReceita").Value = CdSeqReceita
        cmm.Parameters("@No_ItemReceita").Value = NoItemReceita
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Executa um comando Select que verifica a existência de registro em SQL, 
    ''' PostgreSQL ou Firebird, trata erro da existência com o SGDB.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdSeqReceita">Cd_SeqReceita</param>
    ''' <param name="NoItemReceita">No_ItemReceita</param>
    ''' <returns>Retorna True se o jogo de chaves já estiver cadastrado.</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As Boolean Implements IItemReceitaDAL._existe
        Const metodo As String = "_existe"
        ' The existence query uses the same rule as _consultar: only non-zero keys become
        ' parameters, named without underscores.
        Dim comando As String = ItemReceitaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
        Dim cmm As New SqlCommand(comando, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqReceita <> Nothing Then
            With cmm
                .Parameters.Add("@CdSeqReceita", SqlDbType.Int)
                .Parameters("@CdSeqReceita").Value = CdSeqReceita
            End With
        End If
        If NoItemReceita <> Nothing Then
            With cmm
                .Parameters.Add("@NoItemReceita", SqlDbType.Int)
                .Parameters("@NoItemReceita").Value = NoItemReceita
            End With
        End If

        Dim resultado As String
        Try
            ' ExecuteScalar returns the first column of the first row. With no row it returns
            ' Nothing, which VB string comparison treats as empty, so the method returns False;
            ' any non-empty value returns True.
            resultado = cmm.ExecuteScalar
            If resultado <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa um comando Select para retornar o último Identificador criado
    ''' trata erro da inserção com o SGDB.
    ''' </summary>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemReceitaDAL._consultarIdentificador
        Const metodo As String = "_consultarIdentificador"
        Dim comando As String
        ' The statement takes no parameters, so the result depends only on what the SQL text
        ' selects; the returned scalar is converted to Integer on return.
        comando = ItemReceitaDALSQL._consultarSQLSelectIdentificador
        Dim cmm As New SqlCommand(comando, BDados.Conexao)
        Try
            Return cmm.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa o comando para a geração do valor No_ItemReceita.
    ''' </summary>
    Private Function _obterNoItemReceita(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSeqReceita As Integer) As Integer Implements IItemReceitaDAL._obterNoItemReceita
        Const metodo As String = "_atualizarNoItemReceita"
        ' The SQL text takes no arguments here. The two parent keys are bound below only when
        ' non-zero, by the same rule as the query methods, and the scalar is converted to Integer
        ' as the generated No_ItemReceita.
        Dim comando As String = ItemReceitaDALSQL._obterNoItemReceitaSQL()
        Dim cmm As New SqlCommand(comando, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqReceita <> Nothing Then
            With cmm
                .Parameters.Add("@CdSeqReceita", SqlDbType.Int)
                .Parameters("@CdSeqReceita").Value = CdSeqReceita
            End With
        End If

        Try
            Return cmm.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa um comando Select que obtem o checksum do cadastro.
    ''' trata erro da consulta com o SGDB.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdSeqReceita">Cd_SeqReceita</param>
    ''' <param name="NoItemReceita">No_ItemReceita</param>
    ''' <returns>Retorna o checksum do registro, ou 0 se não houver.</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As Integer Implements IItemReceitaDAL._obterNoCheckSum
        Const metodo As String = "_existe"
        ' Binds the three keys under the same non-zero rule as _consultar, so a key of 0 leaves
        ' its placeholder unbound.
        Dim comando As String = ItemReceitaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
        Dim cmm As New SqlCommand(comando, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqReceita <> Nothing Then
            With cmm
                .Parameters.Add("@CdSeqReceita", SqlDbType.Int)
                .Parameters("@CdSeqReceita").Value = CdSeqReceita
            End With
        End If
        If NoItemReceita <> Nothing Then
            With cmm
                .Parameters.Add("@NoItemReceita", SqlDbType.Int)
                .Parameters("@NoItemReceita").Value = NoItemReceita
            End With
        End If

        Try
            ' A DBNull scalar, meaning the record holds no checksum, returns 0. With no matching
            ' row, ExecuteScalar gives Nothing, which converts to Integer 0 on the Else path.
            If IsDBNull(cmm.ExecuteScalar()) Then
                Return 0
            Else
                Return cmm.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Prepara o comando Update de checksum no registro PAF.
    ''' trata erro da atualização com o SGDB.
    ''' </summary>
    ''' <param name="ItemReceitaBO">Objeto ItemReceitaBO</param>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO) Implements IItemReceitaDAL._atualizarCheckSumDeRegistroPAF
        Const metodo As String = "_atualizarCheckSumDeRegistroPAF"
        ' Only CdSeqReceita and NoItemReceita are bound; the object's CdPessoaUsuaria is not sent
        ' to this command.
        Dim cmm As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ItemReceitaBO
            ' A 0 value is sent as NULL, the same marker convention as _incluir, written here with
            ' = Nothing and the branches swapped.
            If .CdSeqReceita = Nothing Then
                cmm.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            Else
                cmm.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita
            End If

            If .NoItemReceita = Nothing Then
                cmm.Parameters("@No_ItemReceita").Value = Convert.DBNull
            Else
                cmm.Parameters("@No_ItemReceita").Value = .NoItemReceita
            End If

        End With
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update from
    ''' ItemReceitaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL with no parameters. It therefore acts
    ''' on whatever rows that statement covers, not on a single item.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemReceitaDAL._atualizarCheckSumDeTabelaPAF
        Const metodo As String = "_atualizarCheckSumDeTabelaPAF"
        Dim cmm As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemReceitaDAL._validarCheckSumDeTabelaPAF

        Const metodo As String = "_validarCheckSumDeTabelaPAF"
        ' The table check has no parameters; its single scalar decides the result.
        Dim comando As String = ItemReceitaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmm As New SqlCommand(comando, BDados.Conexao)
        Dim resultado As Boolean = False
        Try
            ' The result is True only when the scalar equals 0, and False for any other value. The
            ' comparison is late-bound on the Object returned by ExecuteScalar.
            If cmm.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemReceitaBO As ItemReceitaBO) As Boolean Implements IItemReceitaDAL._validarCheckSumDeRegistroPAF
        Const metodo As String = "_validarCheckSumDeRegistroPAF"
        ' Checks one record picked by the object's CdSeqReceita and NoItemReceita, with the same
        ' rule as the table version: a scalar of 0 gives True, and anything else leaves resultado
        ' at its default False.
        Dim comando As String = ItemReceitaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmm As New SqlCommand(comando, BDados.Conexao)
        Dim resultado As Boolean
        ' The parameters are declared inline rather than through a helper, using the same
        ' underscore names as the per-record checksum update command.
        cmm.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        cmm.Parameters.Add("@No_ItemReceita", SqlDbType.Int, 10, "No_ItemReceita")
        With ItemReceitaBO
            ' A 0 key is sent as NULL. For example, CdSeqReceita = 7 and NoItemReceita = 0 send 7
            ' and NULL.
            If .CdSeqReceita <> Nothing Then
                cmm.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita
            Else
                cmm.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            End If
            If .NoItemReceita <> Nothing Then
                cmm.Parameters("@No_ItemReceita").Value = .NoItemReceita
            Else
                cmm.Parameters("@No_ItemReceita").Value = Convert.DBNull
            End If

        End With
        Try
            If cmm.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "SQL Server"
    ''' <summary>
    ''' Cria o parâmetro command com os comentários da tabela.
    ''' </summary>
    ''' <param name="conexao">Objeto Conexao já preenchido.</param>
    ''' <returns>Objeto Command instanciado</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Builds the INSERT command with all eight parameters declared and empty; _incluir fills
        ' them. The fourth argument of each Add is the source column name, which a DataAdapter
        ' uses to pull values from a DataRow.
        Dim cmm As SqlCommand
        Dim comando As String

        comando = ItemReceitaDALSQL._consultarSQLInsert()
        cmm = New SqlCommand(comando, conexao)
        ' For Int and Bit, SqlClient ignores the size argument because those types have fixed
        ' length. The Decimal parameter sets no Precision or Scale, so SqlClient infers them from
        ' each value.
        cmm.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
        cmm.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Strings longer than the declared size of 200 are truncated to 200 characters when sent.
        cmm.Parameters.Add("@Nm_HistoricoComplementar", SqlDbType.VarChar, 200, "Nm_HistoricoComplementar")
        cmm.Parameters.Add("@No_ItemReceita", SqlDbType.Int, 10, "No_ItemReceita")
        cmm.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        Return cmm
    End Function

    ''' <summary>
    ''' Cria o parâmetro command com os comentários da tabela.
    ''' </summary>
    ''' <param name="conexao">Objeto Conexao já preenchido.</param>
    ''' <returns>Objeto Command instanciado</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim cmm As SqlCommand
        Dim comando As String

        ' Declares the same eight parameters as the insert command. SqlClient matches parameters
        ' by name, so their order is free, but the names must match the placeholders in
        ' ItemReceitaDALSQL._consultarSQLUpdate exactly.
        comando = ItemReceitaDALSQL._consultarSQLUpdate()
        cmm = New SqlCommand(comando, conexao)
        cmm.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
        cmm.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@Nm_HistoricoComplementar", SqlDbType.VarChar, 200, "Nm_HistoricoComplementar")
        cmm.Parameters.Add("@No_ItemReceita", SqlDbType.Int, 10, "No_ItemReceita")
        cmm.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        Return cmm
    End Function

    ''' <summary>
    ''' Cria o parâmetro command com os comentários da tabela.
    ''' </summary>
    ''' <param name="conexao">Objeto Conexao já preenchido.</param>
    ''' <returns>Objeto Command instanciado</returns>
    ''' <remarks>Include os parametros referentes aos campos PK(Primary Keys)</remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As DbCommand
        Dim cmm As SqlCommand
        Dim comando As String

        ' The DELETE text is built without arguments; the three key parameters receive their
        ' values in _excluir after this method returns.
        comando = ItemReceitaDALSQL._consultarSQLDelete
        cmm = New SqlCommand(comando, conexao)
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        cmm.Parameters.Add("@No_ItemReceita", SqlDbType.Int, 10, "No_ItemReceita")
        Return cmm
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmm As SqlCommand
        Dim comando As String

        ' Builds the per-record checksum update with two Int parameters, which
        ' _atualizarCheckSumDeRegistroPAF fills from the business object.
        comando = ItemReceitaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        cmm = New SqlCommand(comando, conexao)
        cmm.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        cmm.Parameters.Add("@No_ItemReceita", SqlDbType.Int, 10, "No_ItemReceita")
        Return cmm
    End Function

    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmm As SqlCommand
        Dim comando As String

        ' The table-wide checksum command takes no parameters, so it is returned as soon as it is
        ' created.
        comando = ItemReceitaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        cmm = New SqlCommand(comando, conexao)
        Return cmm
    End Function
#End Region
End Class
