' Reads and writes the loyalty-program administrator rows through SQL Server, implementing
' IProgramaFidelidadeAdministradoraDAL. The query methods get their SQL text from
' ProgramaFidelidadeAdministradoraDALSQL and bind only the filter values that are non-zero or
' non-blank. The insert, update and delete methods take a command from one of the private
' factories at the end of the class, which declare the parameters, and then assign values from a
' ProgramaFidelidadeAdministradoraBO or from the key codes. Every method runs on the connection
' held by the BancoDeDados it receives and casts it to SqlConnection. A SqlException is rethrown
' as ExecuteSqlException carrying the command text and parameters. The class keeps no fields, and
' each call builds its own command.
Option Explicit On
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Npgsql
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum

''' <summary>
''' With no fields, one instance can serve calls on different connections, because the connection
''' and its open state belong to the BancoDeDados passed into each method.
''' </summary>
Public Class ProgramaFidelidadeAdministradoraDALSqlServer
    Implements IProgramaFidelidadeAdministradoraDAL

#Region "Constructors"
#End Region


#Region "ExecuteReader"

    ''' <summary>
    ''' Returns an open reader for any mix of eight optional criteria. An argument left at its
    ''' default of 0 or blank is not bound as a parameter, so what happens with it depends on the
    ''' text _consultarSQLSelect builds for that value.
    ''' </summary>
    Private Function consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdAdministradoraFidelidade As Int32 = 0,
                        Optional ByVal CdConPag As Int32 = 0,
                        Optional ByVal CdPessoaUsuaria As Int32 = 0,
                        Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0,
                        Optional ByVal CdTipoRecebimento As Byte = 0,
                        Optional ByVal DsSenhaEmpresaUsuariaCripto As String = "",
                        Optional ByVal NmProgramaFidelidadeAdministradora As String = "",
                        Optional ByVal NoProtocoloAutorizacao As Int32 = 0
                                    ) As DbDataReader Implements IProgramaFidelidadeAdministradoraDAL._consultar

        ' The text is built from the same argument values that decide below which parameters to
        ' bind, so the two must agree. A parameter named in the text but not bound makes SQL
        ' Server report an undeclared variable, and that error is wrapped below.
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdAdministradoraFidelidade,
                                                                                        CdConPag,
                                                                                        CdPessoaUsuaria,
                                                                                        CdProgramaFidelidadeAdministradora,
                                                                                        CdTipoRecebimento,
                                                                                        DsSenhaEmpresaUsuariaCripto,
                                                                                        NmProgramaFidelidadeAdministradora,
                                                                                        NoProtocoloAutorizacao)
        ' The cast needs BDados.Conexao to be a SqlConnection, and any other DbConnection type
        ' raises InvalidCastException before any SQL runs. ExecuteReader also needs the connection
        ' to be open already, since nothing here opens it.
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        ' Zero works as the no-filter marker for each numeric criterion, so a stored code of 0
        ' can't be searched for through this method.
        If (CdAdministradoraFidelidade <> 0) Then
            With Comm
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If
        If (CdConPag <> 0) Then
            With Comm
                .Parameters.Add("@CdConPag", SqlDbType.Int)
                .Parameters("@CdConPag").Value = CdConPag
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProgramaFidelidadeAdministradora <> 0) Then
            With Comm
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If
        ' CdTipoRecebimento arrives as a Byte but is bound as SqlDbType.Int, which widens it. For
        ' example, 3 is sent as int 3.
        If (CdTipoRecebimento <> 0) Then
            With Comm
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        ' Trim is called on the argument, so Nothing throws NullReferenceException. A
        ' whitespace-only value such as "  " counts as blank and is not bound. When the value is
        ' bound, it is sent untrimmed.
        If (DsSenhaEmpresaUsuariaCripto.Trim() <> "") Then
            With Comm
                ' No size is given, so SqlClient takes the VarChar length from the value itself.
                .Parameters.Add("@DsSenhaEmpresaUsuariaCripto", SqlDbType.VarChar)
                .Parameters("@DsSenhaEmpresaUsuariaCripto").Value = DsSenhaEmpresaUsuariaCripto
            End With
        End If
        If (NmProgramaFidelidadeAdministradora.Trim() <> "") Then
            With Comm
                .Parameters.Add("@NmProgramaFidelidadeAdministradora", SqlDbType.VarChar)
                .Parameters("@NmProgramaFidelidadeAdministradora").Value = NmProgramaFidelidadeAdministradora
            End With
        End If
        If (NoProtocoloAutorizacao <> 0) Then
            With Comm
                .Parameters.Add("@NoProtocoloAutorizacao", SqlDbType.Int)
                .Parameters("@NoProtocoloAutorizacao").Value = NoProtocoloAutorizacao
            End With
        End If

        ' A returned reader keeps the connection busy until the caller closes it. Without MARS,
        ' any other command on the same connection fails while the reader is open.
        Try
            Return Comm.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            ' The SqlException is rethrown as ExecuteSqlException, whose message merges the
            ' command with the error and which keeps the original as its inner exception, so
            ' callers can see the SQL that failed.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            ' Other failures are rethrown, for example the InvalidOperationException raised when
            ' the connection is closed.
            Throw ex
        End Try
    End Function

#End Region

#Region "ExecuteReader"

    ''' <summary>
    ''' Reads by the two key codes, the same pair used by existe, excluir and obterNoCheckSum. Both
    ''' are passed ByRef but are only read. A zero for either leaves that parameter unbound, as in
    ''' consultar.
    ''' </summary>
    Private Function obter(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Int32,
                        ByRef CdProgramaFidelidadeAdministradora As Int32
                                    ) As DbDataReader Implements IProgramaFidelidadeAdministradoraDAL._obter

        ' The same rule as in consultar applies: for each key, the generated text and the bound
        ' parameters must match.
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                                                                        CdProgramaFidelidadeAdministradora)
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> 0) Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProgramaFidelidadeAdministradora <> 0) Then
            With Comm
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If
        Try
            Return Comm.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ExecuteNonQuery"

    ''' <summary>
    ''' Inserts one row from the BO. _consultarComandoIncluir supplies a command with twenty-one
    ''' parameters already declared, and this method only assigns their values. Every name used here
    ''' must therefore match one declared there, or the collection indexer throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Sub incluir(ByRef bdados As BancoDeDados, ByRef ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO) Implements IProgramaFidelidadeAdministradoraDAL._incluir
        Dim Comm As DbCommand = _consultarComandoIncluir(bdados.Conexao)
        With ProgramaFidelidadeAdministradoraBO
            ' IsDBNull is True only when the property holds DBNull.Value itself. Any ordinary
            ' value, including 0 or False, is sent as given. For example, CdConPag = 0 is inserted
            ' as 0, not NULL.
            If Not IsDBNull(.CdAdministradoraFidelidade) Then Comm.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade Else Comm.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            If Not IsDBNull(.CdConPag) Then Comm.Parameters("@Cd_ConPag").Value = .CdConPag Else Comm.Parameters("@Cd_ConPag").Value = Convert.DBNull
            ' The two key codes follow a different rule: 0 becomes NULL. For example,
            ' CdPessoaUsuaria = 0 sends DBNull. If the column refuses NULL, the insert fails and
            ' surfaces as an ExecuteSqlException.
            If .CdPessoaUsuaria <> 0 Then Comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdProgramaFidelidadeAdministradora <> 0 Then Comm.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora Else Comm.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.CdTipoRecebimento) Then Comm.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento Else Comm.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            ' A string property that is Nothing is sent as empty text rather than NULL, so a
            ' missing Ds_ChaveLoja is stored as an empty string. The VarChar size declared in the
            ' factory caps how much of a longer value is sent.
            If .DsChaveLoja IsNot Nothing Then Comm.Parameters("@Ds_ChaveLoja").Value = .DsChaveLoja Else Comm.Parameters("@Ds_ChaveLoja").Value = String.Empty
            If .DsIP IsNot Nothing Then Comm.Parameters("@Ds_IP").Value = .DsIP Else Comm.Parameters("@Ds_IP").Value = String.Empty
            If .DsSenhaEmpresaUsuariaCripto IsNot Nothing Then Comm.Parameters("@Ds_SenhaEmpresaUsuariaCripto").Value = .DsSenhaEmpresaUsuariaCripto Else Comm.Parameters("@Ds_SenhaEmpresaUsuariaCripto").Value = String.Empty
            If .DsUrl IsNot Nothing Then Comm.Parameters("@Ds_Url").Value = .DsUrl Else Comm.Parameters("@Ds_Url").Value = String.Empty
            If Not IsDBNull(.IcSincronizado) Then Comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.IcUtilizaAcumulo) Then Comm.Parameters("@Ic_UtilizaAcumulo").Value = .IcUtilizaAcumulo Else Comm.Parameters("@Ic_UtilizaAcumulo").Value = Convert.DBNull
            If Not IsDBNull(.IcUtilizaResgateComoRecebimento) Then Comm.Parameters("@Ic_UtilizaResgateComoRecebimento").Value = .IcUtilizaResgateComoRecebimento Else Comm.Parameters("@Ic_UtilizaResgateComoRecebimento").Value = Convert.DBNull
            If .NmProgramaFidelidadeAdministradora IsNot Nothing Then Comm.Parameters("@Nm_ProgramaFidelidadeAdministradora").Value = .NmProgramaFidelidadeAdministradora Else Comm.Parameters("@Nm_ProgramaFidelidadeAdministradora").Value = String.Empty
            ' No_BDFezAtualizacao is declared BigInt in the factory, so values beyond the Int32
            ' range can be bound here.
            If Not IsDBNull(.NoBDFezAtualizacao) Then Comm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao Else Comm.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            If Not IsDBNull(.NoPorta) Then Comm.Parameters("@No_Porta").Value = .NoPorta Else Comm.Parameters("@No_Porta").Value = Convert.DBNull
            If Not IsDBNull(.NoProtocoloAutorizacao) Then Comm.Parameters("@No_ProtocoloAutorizacao").Value = .NoProtocoloAutorizacao Else Comm.Parameters("@No_ProtocoloAutorizacao").Value = Convert.DBNull
            If Not IsDBNull(.TxCustoAcumuloFidelidadeAdministradora) Then Comm.Parameters("@Tx_CustoAcumuloFidelidadeAdministradora").Value = .TxCustoAcumuloFidelidadeAdministradora Else Comm.Parameters("@Tx_CustoAcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.TxCustoResgateFidelidadeAdministradora) Then Comm.Parameters("@Tx_CustoResgateFidelidadeAdministradora").Value = .TxCustoResgateFidelidadeAdministradora Else Comm.Parameters("@Tx_CustoResgateFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.QtAcumuloPermitidoPorDia) Then Comm.Parameters("@Qt_AcumuloPermitidoPorDia").Value = .QtAcumuloPermitidoPorDia Else Comm.Parameters("@Qt_AcumuloPermitidoPorDia").Value = Convert.DBNull
            If Not IsDBNull(.QtAcumuloPermitidoPorMes) Then Comm.Parameters("@Qt_AcumuloPermitidoPorMes").Value = .QtAcumuloPermitidoPorMes Else Comm.Parameters("@Qt_AcumuloPermitidoPorMes").Value = Convert.DBNull
            If Not IsDBNull(.QtMaximaDeItemPermitido) Then Comm.Parameters("@Qt_MaximaDeItemPermitido").Value = .QtMaximaDeItemPermitido Else Comm.Parameters("@Qt_MaximaDeItemPermitido").Value = Convert.DBNull
        End With

        ' The affected-row count is not read, so the call succeeds whenever SQL Server raises no
        ' error.
        Try
            Comm.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same value rules as incluir, but to the command from _consultarComandoAtualizar.
    ''' All twenty-one parameters are bound. Which of them pick the row and which set columns is
    ''' decided by the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub alterar(ByRef bdados As BancoDeDados, ByRef ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO) Implements IProgramaFidelidadeAdministradoraDAL._alterar
        Dim Comm As DbCommand = _consultarComandoAtualizar(bdados.Conexao)
        With ProgramaFidelidadeAdministradoraBO
            If Not IsDBNull(.CdAdministradoraFidelidade) Then Comm.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade Else Comm.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            If Not IsDBNull(.CdConPag) Then Comm.Parameters("@Cd_ConPag").Value = .CdConPag Else Comm.Parameters("@Cd_ConPag").Value = Convert.DBNull
            ' As in incluir, a zero key is sent as NULL rather than 0.
            If .CdPessoaUsuaria <> 0 Then Comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdProgramaFidelidadeAdministradora <> 0 Then Comm.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora Else Comm.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.CdTipoRecebimento) Then Comm.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento Else Comm.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            If .DsChaveLoja IsNot Nothing Then Comm.Parameters("@Ds_ChaveLoja").Value = .DsChaveLoja Else Comm.Parameters("@Ds_ChaveLoja").Value = String.Empty
            If .DsIP IsNot Nothing Then Comm.Parameters("@Ds_IP").Value = .DsIP Else Comm.Parameters("@Ds_IP").Value = String.Empty
            If .DsSenhaEmpresaUsuariaCripto IsNot Nothing Then Comm.Parameters("@Ds_SenhaEmpresaUsuariaCripto").Value = .DsSenhaEmpresaUsuariaCripto Else Comm.Parameters("@Ds_SenhaEmpresaUsuariaCripto").Value = String.Empty
            If .DsUrl IsNot Nothing Then Comm.Parameters("@Ds_Url").Value = .DsUrl Else Comm.Parameters("@Ds_Url").Value = String.Empty
            If Not IsDBNull(.IcSincronizado) Then Comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.IcUtilizaAcumulo) Then Comm.Parameters("@Ic_UtilizaAcumulo").Value = .IcUtilizaAcumulo Else Comm.Parameters("@Ic_UtilizaAcumulo").Value = Convert.DBNull
            If Not IsDBNull(.IcUtilizaResgateComoRecebimento) Then Comm.Parameters("@Ic_UtilizaResgateComoRecebimento").Value = .IcUtilizaResgateComoRecebimento Else Comm.Parameters("@Ic_UtilizaResgateComoRecebimento").Value = Convert.DBNull
            If .NmProgramaFidelidadeAdministradora IsNot Nothing Then Comm.Parameters("@Nm_ProgramaFidelidadeAdministradora").Value = .NmProgramaFidelidadeAdministradora Else Comm.Parameters("@Nm_ProgramaFidelidadeAdministradora").Value = String.Empty
            If Not IsDBNull(.NoBDFezAtualizacao) Then Comm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao Else Comm.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            If Not IsDBNull(.NoPorta) Then Comm.Parameters("@No_Porta").Value = .NoPorta Else Comm.Parameters("@No_Porta").Value = Convert.DBNull
            If Not IsDBNull(.NoProtocoloAutorizacao) Then Comm.Parameters("@No_ProtocoloAutorizacao").Value = .NoProtocoloAutorizacao Else Comm.Parameters("@No_ProtocoloAutorizacao").Value = Convert.DBNull
            If Not IsDBNull(.TxCustoAcumuloFidelidadeAdministradora) Then Comm.Parameters("@Tx_CustoAcumuloFidelidadeAdministradora").Value = .TxCustoAcumuloFidelidadeAdministradora Else Comm.Parameters("@Tx_CustoAcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.TxCustoResgateFidelidadeAdministradora) Then Comm.Parameters("@Tx_CustoResgateFidelidadeAdministradora").Value = .TxCustoResgateFidelidadeAdministradora Else Comm.Parameters("@Tx_CustoResgateFidelidadeAdministradora").Value = Convert.DBNull
            If Not IsDBNull(.QtAcumuloPermitidoPorDia) Then Comm.Parameters("@Qt_AcumuloPermitidoPorDia").Value = .QtAcumuloPermitidoPorDia Else Comm.Parameters("@Qt_AcumuloPermitidoPorDia").Value = Convert.DBNull
            If Not IsDBNull(.QtAcumuloPermitidoPorMes) Then Comm.Parameters("@Qt_AcumuloPermitidoPorMes").Value = .QtAcumuloPermitidoPorMes Else Comm.Parameters("@Qt_AcumuloPermitidoPorMes").Value = Convert.DBNull
            If Not IsDBNull(.QtMaximaDeItemPermitido) Then Comm.Parameters("@Qt_MaximaDeItemPermitido").Value = .QtMaximaDeItemPermitido Else Comm.Parameters("@Qt_MaximaDeItemPermitido").Value = Convert.DBNull
        End With

        ' The affected-row count is not read, so an update that matches no row completes without
        ' any error.
        Try
            Comm.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two key codes. Unlike incluir and alterar, zero is not turned into NULL here:
    ''' the values are assigned as given, so 0 is sent as 0.
    ''' </summary>
    Private Sub excluir(ByRef bdados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) Implements IProgramaFidelidadeAdministradoraDAL._excluir
        ' The factory declares the two parameters but gives them no value, so the assignments that
        ' follow are what bind the keys. If a value is left as Nothing, SqlClient reports that the
        ' parameter was not supplied.
        Dim Comm As DbCommand = _consultarComandoExcluir(bdados.Conexao, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
        With Comm
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
        End With

        ' A delete that matches no row also completes without error, because the row count is
        ' ignored.
        Try
            Comm.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "ExecuteScalar"

    ''' <summary>
    ''' Reports whether a row exists for the key pair by reading the scalar result as text. Zero
    ''' keys are left unbound, as in obter.
    ''' </summary>
    Private Function existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As Boolean Implements IProgramaFidelidadeAdministradoraDAL._existe
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> 0) Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProgramaFidelidadeAdministradora <> 0) Then
            With Comm
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar gives Nothing, and CType turns it into a
            ' Nothing string. In VB string comparison Nothing equals String.Empty, so that case
            ' yields False. Any non-empty text yields True. A numeric result converts to text, so
            ' even 0 becomes "0" and yields True.
            Dim RetorNo As String = CType(Comm.ExecuteScalar(), String)

            'se Retorno for vazio quer dizer que o indivíduo não existe
            If RetorNo <> String.Empty Then Return True Else Return False
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ExecuteScalarIdentityInt32"
    ''' <summary>
    ''' Runs the identifier query, which has no parameters, and returns its scalar as Integer. When
    ''' no row comes back, ExecuteScalar gives Nothing, and CType turns that into 0.
    ''' </summary>
    Private Function consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProgramaFidelidadeAdministradoraDAL._consultarIdentificador
        Dim RetorNo As Int32

        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        Try
            RetorNo = CType(Comm.ExecuteScalar(), Integer)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

        Return RetorNo
    End Function

