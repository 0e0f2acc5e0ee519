' Maps user-group records to SQL Server through the IGrupoUsuarioDAL contract. Each operation
' takes the connection held by a BancoDeDados, gets its SQL text from GrupoUsuarioDALSQL, binds
' named parameters and runs one command. Lookups hand back an open DbDataReader, a Boolean or an
' Integer. Insert and update copy the thirty values of a GrupoUsuarioBO into a command whose
' parameters a private factory has already declared, and delete binds only the identifier. A
' SqlException is rethrown as an ExecuteSqlException built from the failing command and the error,
' and the connection is never opened or closed here.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are Private, so callers reach them only through an IGrupoUsuarioDAL
''' reference. The class keeps no fields: every call builds a fresh command, and calls share nothing
''' but the caller's connection.
''' </summary>
Public Class GrupoUsuarioDALSqlServer
    Implements IGrupoUsuarioDAL

#Region " Consultar "

    Private Function IGrupoUsuarioDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmGrupoUsuario As String = "") As DbDataReader Implements IGrupoUsuarioDAL._consultar

        Dim sSQLSelect As String

        ' The text depends on the arguments, so it is rebuilt on every call rather than cached.
        sSQLSelect = GrupoUsuarioDALSQL._consultarSQLSelect(IdGrupoUsuario, NmGrupoUsuario)

        Dim drResultado As DbDataReader
        ' The BancoDeDados connection is cast to SqlConnection, so a connection of another
        ' provider fails here with an InvalidCastException before any SQL is sent. The connection
        ' must already be open, since nothing here opens it.
        Dim cmdConsulta As New SqlCommand(sSQLSelect, CType(BDados.Conexao, SqlConnection))

        With cmdConsulta
            ' For an Integer, Nothing is 0, so only an id of 0 skips this parameter. For example,
            ' consultar(BDados) binds no id, while an id of 7 binds @IdGrupoUsuario = 7.
            If IdGrupoUsuario <> Nothing Then
                .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int)
                .Parameters.Item("@IdGrupoUsuario").Value = IdGrupoUsuario
            End If


            ' Visual Basic string comparison treats Nothing as equal to String.Empty, so a missing
            ' name and an empty name both leave @NmGrupoUsuario unbound. The VarChar parameter has
            ' no declared size, so SqlClient infers its size from the value.
            If NmGrupoUsuario <> String.Empty Then
                .Parameters.Add("@NmGrupoUsuario", SqlDbType.VarChar)
                .Parameters.Item("@NmGrupoUsuario").Value = NmGrupoUsuario
            End If

        End With

        Try

            ' The reader is returned still open and the command is not disposed. The caller owns
            ' the reader and must close it. While it is open, the same connection cannot run
            ' another command unless it allows multiple active result sets.
            drResultado = cmdConsulta.ExecuteReader
            Return drResultado

        Catch expSql As SqlException

            ' Callers that need to react to database errors must catch ExecuteSqlException rather
            ' than SqlException. The original SqlException stays reachable as the inner exception,
            ' and the message comes from ParaString.MergeSqlEParametro, which is given both the
            ' command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsulta, expSql), expSql)

        Catch exp As Exception

            ' Any other failure, for example the InvalidOperationException from a closed
            ' connection, keeps its exception type when it leaves the method.
            Throw exp

        End Try

    End Function

#End Region


#Region " SELECT "

    ''' <summary>
    ''' Reads one group by identifier, using the text from GrupoUsuarioDALSQL._obterSQLSelect. The
    ''' reader is returned open and follows the same ownership rule as consultar: the caller closes
    ''' it.
    ''' </summary>
    Private Function IGrupoUsuarioDAL_obter(ByRef BDados As BancoDeDados, ByRef IdGrupoUsuario As Integer) As DbDataReader Implements IGrupoUsuarioDAL._obter

        Dim sSQLSelect As String

        ' The id is passed into the text builder as well as bound below, so both sides must agree
        ' on when the placeholder appears.
        sSQLSelect = GrupoUsuarioDALSQL._obterSQLSelect(IdGrupoUsuario)

        Dim drResultado As DbDataReader
        Dim cmdConsulta As New SqlCommand(sSQLSelect, CType(BDados.Conexao, SqlConnection))

        With cmdConsulta

            ' Only a nonzero id is bound. Calling with 0 sends the text from _obterSQLSelect(0)
            ' with no parameter at all, so that text must not mention @IdGrupoUsuario in that
            ' case.
            If IdGrupoUsuario <> Nothing Then
                .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int)
                .Parameters.Item("@IdGrupoUsuario").Value = IdGrupoUsuario
            End If

        End With

        Try

            ' ExecuteReader only starts the query. Errors raised while the caller later reads rows
            ' surface from the reader, outside this Try block, and are not wrapped.
            drResultado = cmdConsulta.ExecuteReader
            Return drResultado

        Catch expSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsulta, expSql), expSql)

        Catch exp As Exception

            Throw exp

        End Try

    End Function

