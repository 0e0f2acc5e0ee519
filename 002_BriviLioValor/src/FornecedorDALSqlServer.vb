' Reads and writes supplier rows, and the person rows that share their code, on SQL Server through
' ADO.NET commands bound to the connection held by a BancoDeDados. Each interface method takes its
' SQL text from FornecedorDALSQL, or from PessoaDALSQL for the person existence test, builds a new
' SqlCommand, fills its parameters and runs it as a reader, a scalar or a non-query. Write
' commands come from private factory methods that declare every parameter; the calling method then
' maps each business-object property to a value or to DBNull. The supplier code doubles as the
' person code: _incluirPessoa, _alterarPessoa and the per-row checksum update all bind
' CdFornecedor where a person key is expected. Any SqlException raised while a command executes is
' rethrown as ExecuteSqlException, with the original kept as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are implemented by Private methods, so callers reach them only through an
''' IFornecedorDAL reference. The exceptions are _obterPessoa, _alterarPessoa, _excluirPessoa and
''' _existePessoa, which have no modifier and are therefore Public on the class as well. The class
''' holds no fields, so every call works only on the BancoDeDados it is given and on locals.
''' </summary>
Public Class FornecedorDALSqlServer
    Implements IFornecedorDAL


#Region "Membros de IFornecedorDAL"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As System.Data.Common.DbDataReader Implements IFornecedorDAL._consultar
        ' The SQL text is built from the same four arguments, and parameters are added below under
        ' matching conditions. Any placeholder the text contains for an argument that is left at
        ' its default would have no parameter bound to it.
        Dim sql As String = FornecedorDALSQL._consultarSQLSelect(CdFornecedor, CdPessoaUsuaria, CdCgcCpf, NmPessoa)

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        ' CdFornecedor is an Int32, so comparing it with Nothing compares it with 0; a code of 0
        ' is treated as "no filter" and cannot be searched for.
        If CdFornecedor <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing argument is
        ' skipped here in the same way as "".
        If CdCgcCpf <> String.Empty Then
            With cmdSelect
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        If NmPessoa <> String.Empty Then
            With cmdSelect
                .Parameters.Add("@NmPessoa", SqlDbType.VarChar)
                .Parameters("@NmPessoa").Value = NmPessoa
            End With
        End If

        ' No CommandBehavior is passed, so closing the reader leaves BDados.Conexao open. The
        ' caller owns the reader and must close it: while it is open, SQL Server refuses another
        ' command on the same connection unless multiple active result sets are enabled.
        Try
            Dim dr As SqlDataReader
            dr = cmdSelect.ExecuteReader
            Return (dr)

        Catch ex As System.Data.SqlClient.SqlException
            ' ParaString.MergeSqlEParametro builds the message from the failed command and the
            ' exception, and ex is passed on as the inner exception. Exceptions of any other type
            ' reach the next handler and are thrown again without being wrapped.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Fetches the supplier identified by the code pair, using the same "zero means absent" rule as
    ''' _consultar. The arguments are ByRef but are only read here. Ownership of the returned reader
    ''' is the same as in _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IFornecedorDAL._obter
        Dim sql As String = FornecedorDALSQL._obterSQLSelect(CdFornecedor, CdPessoaUsuaria)

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        ' When both codes are 0 no parameter is bound, so what the query then selects depends
        ' entirely on the text that FornecedorDALSQL._obterSQLSelect produces for zeros.
        If CdFornecedor <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = cmdSelect.ExecuteReader
            Return (dr)

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Inserts one supplier row from FornecedorBO. Every one of the eight parameters declared by
    ''' _consultarComandoIncluir is assigned a value before execution, either the property value or
    ''' DBNull. Only the supplier columns are written; the matching person row is handled separately
    ''' by _incluirPessoa.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) Implements IFornecedorDAL._incluir
        Dim cmdIncluir As DbCommand
        ' A new command is built on each call, so no parameter values carry over from an earlier
        ' insert.
        cmdIncluir = _consultarComandoIncluir(BDados.Conexao)

        With cmdIncluir

            ' This branch writes DBNull only when the property itself holds DBNull. Any other
            ' value, including 0, is sent as it stands.
            If Not IsDBNull(FornecedorBO.CdAgencia) Then
                .Parameters("@Cd_Agencia").Value = FornecedorBO.CdAgencia
            Else
                .Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.CdBanco) Then
                .Parameters("@Cd_Banco").Value = FornecedorBO.CdBanco
            Else
                .Parameters("@Cd_Banco").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.CdConta) Then
                .Parameters("@Cd_Conta").Value = FornecedorBO.CdConta
            Else
                .Parameters("@Cd_Conta").Value = Convert.DBNull
            End If

            ' The code fields follow a different rule: 0 is written as DBNull. For example,
            ' CdFornecedor = 0 inserts a NULL code, while CdFornecedor = 12 inserts 12.
            If FornecedorBO.CdFornecedor <> Nothing Then
                .Parameters("@Cd_Fornecedor").Value = FornecedorBO.CdFornecedor
            Else
                .Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If

            If FornecedorBO.CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = FornecedorBO.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only a Nothing reference becomes DBNull. An empty string is sent as an empty
            ' VarChar, so "" and Nothing end up as different values in the column.
            If Not FornecedorBO.DsEMail Is Nothing Then
                .Parameters("@Ds_EMail").Value = FornecedorBO.DsEMail
            Else
                .Parameters("@Ds_EMail").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.IcSincronizado) Then
                .Parameters("@Ic_Sincronizado").Value = FornecedorBO.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not FornecedorBO.NmObservacao Is Nothing Then
                .Parameters("@Nm_Observacao").Value = FornecedorBO.NmObservacao
            Else
                .Parameters("@Nm_Observacao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so an insert that touches no row returns
            ' normally.
            cmdIncluir.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Updates a supplier row with the same property-to-parameter mapping as _incluir. Which row is
    ''' changed is decided by the SQL from FornecedorDALSQL._consultarSQLUpdate together with the
    ''' bound codes. Every declared parameter is assigned, so any column that the statement sets is
    ''' overwritten, with DBNull where the property is empty by these rules.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) Implements IFornecedorDAL._alterar
        Dim cmdAtualizar As DbCommand
        ' The update factory declares the same eight parameters as the insert factory. A column
        ' added to one of them must be added to the other and to both mapping blocks.
        cmdAtualizar = _consultarComandoAtualizar(BDados.Conexao)

        With cmdAtualizar

            If Not IsDBNull(FornecedorBO.CdAgencia) Then
                .Parameters("@Cd_Agencia").Value = FornecedorBO.CdAgencia
            Else
                .Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.CdBanco) Then
                .Parameters("@Cd_Banco").Value = FornecedorBO.CdBanco
            Else
                .Parameters("@Cd_Banco").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.CdConta) Then
                .Parameters("@Cd_Conta").Value = FornecedorBO.CdConta
            Else
                .Parameters("@Cd_Conta").Value = Convert.DBNull
            End If

            ' If CdFornecedor is 0, @Cd_Fornecedor is DBNull, and a comparison with NULL in SQL
            ' matches no row.
            If FornecedorBO.CdFornecedor <> Nothing Then
                .Parameters("@Cd_Fornecedor").Value = FornecedorBO.CdFornecedor
            Else
                .Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If

            If FornecedorBO.CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = FornecedorBO.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not FornecedorBO.DsEMail Is Nothing Then
                .Parameters("@Ds_EMail").Value = FornecedorBO.DsEMail
            Else
                .Parameters("@Ds_EMail").Value = Convert.DBNull
            End If

            If Not IsDBNull(FornecedorBO.IcSincronizado) Then
                .Parameters("@Ic_Sincronizado").Value = FornecedorBO.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not FornecedorBO.NmObservacao Is Nothing Then
                .Parameters("@Nm_Observacao").Value = FornecedorBO.NmObservacao
            Else
                .Parameters("@Nm_Observacao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The row count is discarded here too, so an update that matches nothing raises no
            ' error.
            cmdAtualizar.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the supplier row for the code pair. Unlike the read methods, both values are bound
    ''' unconditionally, so a 0 is sent as 0 and not as DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) Implements IFornecedorDAL._excluir
        Dim cmdExcluir As DbCommand
        ' The factory declares @Cd_Fornecedor and @Cd_PessoaUsuaria; their values are assigned on
        ' the next lines, not inside the factory.
        cmdExcluir = _consultarComandoExcluir(BDados.Conexao, CdFornecedor, CdPessoaUsuaria)

        With cmdExcluir
            .Parameters("@Cd_Fornecedor").Value = CdFornecedor
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            ' Deleting a row that does not exist is not reported, because the affected-row count
            ' is ignored.
            cmdExcluir.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExcluir, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns whether the first column of the first row of the existence query converts to a
    ''' non-empty string. Codes equal to 0 are left unbound, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFornecedorDAL._existe
        Dim sql As String = FornecedorDALSQL._existeSQLSelect(CdFornecedor, CdPessoaUsuaria)
        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)
        Dim lg As String

        If CdFornecedor <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing, CStr gives Nothing, and VB compares
            ' Nothing as equal to String.Empty, so the result is False. For example, a scalar of 1
            ' gives "1" and True.
            lg = CStr(cmdSelect.ExecuteScalar)
            If lg <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query and converts its scalar to Int32 with CInt. The
    ''' method adds nothing to the value; whatever the query returns is what the caller receives.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IFornecedorDAL._consultarIdentificador
        Dim sql As String = FornecedorDALSQL._consultarSQLSelectIdentificador
        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        Try
            ' CInt rounds a fractional scalar to the nearest even integer and throws if the value
            ' cannot be converted.
            Return CInt(cmdSelect.ExecuteScalar)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number of one supplier as an Integer. A DBNull result becomes
    ''' Nothing, which for an Integer return type reaches the caller as 0. A stored checksum of 0
    ''' and a missing one therefore look the same to the caller.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IFornecedorDAL._obterNoCheckSum
        Dim sql As String = FornecedorDALSQL._obterNoCheckSumSQLSelect(CdFornecedor, CdPessoaUsuaria)

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        ' Same "zero means absent" binding as _obter, so the text built by
        ' _obterNoCheckSumSQLSelect must agree with it about which placeholders appear.
        If CdFornecedor <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            If IsDBNull(cmdSelect.ExecuteScalar) = True Then
                Return Nothing
            Else
                Return CInt(cmdSelect.ExecuteScalar)
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) Implements IFornecedorDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdUpDateCheckSum As DbCommand
        ' This factory declares only @Cd_Pessoa, so the single assignment below fills every
        ' parameter the command has.
        cmdUpDateCheckSum = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cmdUpDateCheckSum
            If FornecedorBO.CdFornecedor <> Nothing Then
                .Parameters("@Cd_Pessoa").Value = FornecedorBO.CdFornecedor
            Else
                .Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If
        End With

        Try
            cmdUpDateCheckSum.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdUpDateCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement. It takes no parameters and affects no per-supplier
    ''' state beyond what that SQL does.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFornecedorDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdUpDateCheckSumDeTabela As DbCommand
        cmdUpDateCheckSumDeTabela = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmdUpDateCheckSumDeTabela.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdUpDateCheckSumDeTabela, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True exactly when the validation query's scalar equals 0, and False for any other
    ''' number. For example, a scalar of 0 yields True and a scalar of 3 yields False. The
    ''' comparison is late-bound between Object and an integer literal.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFornecedorDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = FornecedorDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)
        Dim ck As Boolean = False

        Try
            ' ck starts as False and is set to True only by this test, so any non-zero scalar
            ' leaves it False.
            If cmdSelect.ExecuteScalar = 0 Then ck = True

            Return ck
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) As Boolean Implements IFornecedorDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = FornecedorDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)
        Dim ck As Boolean

        With FornecedorBO
            ' @Cd_Pessoa is added only for a nonzero supplier code. With code 0 the command has no
            ' such parameter, and a query that refers to it fails with a SqlException, which is
            ' wrapped below.
            If .CdFornecedor <> Nothing Then
                cmdSelect.Parameters.Add("@Cd_Pessoa", SqlDbType.Int)
                cmdSelect.Parameters("@Cd_Pessoa").Value = .CdFornecedor
            End If

        End With
        Try
            If cmdSelect.ExecuteScalar = 0 Then ck = True

            Return ck

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks suppliers up by their CGC/CPF string and returns an open reader that the caller must
    ''' close. The lookup goes through the FornecedorDALSQL text built for that value.
    ''' </summary>
    Private Function _obterFornecedorPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String) As System.Data.Common.DbDataReader Implements IFornecedorDAL._obterFornecedorPeloCdCgcCpf
        Dim sql As String = FornecedorDALSQL._obterFornecedorPeloCdCgcCpfSQL(CdCgcCpf)

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        ' An empty or Nothing CdCgcCpf binds no parameter, so the produced text must not refer to
        ' @CdCgcCpf in that case.
        If CdCgcCpf <> String.Empty Then
            With cmdSelect
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = cmdSelect.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements IFornecedorDAL._obterPessoa
        Dim sql As String = FornecedorDALSQL._obterPessoaSQL(CdPessoa)

        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)

        If CdPessoa <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = cmdSelect.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a PessoaBO from the supplier's own fields, then inserts it as a person row whose code
    ''' is CdFornecedor. Strings are trimmed while they are copied: a name of "  Loja Centro " is
    ''' stored as "Loja Centro". Properties skipped by a guard keep whatever value the
    ''' PessoaBO(BDados) constructor gave them.
    ''' </summary>
    Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) Implements IFornecedorDAL._incluirPessoa
        Dim PessoaBO As New PessoaBO(BDados)
        With FornecedorBO
            ' The person key is taken from the supplier code, which is what lets the checksum
            ' methods bind CdFornecedor to @Cd_Pessoa.
            PessoaBO.CdPessoa = .CdFornecedor
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEpCob = .CdEpCob
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            PessoaBO.NoTipoPessoa = .NoTipoPessoa
            ' Comparing with Nothing compares with the type's default value, so a default date is
            ' not copied and the PessoaBO value is used instead.
            If .DtFundNasc <> Nothing Then
                PessoaBO.DtFundNasc = .DtFundNasc
            End If
            ' The non-empty test also keeps Trim from being called on a Nothing string, because VB
            ' treats Nothing as equal to String.Empty.
            If .NmPessoa <> String.Empty Then
                PessoaBO.NmPessoa = .NmPessoa.Trim
            End If
            If .NmFantasia <> String.Empty Then
                PessoaBO.NmFantasia = .NmFantasia.Trim
            End If
            If .NmFiliacao <> String.Empty Then
                PessoaBO.NmFiliacao = .NmFiliacao.Trim
            End If
            ' A value equal to its type's default is not copied, so the PessoaBO default for
            ' FlIssRetido applies in that case.
            If .FlIssRetido <> Nothing Then
                PessoaBO.FlIssRetido = .FlIssRetido
            End If
            ' House numbers, codes and the remaining fields in this block are copied without a
            ' guard, so their defaults go through to the mapping step unchanged.
            PessoaBO.NoImovel = .NoImovel
            If .DsComplementoCob <> String.Empty Then
                PessoaBO.DsComplementoCob = .DsComplementoCob.Trim
            End If
            PessoaBO.NoImovelCob = .NoImovelCob
            PessoaBO.CdBairro = .CdBairro
            PessoaBO.CdTipoLogradouroCob = .CdTipoLogradouroCob
            PessoaBO.CdTipoLogradouro = .CdTipoLogradouro
            PessoaBO.CdBairroCob = .CdBairroCob
            PessoaBO.CdCidadeCob = .CdCidadeCob
            PessoaBO.CdUfCob = .CdUfCob
            PessoaBO.CdUF = .CdUF
            PessoaBO.CdCidade = .CdCidade
            If .DtInclusao <> Nothing Then
                PessoaBO.DtInclusao = .DtInclusao
            End If
            PessoaBO.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then
                PessoaBO.DsComplemento = .DsComplemento.Trim
            End If
            If .NoChecksumPAF <> String.Empty Then
                PessoaBO.NoChecksumPAF = .NoChecksumPAF
            End If
            If .NmLogradouro <> String.Empty Then
                PessoaBO.NmLogradouro = .NmLogradouro.Trim
            End If
            If .NmLogradouroCob <> String.Empty Then
                PessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim
            End If
            If .DsPontoDeReferencia <> String.Empty Then
                PessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
            End If
        End With

        Dim cmdIncluir As DbCommand
        ' A new command with all thirty-one person parameters declared; every one of them is
        ' assigned in the block below.
        cmdIncluir = _consultarPessoaComandoIncluir(BDados.Conexao)

        With PessoaBO
            ' Integer codes use the zero rule: 0 becomes DBNull, so a supplier whose CdFornecedor
            ' is 0 gets a NULL person key.
            If .CdPessoa <> Nothing Then
                cmdIncluir.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmdIncluir.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If
            If .CdBairro <> Nothing Then
                cmdIncluir.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                cmdIncluir.Parameters("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdBairroCob <> Nothing Then
                cmdIncluir.Parameters("@Cd_BairroCob").Value = .CdBairroCob
            Else
                cmdIncluir.Parameters("@Cd_BairroCob").Value = Convert.DBNull
            End If
            ' String fields become DBNull only when they are Nothing. An empty string copied over
            ' unchanged is sent as "".
            If Not .CdCgcCpf Is Nothing Then
                cmdIncluir.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmdIncluir.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
            End If
            If .CdCidade <> Nothing Then
                cmdIncluir.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                cmdIncluir.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            If .CdCidadeCob <> Nothing Then
                cmdIncluir.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                cmdIncluir.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
            End If
            If Not .CdEp Is Nothing Then
                cmdIncluir.Parameters("@Cd_Ep").Value = .CdEp
            Else
                cmdIncluir.Parameters("@Cd_Ep").Value = Convert.DBNull
            End If
            If Not .CdEpCob Is Nothing Then
                cmdIncluir.Parameters("@Cd_EpCob").Value = .CdEpCob
            Else
                cmdIncluir.Parameters("@Cd_EpCob").Value = Convert.DBNull
            End If
            If Not .CdIEstRg Is Nothing Then
                cmdIncluir.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmdIncluir.Parameters("@Cd_IEstRg").Value = Convert.DBNull
            End If
            If Not .CdIMunicipal Is Nothing Then
                cmdIncluir.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                cmdIncluir.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> Nothing Then
                cmdIncluir.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                cmdIncluir.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            If .CdTipoLogradouroCob <> Nothing Then
                cmdIncluir.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                cmdIncluir.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            End If
            If Not .CdTelefone Is Nothing Then
                cmdIncluir.Parameters("@Cd_Telefone").Value = .CdTelefone
            Else
                cmdIncluir.Parameters("@Cd_Telefone").Value = Convert.DBNull
            End If
            If .CdUF <> Nothing Then
                cmdIncluir.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmdIncluir.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If .CdUfCob <> Nothing Then
                cmdIncluir.Parameters("@Cd_UfCob").Value = .CdUfCob
            Else
                cmdIncluir.Parameters("@Cd_UfCob").Value = Convert.DBNull
            End If
            If Not .DsComplemento Is Nothing Then
                cmdIncluir.Parameters("@Ds_Complemento").Value = .DsComplemento
            Else
                cmdIncluir.Parameters("@Ds_Complemento").Value = Convert.DBNull
            End If
            If Not .DsComplementoCob Is Nothing Then
                cmdIncluir.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                cmdIncluir.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
            End If
            ' A default date becomes DBNull, so a date left at its default is stored as NULL and
            ' not as year 1.
            If .DtFundNasc <> Nothing Then
                cmdIncluir.Parameters("@Dt_FundNasc").Value = .DtFundNasc
            Else
                cmdIncluir.Parameters("@Dt_FundNasc").Value = Convert.DBNull
            End If
            If .DtInclusao <> Nothing Then
                cmdIncluir.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmdIncluir.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If
            ' FlIssRetido, IcSincronizado and the No_ fields become DBNull only when they hold
            ' DBNull itself. A 0 or default value is written as it is.
            If Not IsDBNull(.FlIssRetido) Then
                cmdIncluir.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmdIncluir.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmFantasia Is Nothing Then
                cmdIncluir.Parameters("@Nm_Fantasia").Value = .NmFantasia
            Else
                cmdIncluir.Parameters("@Nm_Fantasia").Value = Convert.DBNull
            End If
            If Not .NmFiliacao Is Nothing Then
                cmdIncluir.Parameters("@Nm_Filiacao").Value = .NmFiliacao
            Else
                cmdIncluir.Parameters("@Nm_Filiacao").Value = Convert.DBNull
            End If
            If Not .NmPessoa Is Nothing Then
                cmdIncluir.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmdIncluir.Parameters("@Nm_Pessoa").Value = Convert.DBNull
            End If
            ' The checksum number is forwarded from the supplier only when it is not an empty
            ' string, and otherwise keeps the PessoaBO default. It is then bound here to an Int
            ' parameter.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmdIncluir.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmdIncluir.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovel) Then
                cmdIncluir.Parameters("@No_Imovel").Value = .NoImovel
            Else
                cmdIncluir.Parameters("@No_Imovel").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovelCob) Then
                cmdIncluir.Parameters("@No_ImovelCob").Value = .NoImovelCob
            Else
                cmdIncluir.Parameters("@No_ImovelCob").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPessoa) Then
                cmdIncluir.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                cmdIncluir.Parameters("@No_TipoPessoa").Value = Convert.DBNull
            End If
            If Not .NmLogradouro Is Nothing Then
                cmdIncluir.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                cmdIncluir.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If Not .NmLogradouroCob Is Nothing Then
                cmdIncluir.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                cmdIncluir.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
            End If
            If Not .DsPontoDeReferencia Is Nothing Then
                cmdIncluir.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
            Else
                cmdIncluir.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
            End If
        End With

        Try
            ' A failure here leaves any supplier row inserted by an earlier _incluir call in
            ' place, because this method does not undo that insert.
            cmdIncluir.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the person row that shares the supplier's code. It uses the same copy-and-trim step
    ''' and the same value-or-DBNull mapping as _incluirPessoa, which means a change to one of the
    ''' two copy blocks must be repeated in the other.
    ''' </summary>
    Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) Implements IFornecedorDAL._alterarPessoa
        Dim PessoaBO As New PessoaBO(BDados)
        With FornecedorBO
            PessoaBO.CdPessoa = .CdFornecedor
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEpCob = .CdEpCob
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            PessoaBO.NoTipoPessoa = .NoTipoPessoa
            If .DtFundNasc <> Nothing Then
                PessoaBO.DtFundNasc = .DtFundNasc
            End If
            If .NmPessoa <> String.Empty Then
                PessoaBO.NmPessoa = .NmPessoa.Trim
            End If
            If .NmFantasia <> String.Empty Then
                PessoaBO.NmFantasia = .NmFantasia.Trim
            End If
            If .NmFiliacao <> String.Empty Then
                PessoaBO.NmFiliacao = .NmFiliacao.Trim
            End If
            If .FlIssRetido <> Nothing Then
                PessoaBO.FlIssRetido = .FlIssRetido
            End If
            PessoaBO.NoImovel = .NoImovel
            If .DsComplementoCob <> String.Empty Then
                PessoaBO.DsComplementoCob = .DsComplementoCob.Trim
            End If
            PessoaBO.NoImovelCob = .NoImovelCob
            PessoaBO.CdBairro = .CdBairro
            PessoaBO.CdTipoLogradouroCob = .CdTipoLogradouroCob
            PessoaBO.CdTipoLogradouro = .CdTipoLogradouro
            PessoaBO.CdBairroCob = .CdBairroCob
            PessoaBO.CdCidadeCob = .CdCidadeCob
            PessoaBO.CdUfCob = .CdUfCob
            PessoaBO.CdUF = .CdUF
            PessoaBO.CdCidade = .CdCidade
            If .DtInclusao <> Nothing Then
                PessoaBO.DtInclusao = .DtInclusao
            End If
            PessoaBO.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then
                PessoaBO.DsComplemento = .DsComplemento.Trim
            End If
            If .NoChecksumPAF <> String.Empty Then
                PessoaBO.NoChecksumPAF = .NoChecksumPAF
            End If
            If .NmLogradouro <> String.Empty Then
                PessoaBO.NmLogradouro = .NmLogradouro.Trim
            End If
            If .NmLogradouroCob <> String.Empty Then
                PessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim
            End If
            If .DsPontoDeReferencia <> String.Empty Then
                PessoaBO.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
            End If
        End With

        Dim cmdAtualizar As DbCommand
        ' The update factory declares the same thirty-one parameters as the insert factory, each
        ' under the same name, type and size.
        cmdAtualizar = _consultarPessoaComandoAtualizar(BDados.Conexao)

        With PessoaBO
            ' If CdFornecedor is 0, the key is bound as DBNull, and a key comparison against NULL
            ' in SQL matches no row.
            If .CdPessoa <> Nothing Then
                cmdAtualizar.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmdAtualizar.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If
            If .CdBairro <> Nothing Then
                cmdAtualizar.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                cmdAtualizar.Parameters("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdBairroCob <> Nothing Then
                cmdAtualizar.Parameters("@Cd_BairroCob").Value = .CdBairroCob
            Else
                cmdAtualizar.Parameters("@Cd_BairroCob").Value = Convert.DBNull
            End If
            If Not .CdCgcCpf Is Nothing Then
                cmdAtualizar.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmdAtualizar.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
            End If
            If .CdCidade <> Nothing Then
                cmdAtualizar.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                cmdAtualizar.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            If .CdCidadeCob <> Nothing Then
                cmdAtualizar.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                cmdAtualizar.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
            End If
            If Not .CdEp Is Nothing Then
                cmdAtualizar.Parameters("@Cd_Ep").Value = .CdEp
            Else
                cmdAtualizar.Parameters("@Cd_Ep").Value = Convert.DBNull
            End If
            If Not .CdEpCob Is Nothing Then
                cmdAtualizar.Parameters("@Cd_EpCob").Value = .CdEpCob
            Else
                cmdAtualizar.Parameters("@Cd_EpCob").Value = Convert.DBNull
            End If
            If Not .CdIEstRg Is Nothing Then
                cmdAtualizar.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmdAtualizar.Parameters("@Cd_IEstRg").Value = Convert.DBNull
            End If
            If Not .CdIMunicipal Is Nothing Then
                cmdAtualizar.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                cmdAtualizar.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> Nothing Then
                cmdAtualizar.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                cmdAtualizar.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            If .CdTipoLogradouroCob <> Nothing Then
                cmdAtualizar.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                cmdAtualizar.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            End If
            If Not .CdTelefone Is Nothing Then
                cmdAtualizar.Parameters("@Cd_Telefone").Value = .CdTelefone
            Else
                cmdAtualizar.Parameters("@Cd_Telefone").Value = Convert.DBNull
            End If
            If .CdUF <> Nothing Then
                cmdAtualizar.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmdAtualizar.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If .CdUfCob <> Nothing Then
                cmdAtualizar.Parameters("@Cd_UfCob").Value = .CdUfCob
            Else
                cmdAtualizar.Parameters("@Cd_UfCob").Value = Convert.DBNull
            End If
            If Not .DsComplemento Is Nothing Then
                cmdAtualizar.Parameters("@Ds_Complemento").Value = .DsComplemento
            Else
                cmdAtualizar.Parameters("@Ds_Complemento").Value = Convert.DBNull
            End If
            If Not .DsComplementoCob Is Nothing Then
                cmdAtualizar.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                cmdAtualizar.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
            End If
            If .DtFundNasc <> Nothing Then
                cmdAtualizar.Parameters("@Dt_FundNasc").Value = .DtFundNasc
            Else
                cmdAtualizar.Parameters("@Dt_FundNasc").Value = Convert.DBNull
            End If
            If .DtInclusao <> Nothing Then
                cmdAtualizar.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmdAtualizar.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlIssRetido) Then
                cmdAtualizar.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmdAtualizar.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmFantasia Is Nothing Then
                cmdAtualizar.Parameters("@Nm_Fantasia").Value = .NmFantasia
            Else
                cmdAtualizar.Parameters("@Nm_Fantasia").Value = Convert.DBNull
            End If
            If Not .NmFiliacao Is Nothing Then
                cmdAtualizar.Parameters("@Nm_Filiacao").Value = .NmFiliacao
            Else
                cmdAtualizar.Parameters("@Nm_Filiacao").Value = Convert.DBNull
            End If
            If Not .NmPessoa Is Nothing Then
                cmdAtualizar.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmdAtualizar.Parameters("@Nm_Pessoa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoChecksumPAF) Then
                cmdAtualizar.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmdAtualizar.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovel) Then
                cmdAtualizar.Parameters("@No_Imovel").Value = .NoImovel
            Else
                cmdAtualizar.Parameters("@No_Imovel").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovelCob) Then
                cmdAtualizar.Parameters("@No_ImovelCob").Value = .NoImovelCob
            Else
                cmdAtualizar.Parameters("@No_ImovelCob").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPessoa) Then
                cmdAtualizar.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                cmdAtualizar.Parameters("@No_TipoPessoa").Value = Convert.DBNull
            End If
            If Not .NmLogradouro Is Nothing Then
                cmdAtualizar.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                cmdAtualizar.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If Not .NmLogradouroCob Is Nothing Then
                cmdAtualizar.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                cmdAtualizar.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
            End If
            If Not .DsPontoDeReferencia Is Nothing Then
                cmdAtualizar.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
            Else
                cmdAtualizar.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is ignored, so updating a person row that does not exist is
            ' not reported.
            cmdAtualizar.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the person row with code CdPessoa. The value is bound even when it is 0.
    ''' </summary>
    Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IFornecedorDAL._excluirPessoa
        Dim cmdExcluir As DbCommand
        cmdExcluir = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

        With cmdExcluir
            .Parameters("@Cd_Pessoa").Value = CdPessoa
        End With

        Try
            cmdExcluir.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Person-side counterpart of _existe. Its text comes from PessoaDALSQL, while every other
    ''' query in this class comes from FornecedorDALSQL. It uses the same non-empty-string test on
    ''' the scalar, so no row gives False.
    ''' </summary>
    Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IFornecedorDAL._existePessoa
        Dim sql As String = PessoaDALSQL._existeSQLSelect(CdPessoa)
        Dim cmdSelect As New SqlCommand(sql, BDados.Conexao)
        Dim lg As String

        ' A code of 0 binds no @CdPessoa parameter, following the same rule as the other lookups.
        If CdPessoa <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            lg = CStr(cmdSelect.ExecuteScalar)

            If lg <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Método Privados"


    ''' <summary>
    ''' Creates the supplier insert command with all eight parameters declared but no values set.
    ''' _incluir must assign each one before executing, or SqlClient rejects the parameters that
    ''' have no value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._consultarSQLInsert
        Dim cmdIncluir As New SqlCommand(sqlComando, conexao)

        With cmdIncluir
            ' For Int and Bit parameters the size argument has no effect, since those types have a
            ' fixed length. The last argument names a source column, which matters only when a
            ' data adapter uses the command; the direct calls in this class do not read it.
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' A VarChar input value longer than its declared size is cut to that size before it is
            ' sent. For example, a 35-character observation reaches @Nm_Observacao as its first 30
            ' characters.
            .Parameters.Add("@Ds_EMail", SqlDbType.VarChar, 200, "Ds_EMail")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")
        End With

        Return cmdIncluir
    End Function


    ''' <summary>
    ''' Declares the same parameter set as _consultarComandoIncluir, in the same order, around the
    ''' update SQL text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._consultarSQLUpdate
        Dim cmdAtualizar As New SqlCommand(sqlComando, conexao)

        With cmdAtualizar
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_EMail", SqlDbType.VarChar, 200, "Ds_EMail")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")

        End With

        Return cmdAtualizar
    End Function


    ''' <summary>
    ''' Declares the two key parameters of the delete statement; _excluir assigns their values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._consultarSQLDelete
        Dim cmdExcluir As New SqlCommand(sqlComando, conexao)

        With cmdExcluir
            .Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmdExcluir
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmdUpDateCheckSum As New SqlCommand(sqlComando, conexao)

        With cmdUpDateCheckSum
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        End With

        Return cmdUpDateCheckSum
    End Function

    ''' <summary>
    ''' The table checksum statement takes no parameters, so the command is returned exactly as it
    ''' was constructed.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmdUpDateCheckSumDeTabela As New SqlCommand(sqlComando, conexao)

        Return cmdUpDateCheckSumDeTabela
    End Function

    ''' <summary>
    ''' Declares every person column parameter for the insert. The names must match the ones the
    ''' mapping in _incluirPessoa looks up, because a missing name makes the parameter indexer
    ''' throw.
    ''' </summary>
    Private Function _consultarPessoaComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._consultarPessoaSQLInsert
        Dim cmdIncluir As New SqlCommand(sqlComando, conexao)

        With cmdIncluir
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
            .Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
            ' The string sizes set here cap the stored text: a CGC/CPF longer than 18 characters
            ' or a phone field longer than 59 is truncated to that length before it is sent.
            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
            .Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
            .Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
            .Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
            .Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
            .Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
            .Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
            .Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
            .Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
            .Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
            ' DateTime is a fixed-size type, so the size of 10 given for the two date parameters
            ' has no effect on what is sent.
            .Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
            .Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
            ' A size of 0 on these VarChar parameters leaves SqlClient to take the size from the
            ' value that is assigned.
            .Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
            .Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
            .Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
            .Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
            .Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
            .Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
        End With

        Return cmdIncluir

    End Function

    ''' <summary>
    ''' Same parameter list as _consultarPessoaComandoIncluir, around the person update text;
    ''' _alterarPessoa fills all thirty-one parameters by name.
    ''' </summary>
    Private Function _consultarPessoaComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = FornecedorDALSQL._consultarPessoaSQLUpdate()

        Dim cmdAtualizar As New SqlCommand(sql, conexao)

        With cmdAtualizar
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
            .Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
            .Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
            .Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
            .Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
            .Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
            .Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
            .Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
            .Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
            .Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
            .Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
            .Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
            .Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
            .Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
            .Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
            .Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
            .Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
            .Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
            .Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
        End With

        Return cmdAtualizar
    End Function

    Private Function _consultarPessoaComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand
        Dim sqlComando As String = FornecedorDALSQL._consultarPessoaSQLDelete()

        Dim cmdExcluir As New SqlCommand(sqlComando, conexao)

        With cmdExcluir
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        End With

        Return cmdExcluir
    End Function

#End Region

End Class
