' Reads and writes rows keyed by three integers (Cd_DepositoCCBancaria, Cd_PessoaUsuaria,
' No_Recebimento) in SQL Server, implementing IChequeEmDepositoCCBancariaDAL. All SQL text comes
' from ChequeEmDepositoCCBancariaDALSQL. This class builds SqlCommand objects on the connection
' held by the caller's BancoDeDados, binds values from arguments or from a
' ChequeEmDepositoCCBancariaBO, and runs them. Private helpers declare parameter sets for insert,
' update, delete and per-record checksum; the interface methods fill those parameters and execute.
' A key value of zero is treated as absent throughout, and for the checksum checks a scalar of 0
' means the data is valid.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Validador
Imports System.Data.SqlClient

Public Class ChequeEmDepositoCCBancariaDALSqlServer
    Implements IChequeEmDepositoCCBancariaDAL

    ''' <summary>
    ''' Declares the insert parameters by name only; _incluir assigns every value before running.
    ''' The fourth argument of Parameters.Add is a source-column name, which only matters for
    ''' DataAdapter mapping, so it has no effect when values are set directly. The cast to
    ''' SqlConnection throws InvalidCastException if the connection comes from another provider.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._consultarSQLInsert
        Dim cmm As New SqlCommand(cmmSQL, CType(conexao, SqlConnection))
        cmm.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        Return cmm
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert command, under the same names. The names
    ''' here must match the placeholders in the text returned by _consultarSQLUpdate, because
    ''' _alterar binds each value by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._consultarSQLUpdate
        Dim cmm As New SqlCommand(cmmSQL, CType(conexao, SqlConnection))
        cmm.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        Return cmm
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the delete command and leaves their values for
    ''' _excluir to set. The SQL text is fetched as a function call with no key arguments, so the
    ''' keys reach the server only through these parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Common.DbCommand
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._consultarSQLDelete()
        Dim cmm As New SqlCommand(cmmSQL, CType(conexao, SqlConnection))
        cmm.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        Return cmm
    End Function

    ''' <summary>
    ''' Builds the command that recomputes the checksum of a single record. It is identified by the
    ''' three key parameters that _atualizarCheckSumDeRegistroPAF fills in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmm As New SqlCommand(cmmSQL, CType(conexao, SqlConnection))
        cmm.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return cmm
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum command, which takes no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmm As New SqlCommand(cmmSQL, CType(conexao, SqlConnection))

        Return cmm
    End Function

    ''' <summary>
    ''' Returns an open reader over the matching rows, and the caller must close it. A SqlConnection
    ''' allows only one open reader at a time unless multiple active result sets are enabled. The
    ''' same three values are passed to the SQL builder, so any placeholder in its text must be
    ''' matched by a parameter added below. The parameter names here have no underscore, unlike
    ''' those of the write commands.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdDepositoCCBancaria As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoRecebimento As Integer = 0) As Common.DbDataReader Implements IChequeEmDepositoCCBancariaDAL._consultar
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._consultarSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))
        ' A zero key means "no filter", so the parameter is added only for a nonzero value. For
        ' example, calling with (5, 0, 0) binds only @CdDepositoCCBancaria = 5.
        If CdDepositoCCBancaria <> 0 Then
            With cmm
                .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
                .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmm
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Return cmm.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar, but the three keys are required and the SQL comes
    ''' from _obterSQLSelect. A zero key still skips its parameter, so the generated text and the
    ''' bound parameters must agree for every combination of zero keys.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Common.DbDataReader Implements IChequeEmDepositoCCBancariaDAL._obter
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._obterSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))
        If CdDepositoCCBancaria <> 0 Then
            With cmm
                .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
                .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmm
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Return cmm.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the BO. Each key equal to zero is written as SQL NULL instead of 0, so
    ''' a BO with NoRecebimento = 0 stores NULL in No_Recebimento.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) Implements IChequeEmDepositoCCBancariaDAL._incluir
        Dim cmm As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With ChequeEmDepositoCCBancariaBO
            If .CdDepositoCCBancaria <> 0 Then
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
            Else
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested for DBNull rather than for zero, so a False flag is still
            ' written as a value and not converted to NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If

        End With

        Try
            ' ExecuteNonQuery runs on whatever transaction state the connection already has,
            ' because no transaction is assigned to the command here.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the row using the same value-binding rules as _incluir: a zero key becomes NULL and
    ''' IcSincronizado passes through unless it is DBNull. How the row is matched is decided by the
    ''' SQL text in _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) Implements IChequeEmDepositoCCBancariaDAL._alterar
        Dim cmm As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With ChequeEmDepositoCCBancariaBO
            ' If a key is zero, the parameter is sent as NULL. Whether the update's condition can
            ' match NULL depends on the SQL text.
            If .CdDepositoCCBancaria <> 0 Then
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
            Else
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = Convert.DBNull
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
    ''' Deletes by the three keys. The arguments are ByRef but are only read here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) Implements IChequeEmDepositoCCBancariaDAL._excluir
        Dim cmm As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)

        ' Unlike insert and update, zero is not mapped to DBNull here, so a zero key is sent to
        ' the server as the integer 0.
        cmm.Parameters("@Cd_DepositoCCBancaria").Value = CdDepositoCCBancaria
        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmm.Parameters("@No_Recebimento").Value = NoRecebimento


        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row as a
    ''' string. It uses the same conditional parameter rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Boolean Implements IChequeEmDepositoCCBancariaDAL._existe
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._existeSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))
        Dim existe As String

        If CdDepositoCCBancaria <> 0 Then
            With cmm
                .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
                .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmm
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' If no row matches, ExecuteScalar returns Nothing. In Visual Basic, Nothing compares
            ' equal to String.Empty, so this yields False. A returned value of "X" yields True. A
            ' DBNull result would make the CType to String throw.
            existe = CType(cmm.ExecuteScalar, String)
            If existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar produced by _consultarSQLSelectIdentificador. If the query returns no
    ''' row, CType(Nothing, Integer) gives 0, while a DBNull result throws InvalidCastException and
    ''' reaches the generic Catch.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IChequeEmDepositoCCBancariaDAL._consultarIdentificador
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._consultarSQLSelectIdentificador()
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmm.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one record, filtering on each nonzero key the same way
    ''' _consultar does.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Integer Implements IChequeEmDepositoCCBancariaDAL._obterNoCheckSum
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._obterNoCheckSumSQLSelect(CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))

        If CdDepositoCCBancaria <> 0 Then
            With cmm
                .Parameters.Add("@CdDepositoCCBancaria", SqlDbType.Int)
                .Parameters("@CdDepositoCCBancaria").Value = CdDepositoCCBancaria
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmm
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' A NULL checksum is reported as 0. When the scalar is not DBNull, the query is
            ' executed again to obtain the value that is returned.
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                Return CType(cmm.ExecuteScalar, Integer)
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes and stores the checksum of one record identified by the BO's keys. Keys that are
    ''' zero are sent as NULL, matching _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) Implements IChequeEmDepositoCCBancariaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmm As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ChequeEmDepositoCCBancariaBO
            If .CdDepositoCCBancaria <> 0 Then
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
            Else
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = Convert.DBNull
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
    ''' Recomputes the checksum of the whole table. It takes no input beyond the connection.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IChequeEmDepositoCCBancariaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmm As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other number, for example
    ''' 3, leaves retorno False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IChequeEmDepositoCCBancariaDAL._validarCheckSumDeTabelaPAF
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean = False

        Try
            ' This compares an Object returned by ExecuteScalar with 0, which relies on late-bound
            ' comparison. If the query returns no row, Nothing compares equal to 0, which also
            ' gives True.
            If cmm.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one record's checksum. The three key parameters are declared and filled locally
    ''' rather than through a helper, with each zero key sent as NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) As Boolean Implements IChequeEmDepositoCCBancariaDAL._validarCheckSumDeRegistroPAF
        Dim cmmSQL As String = ChequeEmDepositoCCBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmm As New SqlClient.SqlCommand(cmmSQL, CType(BDados.Conexao, SqlConnection))
        ' retorno starts as False (the default for Boolean), so it stays False unless the scalar
        ' equals 0.
        Dim retorno As Boolean
        cmm.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        With ChequeEmDepositoCCBancariaBO
            If .CdDepositoCCBancaria <> 0 Then
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
            Else
                cmm.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoRecebimento <> 0 Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If

        End With

        Try
            'Se o 'checksumNaNota' é = 0, significa que a nota é válida, portanto deve retornar 'True'
            'Normalmente sempre que retornar algum Counter será porque a Nota possui diferença. 
            If cmm.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
