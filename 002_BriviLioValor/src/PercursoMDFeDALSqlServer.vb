' Implements IPercursoMDFeDAL for SQL Server. It runs SQL text built by PercursoMDFeDALSQL over
' the open connection held by the BancoDeDados passed to each call. Read methods build the SQL
' from the key arguments and bind a typed Int parameter only for each non-zero argument, so the
' text and the parameter set both come from the same values. Write methods get a command from a
' private factory that declares every parameter, fill the values from a PercursoMDFeBO or from the
' key arguments, and execute it. Each SqlException is wrapped in an ExecuteSqlException whose
' message merges the command with the error.
Imports System.Data.SqlClient

Public Class PercursoMDFeDALSqlServer
    Implements IPercursoMDFeDAL
    ''' <summary>
    ''' Returns a reader over the rows that match whichever of the four keys are non-zero; a zero
    ''' argument means that key does not filter.
    ''' </summary>
    Private Function IPercursoMDFeDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoMDFe As Int32 = 0, Optional ByVal NoSequenciaPercursoEntrega As Int32 = 0) As Common.DbDataReader Implements IPercursoMDFeDAL._consultar

        ' The select text is generated from the same four values that decide below which
        ' parameters get bound, so placeholders and parameters stay in step.
        Dim theSQLSelect As String = PercursoMDFeDALSQL._consultarSQLSelect(CdCidade, CdPessoaUsuaria, NoMDFe, NoSequenciaPercursoEntrega)
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLSelect, BDados.Conexao)

        ' A parameter is added only for a non-zero key, so the generated text must leave out the
        ' placeholder for a zero key or execution fails. For example, CdCidade=5 with the rest 0
        ' binds only @CdCidade with value 5.
        If CdCidade <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoMDFe <> 0 Then
            With theSQLCommand
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        If NoSequenciaPercursoEntrega <> 0 Then
            With theSQLCommand
                .Parameters.Add("@NoSequenciaPercursoEntrega", SqlDbType.Int)
                .Parameters("@NoSequenciaPercursoEntrega").Value = NoSequenciaPercursoEntrega
            End With
        End If

        Try
            ' The reader stays open on BDados.Conexao and belongs to the caller, who must close it
            ' before the connection is used for another command.
            Return theSQLCommand.ExecuteReader
        Catch e As SqlException
            ' The SqlException stays available as the inner exception. The new message adds the
            ' command text and parameter values from MergeSqlEParametro. Other exception types
            ' propagate without wrapping.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(theSQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Works like Consultar with three keys and no sequence number; the ByRef keys are only read,
    ''' never assigned.
    ''' </summary>
    Private Function IPercursoMDFeDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Common.DbDataReader Implements IPercursoMDFeDAL._obter

        ' The filter parameters here use the @CdCidade style, while the write commands use
        ' @Cd_Cidade, so the generated SQL for each path must match its own style.
        Dim theSQLSelect As String = PercursoMDFeDALSQL._obterSQLSelect(CdCidade, CdPessoaUsuaria, NoMDFe)
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLSelect, BDados.Conexao)

        If CdCidade <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoMDFe <> 0 Then
            With theSQLCommand
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            Return theSQLCommand.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(theSQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    Private Sub IPercursoMDFeDAL_Incluir(ByRef BDados As BancoDeDados, ByRef PercursoMDFeBO As PercursoMDFeBO) Implements IPercursoMDFeDAL._incluir
        Dim SQLCommand As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With PercursoMDFeBO
            ' A zero key is sent as SQL NULL rather than 0. For example, CdPessoaUsuaria=0 writes
            ' NULL into Cd_PessoaUsuaria, and CdPessoaUsuaria=7 writes 7.
            If .CdCidade <> 0 Then
                SQLCommand.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                SQLCommand.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoMDFe <> 0 Then
                SQLCommand.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                SQLCommand.Parameters("@No_MDFe").Value = Convert.DBNull
            End If

            ' Unlike the keys, the sequence number is tested with IsDBNull instead of against
            ' zero, so a value of 0 is written as 0, not as NULL.
            If Not IsDBNull(.NoSequenciaPercursoEntrega) Then
                SQLCommand.Parameters("@No_SequenciaPercursoEntrega").Value = .NoSequenciaPercursoEntrega
            Else
                SQLCommand.Parameters("@No_SequenciaPercursoEntrega").Value = Convert.DBNull
            End If
        End With

        ' ExecuteNonQuery runs on the caller's connection. Any transaction or commit handling is
        ' left to the caller.
        Try
            SQLCommand.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same value mapping as Incluir, but on the update command; which row changes is
    ''' decided by how the update text uses these same named parameters.
    ''' </summary>
    Private Sub IPercursoMDFeDAL_Alterar(ByRef BDados As BancoDeDados, ByRef PercursoMDFeBO As PercursoMDFeBO) Implements IPercursoMDFeDAL._alterar
        Dim SQLCommand As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With PercursoMDFeBO
            ' Zero keys become NULL here as well. If the update text filters on these keys, a zero
            ' key sends NULL into that filter.
            If .CdCidade <> 0 Then
                SQLCommand.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                SQLCommand.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoMDFe <> 0 Then
                SQLCommand.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                SQLCommand.Parameters("@No_MDFe").Value = Convert.DBNull
            End If

            ' The sequence number is the only column written that is not one of the three keys, so
            ' it carries the actual change.
            If Not IsDBNull(.NoSequenciaPercursoEntrega) Then
                SQLCommand.Parameters("@No_SequenciaPercursoEntrega").Value = .NoSequenciaPercursoEntrega
            Else
                SQLCommand.Parameters("@No_SequenciaPercursoEntrega").Value = Convert.DBNull
            End If
        End With

        Try
            SQLCommand.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three keys, which are bound exactly as passed with no zero-to-NULL mapping,
    ''' so a zero key is sent as 0.
    ''' </summary>
    Private Sub IPercursoMDFeDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) Implements IPercursoMDFeDAL._excluir
        Dim SQLCommand As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdCidade, CdPessoaUsuaria, NoMDFe)

        SQLCommand.Parameters("@Cd_Cidade").Value = CdCidade
        SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        SQLCommand.Parameters("@No_MDFe").Value = NoMDFe

        Try
            SQLCommand.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a first-column value, filtering only on the
    ''' non-zero keys.
    ''' </summary>
    Private Function IPercursoMDFeDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As Boolean Implements IPercursoMDFeDAL._existe
        Dim theSQLSelect As String = PercursoMDFeDALSQL._existeSQLSelect(CdCidade, CdPessoaUsuaria, NoMDFe)
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLSelect, BDados.Conexao)
        Dim result As String

        If CdCidade <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoMDFe <> 0 Then
            With theSQLCommand
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' The scalar result is converted to String. When no row comes back, ExecuteScalar
            ' returns Nothing, which VB string comparison treats as equal to String.Empty, so the
            ' method returns False.
            result = theSQLCommand.ExecuteScalar()
            ' Any first-column value whose text is non-empty makes the method return True.
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(theSQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and returns its value through an implicit conversion to
    ''' Integer.
    ''' </summary>
    Private Function IPercursoMDFeDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPercursoMDFeDAL._consultarIdentificador
        Dim theSQLSelect As String = PercursoMDFeDALSQL._consultarSQLSelectIdentificador()
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLSelect, BDados.Conexao)

        Try
            Return theSQLCommand.ExecuteScalar()
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(theSQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum for the row identified by the non-zero keys, with 0 when the
    ''' query yields DBNull.
    ''' </summary>
    Private Function IPercursoMDFeDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Integer Implements IPercursoMDFeDAL._obterNoCheckSum

        Dim theSQLSelect As String = PercursoMDFeDALSQL._obterNoCheckSumSQLSelect(CdCidade, CdPessoaUsuaria, NoMDFe)
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLSelect, BDados.Conexao)

        If CdCidade <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With theSQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoMDFe <> 0 Then
            With theSQLCommand
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' A DBNull scalar, such as an aggregate over no rows, maps to 0 so callers can compare
            ' against an integer.
            If IsDBNull(theSQLCommand.ExecuteScalar()) Then
                Return 0
            Else
                ' Otherwise the value returned comes from running the scalar query again,
                ' implicitly converted to Integer.
                Return theSQLCommand.ExecuteScalar()
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(theSQLCommand, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Declares all four insert parameters as Int with their source column names. Values are left
    ''' unset so IPercursoMDFeDAL_Incluir can fill them by these exact names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim theSQLInsert As String = PercursoMDFeDALSQL._consultarSQLInsert()
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLInsert, conexao)

        ' The names here must match the lookups in the insert and update methods. Renaming one
        ' breaks the Parameters("...") access with an exception.
        theSQLCommand.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        theSQLCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        theSQLCommand.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        theSQLCommand.Parameters.Add("@No_SequenciaPercursoEntrega", SqlDbType.Int, 10, "No_SequenciaPercursoEntrega")

        Return theSQLCommand

    End Function

    ''' <summary>
    ''' Builds the update command with the same four declarations as the insert factory;
    ''' IPercursoMDFeDAL_Alterar assigns the values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim theSQLUpdate As String = PercursoMDFeDALSQL._consultarSQLUpdate()
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLUpdate, conexao)

        theSQLCommand.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        theSQLCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        theSQLCommand.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        theSQLCommand.Parameters.Add("@No_SequenciaPercursoEntrega", SqlDbType.Int, 10, "No_SequenciaPercursoEntrega")

        Return theSQLCommand

    End Function

    ''' <summary>
    ''' Declares only the three key parameters, because the delete needs no sequence number;
    ''' IPercursoMDFeDAL_Excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As Common.DbCommand

        Dim theSQLDelete As String = PercursoMDFeDALSQL._consultarSQLDelete()
        Dim theSQLCommand As SqlCommand = New SqlCommand(theSQLDelete, conexao)

        theSQLCommand.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        theSQLCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        theSQLCommand.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")

        Return theSQLCommand

    End Function

End Class
