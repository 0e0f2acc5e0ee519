' Reads and writes transfer-packaging item rows in SQL Server. The rows are identified by the pair
' CdPessoaUsuaria and NoTransferencia, and the class works through the open connection held by
' BancoDeDados.Conexao. Each operation takes its SQL text from ItemTransfEmbalagemDALSQL, builds a
' SqlCommand on that connection, binds parameters and executes it. A key or code of zero means
' "not given": the query methods then add no parameter for it, and the write methods send DB NULL.
' Every SqlException is rethrown as ExecuteSqlException, whose message merges the command and its
' parameters with the original error. The checksum members recompute or check stored checksums for
' one record or for the whole table through separate commands.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common
Public Class ItemTransfEmbalagemDALSqlServer
    Implements IItemTransfEmbalagemDAL


#Region "Consultar"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoTransferencia As Integer = 0) As DbDataReader Implements IItemTransfEmbalagemDAL._consultar
        Dim SQL As String = ItemTransfEmbalagemDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoTransferencia)
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoTransferencia <> 0 Then
            With SQLCmd
                .Parameters.Add("@NoTransferencia", SqlDbType.Int)
                .Parameters("@NoTransferencia").Value = NoTransferencia
            End With
        End If

        Try
            ' The reader is returned still open on the shared connection. The caller owns it and
            ' must close it before that connection can run another command.
            Return SQLCmd.ExecuteReader()
        Catch ex As SqlException
            ' Wraps the provider error so the message carries the SQL text and parameter values,
            ' and keeps the original as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Follows the same filter-by-nonzero-key pattern as _consultar, but takes its SQL from
    ''' _obterSQLSelect. The ByRef keys are only read here and are never reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoTransferencia As Int32) As DbDataReader Implements IItemTransfEmbalagemDAL._obter
        Dim SQL As String = ItemTransfEmbalagemDALSQL._obterSQLSelect(CdPessoaUsuaria, NoTransferencia)
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoTransferencia <> 0 Then
            With SQLCmd
                .Parameters.Add("@NoTransferencia", SqlDbType.Int)
                .Parameters("@NoTransferencia").Value = NoTransferencia
            End With
        End If

        Try
            Return SQLCmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Gets a fresh insert command with all nine parameters declared, copies the business object's
    ''' fields into them and runs it once. Integer codes of zero are stored as NULL, so a zero can
    ''' never be written as a real code value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) Implements IItemTransfEmbalagemDAL._incluir

        Dim cmdIncluir As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With cmdIncluir

            With ItemTransfEmbalagemBO

                ' For example, CdKardexBaixa = 0 writes NULL into that column, while CdKardexBaixa
                ' = 42 writes 42.
                If .CdKardexBaixa <> 0 Then
                    cmdIncluir.Parameters("@Cd_KardexBaixa").Value = .CdKardexBaixa
                Else
                    cmdIncluir.Parameters("@Cd_KardexBaixa").Value = Convert.DBNull
                End If
                If .CdKardexEntrada <> 0 Then
                    cmdIncluir.Parameters("@Cd_KardexEntrada").Value = .CdKardexEntrada
                Else
                    cmdIncluir.Parameters("@Cd_KardexEntrada").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> 0 Then
                    cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdProdutoBaixa <> 0 Then
                    cmdIncluir.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
                Else
                    cmdIncluir.Parameters("@Cd_ProdutoBaixa").Value = Convert.DBNull
                End If
                If .CdProdutoEntrada <> 0 Then
                    cmdIncluir.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
                Else
                    cmdIncluir.Parameters("@Cd_ProdutoEntrada").Value = Convert.DBNull
                End If
                ' The flag and the two quantities are not tested against zero. They fall back to
                ' NULL only when the property itself holds DBNull, so a quantity of 0 is stored as
                ' 0.
                If Not IsDBNull(.IcSincronizado) Then
                    cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .NoTransferencia <> 0 Then
                    cmdIncluir.Parameters("@No_Transferencia").Value = .NoTransferencia
                Else
                    cmdIncluir.Parameters("@No_Transferencia").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtUnidadeBaixa) Then
                    cmdIncluir.Parameters("@Qt_UnidadeBaixa").Value = .QtUnidadeBaixa
                Else
                    cmdIncluir.Parameters("@Qt_UnidadeBaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtUnidadeEntrada) Then
                    cmdIncluir.Parameters("@Qt_UnidadeEntrada").Value = .QtUnidadeEntrada
                Else
                    cmdIncluir.Parameters("@Qt_UnidadeEntrada").Value = Convert.DBNull
                End If


            End With

            Try
                ' The affected-row count is discarded, so an insert that writes nothing still
                ' returns normally.
                cmdIncluir.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With

    End Sub

#End Region

#Region "Alterar"

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) Implements IItemTransfEmbalagemDAL._alterar

        Dim cmdAtualizar As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With cmdAtualizar

            With ItemTransfEmbalagemBO

                ' On update, a zero code sets the column to NULL instead of leaving its current
                ' value in place.
                If .CdKardexBaixa <> 0 Then
                    cmdAtualizar.Parameters("@Cd_KardexBaixa").Value = .CdKardexBaixa
                Else
                    cmdAtualizar.Parameters("@Cd_KardexBaixa").Value = Convert.DBNull
                End If
                If .CdKardexEntrada <> 0 Then
                    cmdAtualizar.Parameters("@Cd_KardexEntrada").Value = .CdKardexEntrada
                Else
                    cmdAtualizar.Parameters("@Cd_KardexEntrada").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> 0 Then
                    cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdProdutoBaixa <> 0 Then
                    cmdAtualizar.Parameters("@Cd_ProdutoBaixa").Value = .CdProdutoBaixa
                Else
                    cmdAtualizar.Parameters("@Cd_ProdutoBaixa").Value = Convert.DBNull
                End If
                If .CdProdutoEntrada <> 0 Then
                    cmdAtualizar.Parameters("@Cd_ProdutoEntrada").Value = .CdProdutoEntrada
                Else
                    cmdAtualizar.Parameters("@Cd_ProdutoEntrada").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    cmdAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .NoTransferencia <> 0 Then
                    cmdAtualizar.Parameters("@No_Transferencia").Value = .NoTransferencia
                Else
                    cmdAtualizar.Parameters("@No_Transferencia").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtUnidadeBaixa) Then
                    cmdAtualizar.Parameters("@Qt_UnidadeBaixa").Value = .QtUnidadeBaixa
                Else
                    cmdAtualizar.Parameters("@Qt_UnidadeBaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtUnidadeEntrada) Then
                    cmdAtualizar.Parameters("@Qt_UnidadeEntrada").Value = .QtUnidadeEntrada
                Else
                    cmdAtualizar.Parameters("@Qt_UnidadeEntrada").Value = Convert.DBNull
                End If


            End With

            Try
                ' As in _incluir, the row count is ignored, so updating a row that matches nothing
                ' raises no error.
                cmdAtualizar.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes by the two keys. Unlike the writes, the keys are assigned without a zero check, so a
    ''' zero key is sent as the value 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoTransferencia As Int32) Implements IItemTransfEmbalagemDAL._excluir

        Dim cmdDeletar As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoTransferencia)
        With cmdDeletar
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Transferencia").Value = NoTransferencia
            Try
                cmdDeletar.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdDeletar, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Runs the existence query with the same conditional parameters as _consultar. The scalar
    ''' result is converted to String before it is tested.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoTransferencia As Int32) As Boolean Implements IItemTransfEmbalagemDAL._existe
        Dim SQL As String = ItemTransfEmbalagemDALSQL._existeSQLSelect(CdPessoaUsuaria, NoTransferencia)
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoTransferencia <> 0 Then
            With SQLCmd
                .Parameters.Add("@NoTransferencia", SqlDbType.Int)
                .Parameters("@NoTransferencia").Value = NoTransferencia
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar yields Nothing, and VB string comparison
            ' treats Nothing as equal to String.Empty, so the method returns False. A first column
            ' such as "1" returns True.
            Dim Retorno As String = SQLCmd.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
#End Region

#Region "ObterNossoIdentificador"

    ''' <summary>
    ''' Returns the scalar as an Integer through implicit VB conversion. A query that returns no row
    ''' gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemTransfEmbalagemDAL._consultarIdentificador
        Dim SQL As String = ItemTransfEmbalagemDALSQL._consultarSQLSelectIdentificador()
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Try
            Return SQLCmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Reads the stored checksum of one record, binding a key only when it is nonzero, as
    ''' _consultar does.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoTransferencia As Int32) As Integer Implements IItemTransfEmbalagemDAL._obterNoCheckSum
        Dim SQL As String = ItemTransfEmbalagemDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoTransferencia)
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With SQLCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoTransferencia <> 0 Then
            With SQLCmd
                .Parameters.Add("@NoTransferencia", SqlDbType.Int)
                .Parameters("@NoTransferencia").Value = NoTransferencia
            End With
        End If

        Try
            ' The query runs once to test for DBNull. If the result is not null, it runs a second
            ' time to supply the returned value, so a NULL checksum becomes 0.
            If IsDBNull(SQLCmd.ExecuteScalar) Then
                Return 0
            Else
                Return SQLCmd.ExecuteScalar
            End If
        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of the record named by the business object's two keys. A zero key is
    ''' sent as NULL, which follows the same mapping as _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) Implements IItemTransfEmbalagemDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdObterCheckSumDeRegistroPAF As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cmdObterCheckSumDeRegistroPAF

            With ItemTransfEmbalagemBO

                If .CdPessoaUsuaria <> 0 Then
                    cmdObterCheckSumDeRegistroPAF.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdObterCheckSumDeRegistroPAF.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .NoTransferencia <> 0 Then
                    cmdObterCheckSumDeRegistroPAF.Parameters("@No_Transferencia").Value = .NoTransferencia
                Else
                    cmdObterCheckSumDeRegistroPAF.Parameters("@No_Transferencia").Value = Convert.DBNull
                End If


            End With

            Try
                cmdObterCheckSumDeRegistroPAF.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdObterCheckSumDeRegistroPAF, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Refreshes the table-wide checksum with a parameterless command. The command is built anew on
    ''' each call.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemTransfEmbalagemDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdObterComandoAtualizarCheckSumDeTabelaPAF As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With cmdObterComandoAtualizarCheckSumDeTabelaPAF

                Try
                cmdObterComandoAtualizarCheckSumDeTabelaPAF.ExecuteNonQuery()
                Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdObterComandoAtualizarCheckSumDeTabelaPAF, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try

        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, a result of 3
    ''' leaves Retorno at its initial False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemTransfEmbalagemDAL._validarCheckSumDeTabelaPAF
        Dim SQL = ItemTransfEmbalagemDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Retorno As Boolean = False
        Try
            If SQLCmd.ExecuteScalar = 0 Then
                Retorno = True
            End If

            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum. It declares both key parameters itself, then fills them with
    ''' the zero-to-NULL rule used by the other record-level methods.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) As Boolean Implements IItemTransfEmbalagemDAL._validarCheckSumDeRegistroPAF
        Dim SQL = ItemTransfEmbalagemDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim SQLCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        SQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLCmd.Parameters.Add("@No_Transferencia", SqlDbType.Int, 10, "No_Transferencia")
        Dim Retorno As Boolean
        With ItemTransfEmbalagemBO

            If .CdPessoaUsuaria <> 0 Then
                SQLCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                SQLCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoTransferencia <> 0 Then
                SQLCmd.Parameters("@No_Transferencia").Value = .NoTransferencia
            Else
                SQLCmd.Parameters("@No_Transferencia").Value = Convert.DBNull
            End If


        End With
        Try

            ' Retorno is a Boolean that defaults to False, so any nonzero scalar returns False,
            ' and only 0 returns True.
            If SQLCmd.ExecuteScalar = 0 Then
                Retorno = True
            End If

            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ItemTransfEmbalagemDALSQL._consultarSQLInsert()
        Dim SQLCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        SQLCmd.Parameters.Add("@Cd_KardexBaixa", SqlDbType.Int, 10, "Cd_KardexBaixa")
        SQLCmd.Parameters.Add("@Cd_KardexEntrada", SqlDbType.Int, 10, "Cd_KardexEntrada")
        SQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLCmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
        SQLCmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
        ' The size arguments do not limit Int, Bit or Float values, because SqlClient sizes those
        ' fixed-length types itself.
        SQLCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        SQLCmd.Parameters.Add("@No_Transferencia", SqlDbType.Int, 10, "No_Transferencia")
        SQLCmd.Parameters.Add("@Qt_UnidadeBaixa", SqlDbType.Float, 15, "Qt_UnidadeBaixa")
        SQLCmd.Parameters.Add("@Qt_UnidadeEntrada", SqlDbType.Float, 15, "Qt_UnidadeEntrada")


        Return SQLCmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same nine parameters as the insert. _alterar fills all
    ''' nine, so adding a column here also requires a matching assignment there.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ItemTransfEmbalagemDALSQL._consultarSQLUpdate()
        Dim SQLCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        SQLCmd.Parameters.Add("@Cd_KardexBaixa", SqlDbType.Int, 10, "Cd_KardexBaixa")
        SQLCmd.Parameters.Add("@Cd_KardexEntrada", SqlDbType.Int, 10, "Cd_KardexEntrada")
        SQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLCmd.Parameters.Add("@Cd_ProdutoBaixa", SqlDbType.Int, 10, "Cd_ProdutoBaixa")
        SQLCmd.Parameters.Add("@Cd_ProdutoEntrada", SqlDbType.Int, 10, "Cd_ProdutoEntrada")
        SQLCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        SQLCmd.Parameters.Add("@No_Transferencia", SqlDbType.Int, 10, "No_Transferencia")
        SQLCmd.Parameters.Add("@Qt_UnidadeBaixa", SqlDbType.Float, 15, "Qt_UnidadeBaixa")
        SQLCmd.Parameters.Add("@Qt_UnidadeEntrada", SqlDbType.Float, 15, "Qt_UnidadeEntrada")


        Return SQLCmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters needed by the delete text. _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NoTransferencia As Int32) As DbCommand

        Dim SQL As String = ItemTransfEmbalagemDALSQL._consultarSQLDelete()
        Dim SQLCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        SQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLCmd.Parameters.Add("@No_Transferencia", SqlDbType.Int, 10, "No_Transferencia")


        Return SQLCmd
    End Function
    ''' <summary>
    ''' Builds the per-record checksum update command with the two key parameters.
    ''' _atualizarCheckSumDeRegistroPAF fills them before execution.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ItemTransfEmbalagemDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim SQLCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

            SQLCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            SQLCmd.Parameters.Add("@No_Transferencia", SqlDbType.Int, 10, "No_Transferencia")


        Return SQLCmd
    End Function
    ''' <summary>
    ''' Builds the table checksum command with no parameters, because the SQL text covers the whole
    ''' table.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ItemTransfEmbalagemDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim SQLCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))


        Return SQLCmd
    End Function
End Class
