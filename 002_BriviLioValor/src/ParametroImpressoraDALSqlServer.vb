' Reads and writes printer parameter rows in SQL Server, each identified by user code, series,
' computer name and print type. For each operation, the SQL text comes from
' ParametroImpressoraDALSQL, and this class binds values to it and runs it on the connection held
' by BancoDeDados. The query methods receive the same four filter values that were given to the
' SQL builder, and add a parameter only for a filter that is set, so these checks must match the
' conditions the builder uses to write placeholders. Insert and update first get a command that
' has every parameter already declared, then fill in the values. Every SqlException is rethrown as
' ExecuteSqlException, carrying text made by MergeSqlEParametro from the command and the error.
#Region "Imports"

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.SqlClient

#End Region

''' <summary>
''' Nothing here opens, closes or disposes the connection or the commands, so BDados.Conexao must
''' already be open when any method is called, and any transaction or cleanup belongs to the caller.
''' </summary>
Public Class ParametroImpressoraDALSqlServer
    Implements IParametroImpressoraDAL

#Region "Consultar"

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever filters are set; a zero user code
    ''' and blank strings count as "no filter", so calling with only BDados asks the builder for an
    ''' unfiltered select. The caller owns the reader and must close it before running another
    ''' command on the same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                Optional ByVal DsSerie As String = "", _
                                Optional ByVal NmComputador As String = "", _
                                Optional ByVal NoTipoImpresso As String = "") As System.Data.Common.DbDataReader Implements IParametroImpressoraDAL._consultar

        'Monta o comando SQL de SELECT
        Dim CmdSQL As String = ParametroImpressoraDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

        'Define o comando SQL a ser executado
        Dim cmd As New SqlClient.SqlCommand(CmdSQL, BDados.Conexao)

        'Adiciona o parâmetro para consulta por CdPessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            ' Zero counts as "not given", so a real user code of 0 can never be used as a filter
            ' here.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Adiciona o parâmetro para consulta por DsSerie
        If Not DsSerie.Trim = "" Then
            ' Trim is called on DsSerie, so it must not be Nothing. A value of only spaces counts
            ' as blank and adds no parameter, but a non-blank value is bound untrimmed: " A1 " is
            ' sent with its spaces.
            With cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        ' Same rule as the series: NmComputador must not be Nothing, and text that is only
        ' whitespace leaves this filter out.
        If Not NmComputador.Trim = "" Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        ' The last optional filter follows the same test. The order of Parameters.Add does not
        ' matter, because SqlClient matches parameters by name.
        If Not NoTipoImpresso.Trim = "" Then
            With cmd
                .Parameters.Add("@NoTipoImpresso", SqlDbType.VarChar)
                .Parameters("@NoTipoImpresso").Value = NoTipoImpresso
            End With
        End If

        ' The reader is returned while still open, so a failure later, while the caller reads it,
        ' happens outside this Try and is not wrapped.
        Try
            'Executa o comando SQL e ja retorna a funcao com o retorno do comando
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The new exception keeps the original SqlException as its inner exception, and the
            ' message text is built from the command and that error.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar but gets its SQL from _obterSQLSelect, and all four keys are required
    ''' in the signature. They are passed ByRef but never changed here, and the same zero/blank
    ''' rules decide which parameters are bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaUsuaria As Integer, _
                            ByRef DsSerie As String, _
                            ByRef NmComputador As String, _
                            ByRef NoTipoImpresso As String) As System.Data.Common.DbDataReader Implements IParametroImpressoraDAL._obter

        'Monta o comando SQL de SELECT
        Dim CmdSQL As String = ParametroImpressoraDALSQL._obterSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

        'Define o comando SQL a ser executado
        Dim cmd As New SqlClient.SqlCommand(CmdSQL, BDados.Conexao)

        'Adiciona o parâmetro para consulta por CdPessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Adiciona o parâmetro para consulta por DsSerie
        If Not DsSerie.Trim = "" Then
            With cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        If Not NmComputador.Trim = "" Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        If Not NoTipoImpresso.Trim = "" Then
            With cmd
                .Parameters.Add("@NoTipoImpresso", SqlDbType.VarChar)
                .Parameters("@NoTipoImpresso").Value = NoTipoImpresso
            End With
        End If

        ' As in _consultar, the open reader belongs to the caller once it is returned.
        Try
            'Executa o comando SQL e ja retorna a funcao com o retorno do comando
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Alterações: Incluir, Alterar e Excluir"

    ''' <summary>
    ''' Builds the INSERT command, copies each business-object property into its parameter, and
    ''' writes DBNull where a property counts as unset, then runs the insert. Nothing is returned,
    ''' so a caller that needs a generated key must fetch it separately.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef ParametroImpressoraBO As ParametroImpressoraBO) Implements IParametroImpressoraDAL._incluir

        ' The parameters already exist with fixed types and sizes, so below only their Value is
        ' set; asking for a name that was not declared in _consultarComandoIncluir would fail.
        Dim cmd = _consultarComandoIncluir(BDados.Conexao)

        With ParametroImpressoraBO

            'Parâmetros do Insert
            If .CdPessoaUsuaria <> 0 Then
                ' A user code of zero is stored as SQL NULL and not as 0.
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL here; an empty string is sent as an empty string, unlike
            ' the series, computer and print-type fields.
            If .DsPortaOuIP IsNot Nothing Then
                cmd.Parameters("@Ds_PortaOuIP").Value = .DsPortaOuIP
            Else
                cmd.Parameters("@Ds_PortaOuIP").Value = Convert.DBNull
            End If

            ' In Visual Basic, Nothing compares equal to String.Empty, so both an empty series and
            ' a missing one are written as NULL.
            If Not .DsSerie = String.Empty Then
                cmd.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                cmd.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If

            ' These three properties are tested with IsDBNull and not against zero or empty, so a
            ' value of 0 or False is stored as is; only a property that already holds DBNull
            ' becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmComputador = String.Empty Then
                cmd.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                cmd.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoModeloImpressora) Then
                cmd.Parameters("@No_ModeloImpressora").Value = .NoModeloImpressora
            Else
                cmd.Parameters("@No_ModeloImpressora").Value = Convert.DBNull
            End If

            ' An empty print type is stored as NULL, even though the same field is one of the four
            ' keys used by the lookup methods.
            If Not .NoTipoImpresso = String.Empty Then
                cmd.Parameters("@No_TipoImpresso").Value = .NoTipoImpresso
            Else
                cmd.Parameters("@No_TipoImpresso").Value = Convert.DBNull
            End If

        End With

        'Executa o comando SQL
        Try
            ' The number of affected rows is ignored, so an insert that changes no row still ends
            ' without an error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same value-to-NULL mapping as _incluir, rule for rule, so a change to one mapping
    ''' should be made in both methods. Which of the eight bound values act as the row key is
    ''' decided by the UPDATE text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef ParametroImpressoraBO As ParametroImpressoraBO) Implements IParametroImpressoraDAL._alterar

        ' Gets a new command with all eight parameters declared, and each one gets a value or
        ' DBNull below.
        Dim cmd = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroImpressoraBO

            'Parâmetros do Update
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsPortaOuIP IsNot Nothing Then
                cmd.Parameters("@Ds_PortaOuIP").Value = .DsPortaOuIP
            Else
                cmd.Parameters("@Ds_PortaOuIP").Value = Convert.DBNull
            End If

            If Not .DsSerie = String.Empty Then
                cmd.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                cmd.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmComputador = String.Empty Then
                cmd.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                cmd.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoModeloImpressora) Then
                cmd.Parameters("@No_ModeloImpressora").Value = .NoModeloImpressora
            Else
                cmd.Parameters("@No_ModeloImpressora").Value = Convert.DBNull
            End If

            If Not .NoTipoImpresso = String.Empty Then
                cmd.Parameters("@No_TipoImpresso").Value = .NoTipoImpresso
            Else
                cmd.Parameters("@No_TipoImpresso").Value = Convert.DBNull
            End If

        End With

        'Executa o comando SQL
        Try
            ' The affected-row count is ignored, so an update that matches no row ends the same
            ' way as a successful one.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the four keys and binds them exactly as given, with no conversion to NULL: a user
    ''' code of 0 is sent as 0 and an empty series as an empty string, unlike in _incluir, where
    ''' those become NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef DsSerie As String, _
                         ByRef NmComputador As String, _
                         ByRef NoTipoImpresso As String) Implements IParametroImpressoraDAL._excluir

        Dim cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

        'Parâmetros do Delete
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' Nothing passed as DsSerie (or as the next two strings) leaves the parameter value unset,
        ' and SqlClient then fails when the command runs.
        cmd.Parameters("@Ds_Serie").Value = DsSerie
        cmd.Parameters("@Nm_Computador").Value = NmComputador
        cmd.Parameters("@No_TipoImpresso").Value = NoTipoImpresso

        'Executa o comando SQL
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Returns whether a row matches the set filters, using the same zero/blank rules as
    ''' _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef DsSerie As String, _
                             ByRef NmComputador As String, _
                             ByRef NoTipoImpresso As String) As Boolean Implements IParametroImpressoraDAL._existe

        Dim CmdSQL As String = ParametroImpressoraDALSQL._existeSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

        'Define o comando SQL a ser executado
        Dim cmd As New SqlClient.SqlCommand(CmdSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not DsSerie.Trim = "" Then
            With cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        If Not NmComputador.Trim = "" Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        If Not NoTipoImpresso.Trim = "" Then
            With cmd
                .Parameters.Add("@NoTipoImpresso", SqlDbType.VarChar)
                .Parameters("@NoTipoImpresso").Value = NoTipoImpresso
            End With
        End If

        Try
            'Executa o comando SQL e ja retorna a funcao com o retorno do comando
            Dim retorno As String = cmd.ExecuteScalar

            ' ExecuteScalar gives the first column of the first row, converted to String. With no
            ' row it returns Nothing, which equals String.Empty in Visual Basic, so the result is
            ' False; a first column of 5 becomes "5" and gives True.
            If retorno <> String.Empty Then
                Return True
            End If

            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Consultar Identificador"

    ''' <summary>
    ''' Runs a parameterless scalar query and converts the result to Integer. When there is no row,
    ''' Nothing converts to 0, but unlike _obterNoCheckSum there is no DBNull check here.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroImpressoraDAL._consultarIdentificador

        'Monta o comando SQL de SELECT
        Dim CmdSQL As String = ParametroImpressoraDALSQL._consultarSQLSelectIdentificador()

        'Define o comando SQL a ser executado
        Dim cmd As New SqlClient.SqlCommand(CmdSQL, BDados.Conexao)

        ' Any SQL error while reading the identifier is wrapped in the same way as in the other
        ' methods.
        Try
            'Executa o comando SQL e ja retorna a funcao com o retorno do comando
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter NoCheckSum"

    ''' <summary>
    ''' Returns the checksum number for the row selected by the set filters, with 0 when the query
    ''' yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdPessoaUsuaria As Integer, _
                                      ByRef DsSerie As String, _
                                      ByRef NmComputador As String, _
                                      ByRef NoTipoImpresso As String) As Integer Implements IParametroImpressoraDAL._obterNoCheckSum

        'Monta o comando SQL de SELECT
        Dim CmdSQL As String = ParametroImpressoraDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsSerie, NmComputador, _
                                                                                   NoTipoImpresso)

        'Define o comando SQL a ser executado
        Dim cmd As New SqlClient.SqlCommand(CmdSQL, BDados.Conexao)

        'Adiciona o parâmetro para consulta por CdPessoaUsuaria
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not DsSerie.Trim = "" Then
            With cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        If Not NmComputador.Trim = "" Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        If Not NoTipoImpresso.Trim = "" Then
            With cmd
                .Parameters.Add("@NoTipoImpresso", SqlDbType.VarChar)
                .Parameters("@NoTipoImpresso").Value = NoTipoImpresso
            End With
        End If

        ' The query runs twice: once for the DBNull test, and again for the value that is
        ' returned, so the result comes from the second run. If no row matches, the first result
        ' is Nothing, which is not DBNull, and the second Nothing converts to 0.
        Try
            'Executa o comando SQL e ja retorna a funcao com o retorno do comando
            If Not IsDBNull(cmd.ExecuteScalar) Then
                Return cmd.ExecuteScalar
            Else
                Return 0
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Consultar Comando"

    ''' <summary>
    ''' Retorna o Objeto Command já com os campos para inclusão
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta o comando SQL de INSERT
        Dim CmdSQL As String = ParametroImpressoraDALSQL._consultarSQLInsert()

        'Define o comando SQL a ser executado
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(CmdSQL, conexao)

        'Adiciona os parametros que serão utilizados
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The last argument of each Add is a SourceColumn name, which matters only when the
        ' command is used by a data adapter; here values are set directly. The sizes cap each text
        ' parameter at 15, 50, 100 and 18 characters.
        cmd.Parameters.Add("@Ds_PortaOuIP", SqlDbType.VarChar, 15, "Ds_PortaOuIP")
        cmd.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 50, "Ds_Serie")
        ' The sizes given to the Bit and Int parameters have no effect on these fixed-size types.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_ModeloImpressora", SqlDbType.Int, 10, "No_ModeloImpressora")
        cmd.Parameters.Add("@No_TipoImpresso", SqlDbType.VarChar, 18, "No_TipoImpresso")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same eight parameters as _consultarComandoIncluir, with the same types and
    ''' sizes, so a column change must be made in both.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta o comando SQL de UPDATE
        Dim CmdSQL As String = ParametroImpressoraDALSQL._consultarSQLUpdate()

        'Define o comando SQL a ser executado
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(CmdSQL, conexao)

        'Adiciona os parametros que serão utilizados
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The address is limited to 15 characters here, just as for the insert.
        cmd.Parameters.Add("@Ds_PortaOuIP", SqlDbType.VarChar, 15, "Ds_PortaOuIP")
        cmd.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 50, "Ds_Serie")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_ModeloImpressora", SqlDbType.Int, 10, "No_ModeloImpressora")
        cmd.Parameters.Add("@No_TipoImpresso", SqlDbType.VarChar, 18, "No_TipoImpresso")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the four key parameters for the DELETE text; their values are set by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
                                              ByRef CdPessoaUsuaria As Integer, _
                                              ByRef DsSerie As String, _
                                              ByRef NmComputador As String, _
                                              ByRef NoTipoImpresso As String) As System.Data.Common.DbCommand

        'Monta o comando SQL de DELETE
        Dim CmdSQL As String = ParametroImpressoraDALSQL._consultarSQLDelete()

        'Define o comando SQL a ser executado
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(CmdSQL, conexao)

        'Adiciona os parametros que serão utilizados
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The key sizes match the insert and update declarations, so a key that fits there also
        ' fits here.
        cmd.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 50, "Ds_Serie")
        cmd.Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 100, "Nm_Computador")
        cmd.Parameters.Add("@No_TipoImpresso", SqlDbType.VarChar, 18, "No_TipoImpresso")

        Return cmd

    End Function

#End Region

End Class