#End Region

#Region " INSERT "

    ''' <summary>
    ''' Inserts one group. It takes a command with every parameter already declared, copies each BO
    ''' property into the matching parameter, then runs it with ExecuteNonQuery. The identifier is
    ''' whatever the BO holds; nothing here reads a generated value back into the BO.
    ''' </summary>
    Private Sub IGrupoUsuarioDAL_incluir(ByRef BDados As BancoDeDados, ByRef GrupoUsuarioBO As GrupoUsuarioBO) Implements IGrupoUsuarioDAL._incluir

        Dim cmdInclusao As DbCommand

        ' The factory declares all thirty parameters with their types, and this method only
        ' assigns values. Every name used below must therefore exist in the factory's list, or
        ' Parameters.Item throws before anything is sent. Adding a column means changing the SQL
        ' text, the factory and this block together.
        cmdInclusao = _consultarComandoIncluir(BDados.Conexao)

        With GrupoUsuarioBO


            ' IsDBNull is True only when the property holds DBNull.Value. Any other value, False
            ' included, is sent as it is, so a flag reaches the database as NULL only when the BO
            ' stores DBNull. The same rule repeats for each of the twenty-eight bit flags that
            ' follow.
            If Not IsDBNull(.ClienteAlterar) Then
                cmdInclusao.Parameters.Item("@ClienteAlterar").Value = .ClienteAlterar
            Else
                cmdInclusao.Parameters.Item("@ClienteAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteConsultar) Then
                cmdInclusao.Parameters.Item("@ClienteConsultar").Value = .ClienteConsultar
            Else
                cmdInclusao.Parameters.Item("@ClienteConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteExcluir) Then
                cmdInclusao.Parameters.Item("@ClienteExcluir").Value = .ClienteExcluir
            Else
                cmdInclusao.Parameters.Item("@ClienteExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteIncluir) Then
                cmdInclusao.Parameters.Item("@ClienteIncluir").Value = .ClienteIncluir
            Else
                cmdInclusao.Parameters.Item("@ClienteIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorAlterar) Then
                cmdInclusao.Parameters.Item("@ComputadorAlterar").Value = .ComputadorAlterar
            Else
                cmdInclusao.Parameters.Item("@ComputadorAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorConsultar) Then
                cmdInclusao.Parameters.Item("@ComputadorConsultar").Value = .ComputadorConsultar
            Else
                cmdInclusao.Parameters.Item("@ComputadorConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorExcluir) Then
                cmdInclusao.Parameters.Item("@ComputadorExcluir").Value = .ComputadorExcluir
            Else
                cmdInclusao.Parameters.Item("@ComputadorExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorIncluir) Then
                cmdInclusao.Parameters.Item("@ComputadorIncluir").Value = .ComputadorIncluir
            Else
                cmdInclusao.Parameters.Item("@ComputadorIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoAlterar) Then
                cmdInclusao.Parameters.Item("@ConexaoAlterar").Value = .ConexaoAlterar
            Else
                cmdInclusao.Parameters.Item("@ConexaoAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoConsultar) Then
                cmdInclusao.Parameters.Item("@ConexaoConsultar").Value = .ConexaoConsultar
            Else
                cmdInclusao.Parameters.Item("@ConexaoConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoExcluir) Then
                cmdInclusao.Parameters.Item("@ConexaoExcluir").Value = .ConexaoExcluir
            Else
                cmdInclusao.Parameters.Item("@ConexaoExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoIncluir) Then
                cmdInclusao.Parameters.Item("@ConexaoIncluir").Value = .ConexaoIncluir
            Else
                cmdInclusao.Parameters.Item("@ConexaoIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioAlterar) Then
                cmdInclusao.Parameters.Item("@IcUsuarioAlterar").Value = .IcUsuarioAlterar
            Else
                cmdInclusao.Parameters.Item("@IcUsuarioAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioConsultar) Then
                cmdInclusao.Parameters.Item("@IcUsuarioConsultar").Value = .IcUsuarioConsultar
            Else
                cmdInclusao.Parameters.Item("@IcUsuarioConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioExcluir) Then
                cmdInclusao.Parameters.Item("@IcUsuarioExcluir").Value = .IcUsuarioExcluir
            Else
                cmdInclusao.Parameters.Item("@IcUsuarioExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioIncluir) Then
                cmdInclusao.Parameters.Item("@IcUsuarioIncluir").Value = .IcUsuarioIncluir
            Else
                cmdInclusao.Parameters.Item("@IcUsuarioIncluir").Value = Convert.DBNull
            End If


            ' The id is tested against Nothing, not DBNull, so a numeric id of 0 is sent as NULL.
            ' For example, a BO with IdGrupoUsuario = 0 inserts a NULL id, and whether the table
            ' accepts that is up to the database.
            If Not .IdGrupoUsuario = Nothing Then
                cmdInclusao.Parameters.Item("@IdGrupoUsuario").Value = .IdGrupoUsuario
            Else
                cmdInclusao.Parameters.Item("@IdGrupoUsuario").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaAlterar) Then
                cmdInclusao.Parameters.Item("@ModuloSistemaAlterar").Value = .ModuloSistemaAlterar
            Else
                cmdInclusao.Parameters.Item("@ModuloSistemaAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaConsultar) Then
                cmdInclusao.Parameters.Item("@ModuloSistemaConsultar").Value = .ModuloSistemaConsultar
            Else
                cmdInclusao.Parameters.Item("@ModuloSistemaConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaExcluir) Then
                cmdInclusao.Parameters.Item("@ModuloSistemaExcluir").Value = .ModuloSistemaExcluir
            Else
                cmdInclusao.Parameters.Item("@ModuloSistemaExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaIncluir) Then
                cmdInclusao.Parameters.Item("@ModuloSistemaIncluir").Value = .ModuloSistemaIncluir
            Else
                cmdInclusao.Parameters.Item("@ModuloSistemaIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoAlterar) Then
                cmdInclusao.Parameters.Item("@MonitoramentoAlterar").Value = .MonitoramentoAlterar
            Else
                cmdInclusao.Parameters.Item("@MonitoramentoAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoConsultar) Then
                cmdInclusao.Parameters.Item("@MonitoramentoConsultar").Value = .MonitoramentoConsultar
            Else
                cmdInclusao.Parameters.Item("@MonitoramentoConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoExcluir) Then
                cmdInclusao.Parameters.Item("@MonitoramentoExcluir").Value = .MonitoramentoExcluir
            Else
                cmdInclusao.Parameters.Item("@MonitoramentoExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoIncluir) Then
                cmdInclusao.Parameters.Item("@MonitoramentoIncluir").Value = .MonitoramentoIncluir
            Else
                cmdInclusao.Parameters.Item("@MonitoramentoIncluir").Value = Convert.DBNull
            End If


            ' The name follows a third rule: Nothing becomes an empty string rather than NULL, so
            ' this command never sends NULL for @NmGrupoUsuario.
            If Not .NmGrupoUsuario Is Nothing Then
                cmdInclusao.Parameters.Item("@NmGrupoUsuario").Value = .NmGrupoUsuario
            Else
                cmdInclusao.Parameters.Item("@NmGrupoUsuario").Value = String.Empty
            End If


            If Not IsDBNull(.UsuarioClienteAlterar) Then
                cmdInclusao.Parameters.Item("@UsuarioClienteAlterar").Value = .UsuarioClienteAlterar
            Else
                cmdInclusao.Parameters.Item("@UsuarioClienteAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteConsultar) Then
                cmdInclusao.Parameters.Item("@UsuarioClienteConsultar").Value = .UsuarioClienteConsultar
            Else
                cmdInclusao.Parameters.Item("@UsuarioClienteConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteExcluir) Then
                cmdInclusao.Parameters.Item("@UsuarioClienteExcluir").Value = .UsuarioClienteExcluir
            Else
                cmdInclusao.Parameters.Item("@UsuarioClienteExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteIncluir) Then
                cmdInclusao.Parameters.Item("@UsuarioClienteIncluir").Value = .UsuarioClienteIncluir
            Else
                cmdInclusao.Parameters.Item("@UsuarioClienteIncluir").Value = Convert.DBNull
            End If

        End With

        Try

            ' The count of affected rows returned by ExecuteNonQuery is discarded. Success means
            ' only that SQL Server raised no error.
            cmdInclusao.ExecuteNonQuery()

        Catch exSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdInclusao, exSql), exSql)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Builds the insert command from the text of GrupoUsuarioDALSQL._consultarSQLInsert, with one
    ''' typed parameter per column and no values set. SqlClient matches parameters by name, so their
    ''' alphabetical order here need not follow the order in the SQL text. The fourth argument of
    ''' each Add sets SourceColumn, which maps the parameter to a same-named column for
    ''' DataAdapter-style updates.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sSQLInsert As String = GrupoUsuarioDALSQL._consultarSQLInsert()

        Dim cmdInclusao As New SqlCommand(sSQLInsert, CType(conexao, SqlConnection))

        With cmdInclusao

            ' Bit is a fixed-length type, so the size of 6 given to each flag has no effect on
            ' what is sent. Only the type and the value assigned later matter.
            .Parameters.Add("@ClienteAlterar", SqlDbType.Bit, 6, "ClienteAlterar")
            .Parameters.Add("@ClienteConsultar", SqlDbType.Bit, 6, "ClienteConsultar")
            .Parameters.Add("@ClienteExcluir", SqlDbType.Bit, 6, "ClienteExcluir")
            .Parameters.Add("@ClienteIncluir", SqlDbType.Bit, 6, "ClienteIncluir")
            .Parameters.Add("@ComputadorAlterar", SqlDbType.Bit, 6, "ComputadorAlterar")
            .Parameters.Add("@ComputadorConsultar", SqlDbType.Bit, 6, "ComputadorConsultar")
            .Parameters.Add("@ComputadorExcluir", SqlDbType.Bit, 6, "ComputadorExcluir")
            .Parameters.Add("@ComputadorIncluir", SqlDbType.Bit, 6, "ComputadorIncluir")
            .Parameters.Add("@ConexaoAlterar", SqlDbType.Bit, 6, "ConexaoAlterar")
            .Parameters.Add("@ConexaoConsultar", SqlDbType.Bit, 6, "ConexaoConsultar")
            .Parameters.Add("@ConexaoExcluir", SqlDbType.Bit, 6, "ConexaoExcluir")
            .Parameters.Add("@ConexaoIncluir", SqlDbType.Bit, 6, "ConexaoIncluir")
            .Parameters.Add("@IcUsuarioAlterar", SqlDbType.Bit, 6, "IcUsuarioAlterar")
            .Parameters.Add("@IcUsuarioConsultar", SqlDbType.Bit, 6, "IcUsuarioConsultar")
            .Parameters.Add("@IcUsuarioExcluir", SqlDbType.Bit, 6, "IcUsuarioExcluir")
            .Parameters.Add("@IcUsuarioIncluir", SqlDbType.Bit, 6, "IcUsuarioIncluir")
            ' The identifier is an Int whose size argument is likewise ignored. It is the only
            ' numeric parameter among the thirty.
            .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int, 10, "IdGrupoUsuario")
            .Parameters.Add("@ModuloSistemaAlterar", SqlDbType.Bit, 6, "ModuloSistemaAlterar")
            .Parameters.Add("@ModuloSistemaConsultar", SqlDbType.Bit, 6, "ModuloSistemaConsultar")
            .Parameters.Add("@ModuloSistemaExcluir", SqlDbType.Bit, 6, "ModuloSistemaExcluir")
            .Parameters.Add("@ModuloSistemaIncluir", SqlDbType.Bit, 6, "ModuloSistemaIncluir")
            .Parameters.Add("@MonitoramentoAlterar", SqlDbType.Bit, 6, "MonitoramentoAlterar")
            .Parameters.Add("@MonitoramentoConsultar", SqlDbType.Bit, 6, "MonitoramentoConsultar")
            .Parameters.Add("@MonitoramentoExcluir", SqlDbType.Bit, 6, "MonitoramentoExcluir")
            .Parameters.Add("@MonitoramentoIncluir", SqlDbType.Bit, 6, "MonitoramentoIncluir")
            ' VarChar with size 50. A longer name is cut to its first 50 characters when sent
            ' rather than rejected, so a 60-character name is stored as 50.
            .Parameters.Add("@NmGrupoUsuario", SqlDbType.VarChar, 50, "NmGrupoUsuario")
            .Parameters.Add("@UsuarioClienteAlterar", SqlDbType.Bit, 6, "UsuarioClienteAlterar")
            .Parameters.Add("@UsuarioClienteConsultar", SqlDbType.Bit, 6, "UsuarioClienteConsultar")
            .Parameters.Add("@UsuarioClienteExcluir", SqlDbType.Bit, 6, "UsuarioClienteExcluir")
            .Parameters.Add("@UsuarioClienteIncluir", SqlDbType.Bit, 6, "UsuarioClienteIncluir")

        End With

        Return cmdInclusao

    End Function

#End Region


#Region " UPDATE "

    Private Sub IGrupoUsuarioDAL_alterar(ByRef BDados As BancoDeDados, ByRef GrupoUsuarioBO As GrupoUsuarioBO) Implements IGrupoUsuarioDAL._alterar

        Dim cmdAlteracao As DbCommand

        ' As with insert, the factory only declares the parameters. Each name assigned below must
        ' appear in its list, or Parameters.Item throws.
        cmdAlteracao = _consultarComandoAtualizar(BDados.Conexao)

        With GrupoUsuarioBO


            ' The same DBNull rule as in incluir applies to every flag here: only a stored DBNull
            ' becomes NULL, and any other value is sent unchanged.
            If Not IsDBNull(.ClienteAlterar) Then
                cmdAlteracao.Parameters.Item("@ClienteAlterar").Value = .ClienteAlterar
            Else
                cmdAlteracao.Parameters.Item("@ClienteAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteConsultar) Then
                cmdAlteracao.Parameters.Item("@ClienteConsultar").Value = .ClienteConsultar
            Else
                cmdAlteracao.Parameters.Item("@ClienteConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteExcluir) Then
                cmdAlteracao.Parameters.Item("@ClienteExcluir").Value = .ClienteExcluir
            Else
                cmdAlteracao.Parameters.Item("@ClienteExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ClienteIncluir) Then
                cmdAlteracao.Parameters.Item("@ClienteIncluir").Value = .ClienteIncluir
            Else
                cmdAlteracao.Parameters.Item("@ClienteIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorAlterar) Then
                cmdAlteracao.Parameters.Item("@ComputadorAlterar").Value = .ComputadorAlterar
            Else
                cmdAlteracao.Parameters.Item("@ComputadorAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorConsultar) Then
                cmdAlteracao.Parameters.Item("@ComputadorConsultar").Value = .ComputadorConsultar
            Else
                cmdAlteracao.Parameters.Item("@ComputadorConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorExcluir) Then
                cmdAlteracao.Parameters.Item("@ComputadorExcluir").Value = .ComputadorExcluir
            Else
                cmdAlteracao.Parameters.Item("@ComputadorExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ComputadorIncluir) Then
                cmdAlteracao.Parameters.Item("@ComputadorIncluir").Value = .ComputadorIncluir
            Else
                cmdAlteracao.Parameters.Item("@ComputadorIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoAlterar) Then
                cmdAlteracao.Parameters.Item("@ConexaoAlterar").Value = .ConexaoAlterar
            Else
                cmdAlteracao.Parameters.Item("@ConexaoAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoConsultar) Then
                cmdAlteracao.Parameters.Item("@ConexaoConsultar").Value = .ConexaoConsultar
            Else
                cmdAlteracao.Parameters.Item("@ConexaoConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoExcluir) Then
                cmdAlteracao.Parameters.Item("@ConexaoExcluir").Value = .ConexaoExcluir
            Else
                cmdAlteracao.Parameters.Item("@ConexaoExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ConexaoIncluir) Then
                cmdAlteracao.Parameters.Item("@ConexaoIncluir").Value = .ConexaoIncluir
            Else
                cmdAlteracao.Parameters.Item("@ConexaoIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioAlterar) Then
                cmdAlteracao.Parameters.Item("@IcUsuarioAlterar").Value = .IcUsuarioAlterar
            Else
                cmdAlteracao.Parameters.Item("@IcUsuarioAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioConsultar) Then
                cmdAlteracao.Parameters.Item("@IcUsuarioConsultar").Value = .IcUsuarioConsultar
            Else
                cmdAlteracao.Parameters.Item("@IcUsuarioConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioExcluir) Then
                cmdAlteracao.Parameters.Item("@IcUsuarioExcluir").Value = .IcUsuarioExcluir
            Else
                cmdAlteracao.Parameters.Item("@IcUsuarioExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcUsuarioIncluir) Then
                cmdAlteracao.Parameters.Item("@IcUsuarioIncluir").Value = .IcUsuarioIncluir
            Else
                cmdAlteracao.Parameters.Item("@IcUsuarioIncluir").Value = Convert.DBNull
            End If


            ' An id of 0 is sent as NULL, exactly as in incluir.
            If Not .IdGrupoUsuario = Nothing Then
                cmdAlteracao.Parameters.Item("@IdGrupoUsuario").Value = .IdGrupoUsuario
            Else
                cmdAlteracao.Parameters.Item("@IdGrupoUsuario").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaAlterar) Then
                cmdAlteracao.Parameters.Item("@ModuloSistemaAlterar").Value = .ModuloSistemaAlterar
            Else
                cmdAlteracao.Parameters.Item("@ModuloSistemaAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaConsultar) Then
                cmdAlteracao.Parameters.Item("@ModuloSistemaConsultar").Value = .ModuloSistemaConsultar
            Else
                cmdAlteracao.Parameters.Item("@ModuloSistemaConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaExcluir) Then
                cmdAlteracao.Parameters.Item("@ModuloSistemaExcluir").Value = .ModuloSistemaExcluir
            Else
                cmdAlteracao.Parameters.Item("@ModuloSistemaExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.ModuloSistemaIncluir) Then
                cmdAlteracao.Parameters.Item("@ModuloSistemaIncluir").Value = .ModuloSistemaIncluir
            Else
                cmdAlteracao.Parameters.Item("@ModuloSistemaIncluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoAlterar) Then
                cmdAlteracao.Parameters.Item("@MonitoramentoAlterar").Value = .MonitoramentoAlterar
            Else
                cmdAlteracao.Parameters.Item("@MonitoramentoAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoConsultar) Then
                cmdAlteracao.Parameters.Item("@MonitoramentoConsultar").Value = .MonitoramentoConsultar
            Else
                cmdAlteracao.Parameters.Item("@MonitoramentoConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoExcluir) Then
                cmdAlteracao.Parameters.Item("@MonitoramentoExcluir").Value = .MonitoramentoExcluir
            Else
                cmdAlteracao.Parameters.Item("@MonitoramentoExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.MonitoramentoIncluir) Then
                cmdAlteracao.Parameters.Item("@MonitoramentoIncluir").Value = .MonitoramentoIncluir
            Else
                cmdAlteracao.Parameters.Item("@MonitoramentoIncluir").Value = Convert.DBNull
            End If


            ' A missing name is sent as an empty string, never as NULL.
            If Not .NmGrupoUsuario Is Nothing Then
                cmdAlteracao.Parameters.Item("@NmGrupoUsuario").Value = .NmGrupoUsuario
            Else
                cmdAlteracao.Parameters.Item("@NmGrupoUsuario").Value = String.Empty
            End If


            If Not IsDBNull(.UsuarioClienteAlterar) Then
                cmdAlteracao.Parameters.Item("@UsuarioClienteAlterar").Value = .UsuarioClienteAlterar
            Else
                cmdAlteracao.Parameters.Item("@UsuarioClienteAlterar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteConsultar) Then
                cmdAlteracao.Parameters.Item("@UsuarioClienteConsultar").Value = .UsuarioClienteConsultar
            Else
                cmdAlteracao.Parameters.Item("@UsuarioClienteConsultar").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteExcluir) Then
                cmdAlteracao.Parameters.Item("@UsuarioClienteExcluir").Value = .UsuarioClienteExcluir
            Else
                cmdAlteracao.Parameters.Item("@UsuarioClienteExcluir").Value = Convert.DBNull
            End If


            If Not IsDBNull(.UsuarioClienteIncluir) Then
                cmdAlteracao.Parameters.Item("@UsuarioClienteIncluir").Value = .UsuarioClienteIncluir
            Else
                cmdAlteracao.Parameters.Item("@UsuarioClienteIncluir").Value = Convert.DBNull
            End If

        End With

        Try

            ' ExecuteNonQuery raises no error when no row matches, and the affected-row count is
            ' ignored. An update aimed at a missing id therefore completes without any signal to
            ' the caller.
            cmdAlteracao.ExecuteNonQuery()

        Catch exSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAlteracao, exSql), exSql)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Builds the update command with the same thirty typed parameters as the insert factory; only
    ''' the SQL text differs. The two lists, the two assignment blocks and the SQL texts must change
    ''' together when a column is added or renamed.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sSQLUpdate As String = GrupoUsuarioDALSQL._consultarSQLUpdate()

        Dim cmdAlteracao As New SqlCommand(sSQLUpdate, CType(conexao, SqlConnection))

        With cmdAlteracao

            .Parameters.Add("@ClienteAlterar", SqlDbType.Bit, 6, "ClienteAlterar")
            .Parameters.Add("@ClienteConsultar", SqlDbType.Bit, 6, "ClienteConsultar")
            .Parameters.Add("@ClienteExcluir", SqlDbType.Bit, 6, "ClienteExcluir")
            .Parameters.Add("@ClienteIncluir", SqlDbType.Bit, 6, "ClienteIncluir")
            .Parameters.Add("@ComputadorAlterar", SqlDbType.Bit, 6, "ComputadorAlterar")
            .Parameters.Add("@ComputadorConsultar", SqlDbType.Bit, 6, "ComputadorConsultar")
            .Parameters.Add("@ComputadorExcluir", SqlDbType.Bit, 6, "ComputadorExcluir")
            .Parameters.Add("@ComputadorIncluir", SqlDbType.Bit, 6, "ComputadorIncluir")
            .Parameters.Add("@ConexaoAlterar", SqlDbType.Bit, 6, "ConexaoAlterar")
            .Parameters.Add("@ConexaoConsultar", SqlDbType.Bit, 6, "ConexaoConsultar")
            .Parameters.Add("@ConexaoExcluir", SqlDbType.Bit, 6, "ConexaoExcluir")
            .Parameters.Add("@ConexaoIncluir", SqlDbType.Bit, 6, "ConexaoIncluir")
            .Parameters.Add("@IcUsuarioAlterar", SqlDbType.Bit, 6, "IcUsuarioAlterar")
            .Parameters.Add("@IcUsuarioConsultar", SqlDbType.Bit, 6, "IcUsuarioConsultar")
            .Parameters.Add("@IcUsuarioExcluir", SqlDbType.Bit, 6, "IcUsuarioExcluir")
            .Parameters.Add("@IcUsuarioIncluir", SqlDbType.Bit, 6, "IcUsuarioIncluir")
            .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int, 10, "IdGrupoUsuario")
            .Parameters.Add("@ModuloSistemaAlterar", SqlDbType.Bit, 6, "ModuloSistemaAlterar")
            .Parameters.Add("@ModuloSistemaConsultar", SqlDbType.Bit, 6, "ModuloSistemaConsultar")
            .Parameters.Add("@ModuloSistemaExcluir", SqlDbType.Bit, 6, "ModuloSistemaExcluir")
            .Parameters.Add("@ModuloSistemaIncluir", SqlDbType.Bit, 6, "ModuloSistemaIncluir")
            .Parameters.Add("@MonitoramentoAlterar", SqlDbType.Bit, 6, "MonitoramentoAlterar")
            .Parameters.Add("@MonitoramentoConsultar", SqlDbType.Bit, 6, "MonitoramentoConsultar")
            .Parameters.Add("@MonitoramentoExcluir", SqlDbType.Bit, 6, "MonitoramentoExcluir")
            .Parameters.Add("@MonitoramentoIncluir", SqlDbType.Bit, 6, "MonitoramentoIncluir")
            ' The same 50-character limit on the name applies here, so an update also cuts longer
            ' names.
            .Parameters.Add("@NmGrupoUsuario", SqlDbType.VarChar, 50, "NmGrupoUsuario")
            .Parameters.Add("@UsuarioClienteAlterar", SqlDbType.Bit, 6, "UsuarioClienteAlterar")
            .Parameters.Add("@UsuarioClienteConsultar", SqlDbType.Bit, 6, "UsuarioClienteConsultar")
            .Parameters.Add("@UsuarioClienteExcluir", SqlDbType.Bit, 6, "UsuarioClienteExcluir")
            .Parameters.Add("@UsuarioClienteIncluir", SqlDbType.Bit, 6, "UsuarioClienteIncluir")

        End With

        Return cmdAlteracao

    End Function

#End Region


#Region " DELETE "

    Private Sub IGrupoUsuarioDAL_excluir(ByRef BDados As BancoDeDados, ByRef IdGrupoUsuario As Integer) Implements IGrupoUsuarioDAL._excluir

        Dim cmdExclusao As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdGrupoUsuario)

        ' The factory declares the parameter without a value. Without this assignment the value
        ' stays Nothing, and SqlClient fails the call with an error that the parameter was not
        ' supplied.
        cmdExclusao.Parameters.Item("@IdGrupoUsuario").Value = IdGrupoUsuario

        Try

            ' As with update, deleting an id that matches no row raises no error, and the
            ' affected-row count is not returned.
            cmdExclusao.ExecuteNonQuery()

        Catch exSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExclusao, exSql), exSql)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Builds the delete command from the text of GrupoUsuarioDALSQL._consultarSQLDelete, with its
    ''' single Int parameter and no value set. The caller assigns the value afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdGrupoUsuario As Integer) As DbCommand

        Dim sSQLDelete As String = GrupoUsuarioDALSQL._consultarSQLDelete()

        Dim cmdExclusao As New SqlCommand(sSQLDelete, CType(conexao, SqlConnection))

        With cmdExclusao

            .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int, 10, "IdGrupoUsuario")

        End With

        Return cmdExclusao

    End Function