#End Region

#Region "ExecuteScalarCheckSumInt32"

    ''' <summary>
    ''' Returns the scalar for the key pair as Int32, mapping a DBNull result to 0. Zero keys are
    ''' left unbound, as in obter.
    ''' </summary>
    Private Function obterNoCheckSum(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Int32,
                        ByRef CdProgramaFidelidadeAdministradora As Int32
                                ) As Int32 Implements IProgramaFidelidadeAdministradoraDAL._obterNoCheckSum
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                                                                        CdProgramaFidelidadeAdministradora)
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> 0) Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProgramaFidelidadeAdministradora <> 0) Then
            With Comm
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try
            ' Each ExecuteScalar call sends the query to the server again, so the value returned
            ' comes from a second run, not the one tested for DBNull. With no row, ExecuteScalar
            ' gives Nothing, which is not DBNull, and CType(Nothing, Integer) then yields 0.
            If IsDBNull(Comm.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(Comm.ExecuteScalar(), Integer)
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ExecuteScalarIsConviniente"
    Private Function verificarSeAcumulaBeblue(ByRef BDados As BancoDeDados,
            CdPessoaUsuaria As Integer) As Boolean Implements IProgramaFidelidadeAdministradoraDAL._verificarSeAcumulaBeblue
        Dim RetorNo As Object

        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._verificarSeAcumulaBeblueSQL()
        Dim Comm As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> 0) Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            RetorNo = Comm.ExecuteScalar()
            ' No row or a DBNull result gives False. Any other result, whatever its value, gives True.
            If RetorNo Is Nothing OrElse IsDBNull(RetorNo) Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comm, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Declares each insert parameter with a type, size and source column but no value, and incluir
    ''' assigns the values. Source columns only matter to a DbDataAdapter. Size is ignored for
    ''' fixed-length types such as Int and Bit, but it caps VarChar values. For example, a
    ''' 40-character Ds_IP is cut to 20 characters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._consultarSQLInsert()
        Dim Comm As New SqlCommand(cmdSQL, CType(conexao, SqlConnection))
        Comm.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
        Comm.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        Comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comm.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        Comm.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        Comm.Parameters.Add("@Ds_ChaveLoja", SqlDbType.VarChar, 36, "Ds_ChaveLoja")
        Comm.Parameters.Add("@Ds_IP", SqlDbType.VarChar, 20, "Ds_IP")
        Comm.Parameters.Add("@Ds_SenhaEmpresaUsuariaCripto", SqlDbType.VarChar, 50, "Ds_SenhaEmpresaUsuariaCripto")
        Comm.Parameters.Add("@Ds_Url", SqlDbType.VarChar, 300, "Ds_Url")
        Comm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comm.Parameters.Add("@Ic_UtilizaAcumulo", SqlDbType.Bit, 6, "Ic_UtilizaAcumulo")
        Comm.Parameters.Add("@Ic_UtilizaResgateComoRecebimento", SqlDbType.Bit, 6, "Ic_UtilizaResgateComoRecebimento")
        Comm.Parameters.Add("@Nm_ProgramaFidelidadeAdministradora", SqlDbType.VarChar, 30, "Nm_ProgramaFidelidadeAdministradora")
        ' BigInt takes 64-bit values, wider than the Int parameters around it.
        Comm.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.BigInt, 15, "No_BDFezAtualizacao")
        Comm.Parameters.Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
        Comm.Parameters.Add("@No_ProtocoloAutorizacao", SqlDbType.Int, 10, "No_ProtocoloAutorizacao")
        Comm.Parameters.Add("@Tx_CustoAcumuloFidelidadeAdministradora", SqlDbType.Decimal, 15, "Tx_CustoAcumuloFidelidadeAdministradora")
        Comm.Parameters.Add("@Tx_CustoResgateFidelidadeAdministradora", SqlDbType.Decimal, 15, "Tx_CustoResgateFidelidadeAdministradora")
        Comm.Parameters.Add("@Qt_AcumuloPermitidoPorDia", SqlDbType.Int, 10, "Qt_AcumuloPermitidoPorDia")
        Comm.Parameters.Add("@Qt_AcumuloPermitidoPorMes", SqlDbType.Int, 10, "Qt_AcumuloPermitidoPorMes")
        Comm.Parameters.Add("@Qt_MaximaDeItemPermitido", SqlDbType.Int, 10, "Qt_MaximaDeItemPermitido")
        Return Comm
    End Function

    ''' <summary>
    ''' Declares the same twenty-one parameters, with the same types and sizes, as the insert
    ''' factory, but over the update text. incluir and alterar assign values by these names, so a
    ''' column added to one factory needs the matching line in the other factory and in both
    ''' assigning methods.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._consultarSQLUpdate()
        Dim Comm As New SqlCommand(cmdSQL, CType(conexao, SqlConnection))
        Comm.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
        Comm.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        Comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comm.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        Comm.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        Comm.Parameters.Add("@Ds_ChaveLoja", SqlDbType.VarChar, 36, "Ds_ChaveLoja")
        Comm.Parameters.Add("@Ds_IP", SqlDbType.VarChar, 20, "Ds_IP")
        Comm.Parameters.Add("@Ds_SenhaEmpresaUsuariaCripto", SqlDbType.VarChar, 50, "Ds_SenhaEmpresaUsuariaCripto")
        Comm.Parameters.Add("@Ds_Url", SqlDbType.VarChar, 300, "Ds_Url")
        Comm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comm.Parameters.Add("@Ic_UtilizaAcumulo", SqlDbType.Bit, 6, "Ic_UtilizaAcumulo")
        Comm.Parameters.Add("@Ic_UtilizaResgateComoRecebimento", SqlDbType.Bit, 6, "Ic_UtilizaResgateComoRecebimento")
        Comm.Parameters.Add("@Nm_ProgramaFidelidadeAdministradora", SqlDbType.VarChar, 30, "Nm_ProgramaFidelidadeAdministradora")
        Comm.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.BigInt, 15, "No_BDFezAtualizacao")
        Comm.Parameters.Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
        Comm.Parameters.Add("@No_ProtocoloAutorizacao", SqlDbType.Int, 10, "No_ProtocoloAutorizacao")
        Comm.Parameters.Add("@Tx_CustoAcumuloFidelidadeAdministradora", SqlDbType.Decimal, 15, "Tx_CustoAcumuloFidelidadeAdministradora")
        Comm.Parameters.Add("@Tx_CustoResgateFidelidadeAdministradora", SqlDbType.Decimal, 15, "Tx_CustoResgateFidelidadeAdministradora")
        Comm.Parameters.Add("@Qt_AcumuloPermitidoPorDia", SqlDbType.Int, 10, "Qt_AcumuloPermitidoPorDia")
        Comm.Parameters.Add("@Qt_AcumuloPermitidoPorMes", SqlDbType.Int, 10, "Qt_AcumuloPermitidoPorMes")
        Comm.Parameters.Add("@Qt_MaximaDeItemPermitido", SqlDbType.Int, 10, "Qt_MaximaDeItemPermitido")
        Return Comm
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, with no values. excluir sets both values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As DbCommand
        Dim cmdSQL As String = ProgramaFidelidadeAdministradoraDALSQL._consultarSQLDelete()
        Dim Comm As New SqlCommand(cmdSQL, CType(conexao, SqlConnection))
        Comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comm.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        Return Comm
    End Function

End Class
