' Reads and writes Servico CTe rows on SQL Server for the IServicoCTeDAL contract. Each row is
' identified by five integer codes: emitting person, user person, transport service, CTe type and
' CTe number. Every method asks ServicoCTeDALSQL for the SQL text, builds a command on the
' caller's BDados.Conexao, binds values and executes it, so the connection belongs to the caller
' and must already be open. The lookups bind a parameter only for nonzero codes. Inclusion, change
' and deletion take pre-declared parameter sets from the private helpers at the end and then fill
' in the values. A SqlException becomes an ExecuteSqlException whose message merges the command's
' parameters with the server error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum


''' <summary>
''' Holds no fields, so calls share nothing except the connection handed in through BDados.
''' </summary>
Public Class ServicoCTeDALSqlServer
    Implements IServicoCTeDAL

    ''' <summary>
    ''' Consulta Lista de Servico CTe
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaEmitente As Integer = 0,
                        Optional CdPessoaUsuaria As Integer = 0,
                        Optional CdServicoTransporte As Integer = 0,
                        Optional CdTipoCTe As Integer = 0,
                        Optional NoCTe As Integer = 0,
                        Optional VlServico As Decimal = 0) As DbDataReader Implements IServicoCTeDAL._consultar

        Dim stbComandoSQL As String
        Dim dtrConsulta As SqlDataReader
        Dim cmdDadosServicoCTe As SqlCommand

        ' The builder receives the same filter values that are bound below, and the two must
        ' agree: every placeholder in the returned text needs a parameter added here under the
        ' same spelling (@CdPessoaEmitente, without underscore), or execution fails on an
        ' undeclared variable.
        stbComandoSQL = ServicoCTeDALSQL._consultarSQLSelect(CdPessoaEmitente,
                                            CdPessoaUsuaria,
                                            CdServicoTransporte,
                                            CdTipoCTe,
                                            NoCTe,
                                            VlServico)

        ' The command is created on the caller's connection; nothing in this method opens, closes
        ' or disposes that connection.
        cmdDadosServicoCTe = New SqlCommand(stbComandoSQL, BDados.Conexao)

        ' A zero code means no filter, and no parameter is bound for it, so the text from
        ' _consultarSQLSelect must leave that condition out when it receives 0. Example: CdTipoCTe
        ' = 3 with every other argument 0 binds only @CdTipoCTe.
        If CdPessoaEmitente <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters.Item("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdServicoTransporte <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdServicoTransporte", SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters.Item("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters.Item("@NoCTe").Value = NoCTe
            End With
        End If

        ' The same zero test applies to the decimal value, so a search for services worth exactly
        ' 0 binds nothing for @VlServico.
        If VlServico <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@VlServico", SqlDbType.Decimal)
                .Parameters.Item("@VlServico").Value = VlServico
            End With
        End If

        Try
            ' The reader is returned still open. The caller owns it and must close it, and until
            ' then the connection cannot run another command unless it allows multiple active
            ' result sets.
            dtrConsulta = cmdDadosServicoCTe.ExecuteReader

            Return dtrConsulta

        Catch excpException As SqlException

            ' MergeSqlEParametro receives the command so the wrapped message can show the bound
            ' values beside the server error; the SqlException stays reachable as the inner
            ' exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Function

    ''' <summary>
    ''' Obtem Servico CTe
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaEmitente As Integer,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef CdServicoTransporte As Integer,
                   ByRef CdTipoCTe As Integer,
                   ByRef NoCTe As Integer) As DbDataReader Implements IServicoCTeDAL._obter

        Dim stbComandoSQL As String
        Dim dtrConsulta As SqlDataReader
        Dim cmdDadosServicoCTe As SqlCommand

        ' Same binding pattern as _consultar, with no value filter; the key values decide both the
        ' text built by _obterSQLSelect and the parameters bound below.
        stbComandoSQL = ServicoCTeDALSQL._obterSQLSelect(CdPessoaEmitente,
                                        CdPessoaUsuaria,
                                        CdServicoTransporte,
                                        CdTipoCTe,
                                        NoCTe)

        cmdDadosServicoCTe = New SqlCommand(stbComandoSQL, BDados.Conexao)

        ' Although this reads a single record, a zero key part is simply not bound, so passing 0
        ' for any code leaves that part of the key out of the parameters.
        If CdPessoaEmitente <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters.Item("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdServicoTransporte <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdServicoTransporte", SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters.Item("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters.Item("@NoCTe").Value = NoCTe
            End With
        End If

        Try
            ' As in _consultar, the open reader passes to the caller, who must close it before
            ' reusing the connection.
            dtrConsulta = cmdDadosServicoCTe.ExecuteReader()

            Return dtrConsulta

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Function

    ''' <summary>
    ''' Inclui Servico CTe
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                ByRef ServicoCTeBO As ServicoCTeBO) Implements IServicoCTeDAL._incluir

        Dim cmdDadosServicoCTe As DbCommand

        ' The helper returns a command whose seven parameters already exist, so the lines below
        ' only set values. A name spelled differently here would throw when it is looked up in
        ' Parameters.
        cmdDadosServicoCTe = _consultarComandoIncluir(BDados.Conexao)

        With ServicoCTeBO
            ' For an Integer property, comparing with Nothing is comparing with 0, so a zero code
            ' is written as NULL. Example: CdPessoaUsuaria = 0 stores NULL in Cd_PessoaUsuaria,
            ' while 57 stores 57.
            If .CdPessoaEmitente <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                cmdDadosServicoCTe.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdDadosServicoCTe.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdServicoTransporte <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_ServicoTransporte").Value = .CdServicoTransporte
            Else
                cmdDadosServicoCTe.Parameters("@Cd_ServicoTransporte").Value = Convert.DBNull
            End If

            If .CdTipoCTe <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmdDadosServicoCTe.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If

            ' This test is IsDBNull rather than a comparison with Nothing, so only a DBNull value
            ' becomes NULL, and False or 0 is written as given.
            If Not IsDBNull(.IcSincronizado) Then
                cmdDadosServicoCTe.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdDadosServicoCTe.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoCTe <> Nothing Then
                cmdDadosServicoCTe.Parameters("@No_CTe").Value = .NoCTe
            Else
                cmdDadosServicoCTe.Parameters("@No_CTe").Value = Convert.DBNull
            End If

            ' Same rule for the value: 0 is stored as 0, unlike the zero codes above, which become
            ' NULL.
            If Not IsDBNull(.VlServico) Then
                cmdDadosServicoCTe.Parameters("@Vl_Servico").Value = .VlServico
            Else
                cmdDadosServicoCTe.Parameters("@Vl_Servico").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count returned by ExecuteNonQuery is not read, so success here only
            ' means the server raised no error.
            cmdDadosServicoCTe.ExecuteNonQuery()

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Sub

    ''' <summary>
    ''' Altera Servico CTe
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                ByRef ServicoCTeBO As ServicoCTeBO) Implements IServicoCTeDAL._alterar

        Dim cmdDadosServicoCTe As DbCommand

        ' Fills the same seven parameters as _incluir, with the same zero-to-NULL rule for the
        ' codes. Which columns act as the key and which are updated is decided by the text from
        ' _consultarSQLUpdate.
        cmdDadosServicoCTe = _consultarComandoAtualizar(BDados.Conexao)

        With ServicoCTeBO
            ' A zero code is sent as NULL here too, so any key part held as 0 in ServicoCTeBO
            ' reaches the update text as NULL.
            If .CdPessoaEmitente <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                cmdDadosServicoCTe.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdDadosServicoCTe.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdServicoTransporte <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_ServicoTransporte").Value = .CdServicoTransporte
            Else
                cmdDadosServicoCTe.Parameters("@Cd_ServicoTransporte").Value = Convert.DBNull
            End If

            If .CdTipoCTe <> Nothing Then
                cmdDadosServicoCTe.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmdDadosServicoCTe.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmdDadosServicoCTe.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdDadosServicoCTe.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoCTe <> Nothing Then
                cmdDadosServicoCTe.Parameters("@No_CTe").Value = .NoCTe
            Else
                cmdDadosServicoCTe.Parameters("@No_CTe").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlServico) Then
                cmdDadosServicoCTe.Parameters("@Vl_Servico").Value = .VlServico
            Else
                cmdDadosServicoCTe.Parameters("@Vl_Servico").Value = Convert.DBNull
            End If

        End With

        Try
            ' The row count is ignored, so an update that matches no row finishes without any
            ' exception from this method.
            cmdDadosServicoCTe.ExecuteNonQuery()

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Sub

    ''' <summary>
    ''' Exclui Servico CTe
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdPessoaEmitente As Integer,
                ByRef CdPessoaUsuaria As Integer,
                ByRef CdServicoTransporte As Integer,
                ByRef CdTipoCTe As Integer,
                ByRef NoCTe As Integer) Implements IServicoCTeDAL._excluir

        Dim cmdDadosServicoCTe As DbCommand

        cmdDadosServicoCTe = _consultarComandoExcluir(BDados.Conexao,
                                                     CdPessoaEmitente,
                                                     CdPessoaUsuaria,
                                                     CdServicoTransporte,
                                                     CdTipoCTe,
                                                     NoCTe)

        ' Unlike the lookups, every key part is bound unconditionally, zeros included. Unlike
        ' _incluir, a zero is sent as 0, not NULL. Example: NoCTe = 0 binds @No_CTe = 0.
        With cmdDadosServicoCTe
            .Parameters("@Cd_PessoaEmitente").Value = CdPessoaEmitente
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_ServicoTransporte").Value = CdServicoTransporte
            .Parameters("@Cd_TipoCTe").Value = CdTipoCTe
            .Parameters("@No_CTe").Value = NoCTe
        End With

        Try
            ' The number of deleted rows is not checked, so removing a key that does not exist is
            ' not reported to the caller.
            cmdDadosServicoCTe.ExecuteNonQuery()

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Sub

    ''' <summary>
    ''' Verifica se existe um registro com este identificador
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaEmitente As Integer,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef CdServicoTransporte As Integer,
                   ByRef CdTipoCTe As Integer,
                   ByRef NoCTe As Integer) As Boolean Implements IServicoCTeDAL._existe

        Dim stbComandoSQL As String
        Dim cmdDadosServicoCTe As SqlCommand
        Dim cst_Servico As String

        ' Binds only the nonzero codes, as in _consultar, so the text from _existeSQLSelect must
        ' drop the conditions for codes passed as 0.
        stbComandoSQL = ServicoCTeDALSQL._existeSQLSelect(CdPessoaEmitente,
                                        CdPessoaUsuaria,
                                        CdServicoTransporte,
                                        CdTipoCTe,
                                        NoCTe)

        cmdDadosServicoCTe = New SqlCommand(stbComandoSQL, BDados.Conexao)

        If CdPessoaEmitente <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters.Item("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdServicoTransporte <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdServicoTransporte", SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters.Item("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters.Item("@NoCTe").Value = NoCTe
            End With
        End If

        Try
            ' ExecuteScalar yields the first column of the first row, or Nothing when no row comes
            ' back. The result is converted to String on this assignment.
            cst_Servico = cmdDadosServicoCTe.ExecuteScalar()

            ' VB compares a Nothing string as equal to String.Empty, so no row gives False. Any
            ' row whose first column converts to a nonempty string gives True. Example: a returned
            ' 15 becomes "15" and the method returns True.
            If (cst_Servico <> String.Empty) Then

                Return True

            Else

                Return False

            End If

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Function

    ''' <summary>
    ''' Consulta Identificador Última Inclusão
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IServicoCTeDAL._consultarIdentificador

        Dim stbComandoSQL As String
        Dim cmdDadosServicoCTe As SqlCommand
        Dim IdServicoCTe As Integer

        ' The text from _consultarSQLSelectIdentificador takes no parameters, so the result
        ' depends only on what the connection's session and the table hold at call time.
        stbComandoSQL = ServicoCTeDALSQL._consultarSQLSelectIdentificador()

        cmdDadosServicoCTe = New SqlCommand(stbComandoSQL, BDados.Conexao)

        Try
            ' The scalar is converted to Integer on assignment. When no row comes back, Nothing
            ' converts to 0, so a 0 result cannot be told apart from an empty table by this method
            ' alone.
            IdServicoCTe = cmdDadosServicoCTe.ExecuteScalar()

            Return IdServicoCTe

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Function

    ''' <summary>
    ''' Obtem o CheckSum Servico CTe
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaEmitente As Integer,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef CdServicoTransporte As Integer,
                   ByRef CdTipoCTe As Integer,
                   ByRef NoCTe As Integer) As Integer Implements IServicoCTeDAL._obterNoCheckSum

        Dim stbComandoSQL As String
        Dim cmdDadosServicoCTe As SqlCommand

        ' Same key binding as _existe, with nonzero codes only; the text comes from
        ' _obterNoCheckSumSQLSelect.
        stbComandoSQL = ServicoCTeDALSQL._obterNoCheckSumSQLSelect(CdPessoaEmitente,
                                        CdPessoaUsuaria,
                                        CdServicoTransporte,
                                        CdTipoCTe,
                                        NoCTe)

        cmdDadosServicoCTe = New SqlCommand(stbComandoSQL, BDados.Conexao)

        If CdPessoaEmitente <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters.Item("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdServicoTransporte <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdServicoTransporte", SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters.Item("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmdDadosServicoCTe
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters.Item("@NoCTe").Value = NoCTe
            End With
        End If

        Try

            ' The first ExecuteScalar only tests for a database NULL, which is returned as 0.
            ' Otherwise the query runs a second time, and that second result is converted to
            ' Integer and returned. Traced: NULL gives 0, 1234 gives 1234, and no row gives
            ' Nothing on both runs, which converts to 0.
            If IsDBNull(cmdDadosServicoCTe.ExecuteScalar) Then
                Return 0
            Else
                Return cmdDadosServicoCTe.ExecuteScalar()
            End If

        Catch excpException As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDadosServicoCTe, excpException), excpException)

        Catch excpException As Exception

            Throw excpException

        End Try

    End Function

#Region "Métodos Privados"

    ''' <summary>
    ''' Retorna um comando com a estrutura da tabela Servico CTe
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim stbComandoSQL As String
        Dim cmdDadosEmpresaC As SqlCommand

        ' Declares every column parameter up front with type, size and source column, so _incluir
        ' only assigns values. The source column names matter only when the command is used with a
        ' data adapter.
        stbComandoSQL = ServicoCTeDALSQL._consultarSQLInsert()

        cmdDadosEmpresaC = New SqlCommand(stbComandoSQL, conexao)

        With cmdDadosEmpresaC
            ' These names use the underscore spelling (@Cd_PessoaEmitente), which must match both
            ' the text from _consultarSQLInsert and the lookups in _incluir.
            .Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ServicoTransporte", SqlDbType.Int, 10, "Cd_ServicoTransporte")
            .Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
            .Parameters.Add("@Vl_Servico", SqlDbType.Decimal, 15, "Vl_Servico")
        End With

        Return cmdDadosEmpresaC

    End Function

    ''' <summary>
    ''' Retorna um comando com a estrutura da tabela Servico CTe
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim stbComandoSQL As String
        Dim cmdDadosEmpresaC As SqlCommand

        ' Same parameter set as _consultarComandoIncluir, with only the SQL text differing. A
        ' column added to one must be added to both and to the assignments in _incluir and
        ' _alterar.
        stbComandoSQL = ServicoCTeDALSQL._consultarSQLUpdate()

        cmdDadosEmpresaC = New SqlCommand(stbComandoSQL, conexao)

        With cmdDadosEmpresaC
            .Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ServicoTransporte", SqlDbType.Int, 10, "Cd_ServicoTransporte")
            .Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
            .Parameters.Add("@Vl_Servico", SqlDbType.Decimal, 15, "Vl_Servico")
        End With

        Return cmdDadosEmpresaC

    End Function

    ''' <summary>
    ''' Retorna um comando com a estrutura da tabela Servico CTe
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdPessoaEmitente As Integer,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef CdServicoTransporte As Integer,
                                              ByRef CdTipoCTe As Integer,
                                              ByRef NoCTe As Integer) As DbCommand

        Dim stbComandoSQL As String
        Dim cmdDadosEmpresaC As SqlCommand

        ' Declares only the five key parameters, since Ic_Sincronizado and Vl_Servico take no part
        ' in deletion; the names must match the text from _consultarSQLDelete and the assignments
        ' in _excluir.
        stbComandoSQL = ServicoCTeDALSQL._consultarSQLDelete()

        cmdDadosEmpresaC = New SqlCommand(stbComandoSQL, conexao)

        With cmdDadosEmpresaC
            .Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ServicoTransporte", SqlDbType.Int, 10, "Cd_ServicoTransporte")
            .Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
            .Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        End With

        Return cmdDadosEmpresaC

    End Function

#End Region


End Class