#End Region

#Region " Existe "

    Private Function IGrupoUsuarioDAL_existe(ByRef BDados As BancoDeDados, ByRef IdGrupoUsuario As Integer) As Boolean Implements IGrupoUsuarioDAL._existe

        Dim sSQLSelect As String

        sSQLSelect = GrupoUsuarioDALSQL._existeSQLSelect(IdGrupoUsuario)

        Dim cmdConsulta As New SqlCommand(sSQLSelect, CType(BDados.Conexao, SqlConnection))
        Dim sEncontrado As String

        With cmdConsulta

            If IdGrupoUsuario <> Nothing Then
                .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int)
                .Parameters.Item("@IdGrupoUsuario").Value = IdGrupoUsuario
            End If

        End With

        Try

            ' ExecuteScalar returns Nothing when the query yields no rows, and CType turns that
            ' into a Nothing string. A numeric scalar converts to its text, so a result of 1
            ' becomes "1".
            sEncontrado = CType(cmdConsulta.ExecuteScalar(), String)

            ' Visual Basic compares Nothing as equal to String.Empty. For example, a scalar of 1
            ' gives "1" and returns True, while no rows, or an empty string, returns False.
            If sEncontrado <> String.Empty Then

                Return True

            Else

                Return False

            End If

        Catch expSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsulta, expSql), expSql)

        Catch exp As Exception

            Throw exp

        End Try

    End Function

#End Region

#Region " Consultar Identificador "

    ''' <summary>
    ''' Returns an Integer read by the parameterless text of _consultarSQLSelectIdentificador. When
    ''' the query returns no row, ExecuteScalar gives Nothing and CType turns it into 0, while a
    ''' scalar of 42 returns 42. A value that cannot convert to Integer raises an
    ''' InvalidCastException, which passes through the second Catch.
    ''' </summary>
    Private Function IGrupoUsuarioDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoUsuarioDAL._consultarIdentificador

        Dim sSQLSelect As String

        sSQLSelect = GrupoUsuarioDALSQL._consultarSQLSelectIdentificador()

        Dim cmdConsulta As New SqlCommand(sSQLSelect, CType(BDados.Conexao, SqlConnection))

        Try

            Return CType(cmdConsulta.ExecuteScalar(), Integer)

        Catch expSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsulta, expSql), expSql)

        Catch exp As Exception

            Throw exp

        End Try

    End Function

#End Region

#Region " SELECT No CheckSum "

    ''' <summary>
    ''' Returns an Integer for one group, using the text of _obterNoCheckSumSQLSelect. A NULL result
    ''' is turned into 0 instead of causing a conversion error.
    ''' </summary>
    Private Function IGrupoUsuarioDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdGrupoUsuario As Integer) As Integer Implements IGrupoUsuarioDAL._obterNoCheckSum

        Dim sSQLSelect As String

        sSQLSelect = GrupoUsuarioDALSQL._obterNoCheckSumSQLSelect(IdGrupoUsuario)

        Dim cmdConsulta As New SqlCommand(sSQLSelect, CType(BDados.Conexao, SqlConnection))

        With cmdConsulta

            ' An id of 0 leaves the parameter unbound, so the text built for 0 must not reference
            ' @IdGrupoUsuario.
            If IdGrupoUsuario <> Nothing Then
                .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int)
                .Parameters.Item("@IdGrupoUsuario").Value = IdGrupoUsuario
            End If

        End With

        Try

            ' The query runs twice: once to test for DBNull and again to read the value. Each call
            ' therefore makes two round trips, and the two readings come from separate executions.
            If IsDBNull(cmdConsulta.ExecuteScalar()) Then
                Return 0
            Else
                ' When no row comes back, the first ExecuteScalar returns Nothing, which IsDBNull
                ' does not count as DBNull. This conversion then turns Nothing into 0, so a NULL
                ' result and an empty result both return 0.
                Return CType(cmdConsulta.ExecuteScalar(), Integer)
            End If

        Catch expSql As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsulta, expSql), expSql)

        Catch exp As Exception

            Throw exp

        End Try

    End Function

#End Region


End Class
