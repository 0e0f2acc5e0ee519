' Runs the SQL Server side of tank persistence. Each method takes SQL text from TanqueDALSQL,
' wraps it in a SqlCommand on the connection held by BancoDeDados, binds parameters and runs it as
' a reader, a scalar or a non-query. Queries bind a key only when it is not 0 (or, for the active
' flag, not -1), and TanqueDALSQL receives the same arguments, so the text and the parameters come
' from one set of inputs. Insert, update, delete and the per-row checksum update get pre-declared
' commands from private builder methods and then fill the values by parameter name, so the names
' must match between each builder and its caller. SQL errors are rethrown as ExecuteSqlException,
' and the methods that return readers leave them open for the caller.
Imports BriviLio.Valor.Comum

''' <summary>
''' Every interface member is implemented by a Private method, so callers reach these methods only
''' through an ITanqueDAL reference.
''' </summary>
Public Class TanqueDALSqlServer
    Implements ITanqueDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional NoTanque As Byte = 0, Optional CdProduto As Integer = 0, Optional IcAtivo As Integer = -1) As Common.DbDataReader Implements ITanqueDAL._consultar
        Dim sSQL As String
        sSQL = TanqueDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoTanque, CdProduto, IcAtivo)
        ' The command uses the connection held by BancoDeDados and neither opens nor closes it, so
        ' the connection must already be open when ExecuteReader runs.
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoTanque <> 0) Then
            With cmd
                ' NoTanque is a Byte, with a range of 0 to 255, but it is bound as Int. Tank
                ' number 0 cannot be used as a filter because 0 means no filter here.
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        If (CdProduto <> 0) Then
            With cmd
                .Parameters.Add("@CdProduto", Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' IcAtivo uses -1 as its no-filter marker instead of 0, so both 0 and 1 can be searched
        ' for.
        If (IcAtivo <> -1) Then
            With cmd
                .Parameters.Add("@IcAtivo", Data.SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If

        Try
            Dim reader As System.Data.SqlClient.SqlDataReader
            ' The reader is returned still open. The caller owns it and must close it before that
            ' connection can run another command.
            reader = cmd.ExecuteReader()
            Return reader
        Catch ex As System.Data.SqlClient.SqlException
            ' Wraps the SQL error in ExecuteSqlException, with a message built from the command
            ' and the exception. The original exception is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single tank by the pair of user code and tank number, binding each key only when it
    ''' is non-zero, as _consultar does. The ByRef arguments are read and never reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As Common.DbDataReader Implements ITanqueDAL._obter
        Dim sSQL As String
        sSQL = TanqueDALSQL._obterSQLSelect(CdPessoaUsuaria, NoTanque)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoTanque <> 0) Then
            With cmd
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Dim reader As System.Data.SqlClient.SqlDataReader
            reader = cmd.ExecuteReader()
            Return reader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fills the insert command from the business object and executes it. Fields tested with =
    ''' Nothing are sent as DBNull when they hold their type's default, such as 0. Fields tested
    ''' with IsDBNull pass 0 or False through unchanged and become DBNull only when the field itself
    ''' holds DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO) Implements ITanqueDAL._incluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With cmd
            With TanqueBO
                ' Example: CdPessoaUsuaria = 0 equals Nothing, so @Cd_PessoaUsuaria is sent as
                ' DBNull rather than 0.
                If Not .CdPessoaUsuaria = Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    cmd.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
                End If
                If Not .CdSisTubulacao = Nothing Then
                    cmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
                Else
                    cmd.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
                End If
                ' A flag or quantity that holds 0 is not DBNull, so it is stored as 0 rather than
                ' as NULL.
                If Not IsDBNull(.IcAtivo) Then
                    cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
                Else
                    cmd.Parameters("@Ic_Ativo").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cmd.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
                End If
                ' A tank number of 0 equals Nothing and is sent as DBNull, so this path cannot
                ' store 0 as a tank number.
                If Not .NoTanque = Nothing Then
                    cmd.Parameters("@No_Tanque").Value = .NoTanque
                Else
                    cmd.Parameters("@No_Tanque").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtCapacidade) Then
                    cmd.Parameters("@Qt_Capacidade").Value = .QtCapacidade
                Else
                    cmd.Parameters("@Qt_Capacidade").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtEstoque) Then
                    cmd.Parameters("@Qt_Estoque").Value = .QtEstoque
                Else
                    cmd.Parameters("@Qt_Estoque").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.TpMedidaTanque) Then
                    cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
                Else
                    cmd.Parameters("@Tp_MedidaTanque").Value = System.Convert.DBNull
                End If
            End With
            ' This call sits inside the outer With cmd block after the inner With ends, so
            ' .ExecuteNonQuery applies to the command and not to the business object.
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, but on the update command. All ten
    ''' column parameters, the key pair included, are assigned on every call.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO) Implements ITanqueDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With cmd
            With TanqueBO
                If Not .CdPessoaUsuaria = Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    cmd.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
                End If
                If Not .CdSisTubulacao = Nothing Then
                    cmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
                Else
                    cmd.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.IcAtivo) Then
                    cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
                Else
                    cmd.Parameters("@Ic_Ativo").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cmd.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
                End If
                If Not .NoTanque = Nothing Then
                    cmd.Parameters("@No_Tanque").Value = .NoTanque
                Else
                    cmd.Parameters("@No_Tanque").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtCapacidade) Then
                    cmd.Parameters("@Qt_Capacidade").Value = .QtCapacidade
                Else
                    cmd.Parameters("@Qt_Capacidade").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtEstoque) Then
                    cmd.Parameters("@Qt_Estoque").Value = .QtEstoque
                Else
                    cmd.Parameters("@Qt_Estoque").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.TpMedidaTanque) Then
                    cmd.Parameters("@Tp_MedidaTanque").Value = .TpMedidaTanque
                Else
                    cmd.Parameters("@Tp_MedidaTanque").Value = System.Convert.DBNull
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Binds the key pair directly, without mapping zero or Nothing to DBNull, so a 0 key is sent
    ''' to the delete as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) Implements ITanqueDAL._excluir
        Dim cmd As System.Data.Common.DbCommand
        ' The builder only declares the two parameters. Their values are assigned below, after it
        ' returns.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoTanque)
        With cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Tanque").Value = NoTanque
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty value. The key binding works as in
    ''' _obter, so a zero key leaves its parameter off the command.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As Boolean Implements ITanqueDAL._existe
        Dim sSQL As String
        sSQL = TanqueDALSQL._existeSQLSelect(CdPessoaUsuaria, NoTanque)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Dim Identificador As String
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoTanque <> 0) Then
            With cmd
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            ' The Object result is assigned to a String. When no row comes back, ExecuteScalar
            ' returns Nothing, and VB compares Nothing as equal to String.Empty, so the method
            ' returns False.
            Identificador = cmd.ExecuteScalar()
            If Identificador <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and returns its first column converted to Integer. The
    ''' query text decides which identifier that is.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITanqueDAL._consultarIdentificador
        Dim Identificador As Integer
        Dim cmd As System.Data.Common.DbCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._consultarSQLSelectIdentificador()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Try
            ' The Object result is converted implicitly to Integer on assignment, and a failed
            ' conversion is rethrown by the general Catch.
            Identificador = cmd.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return Identificador
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for the given key pair, or 0 when the query yields
    ''' DBNull. Zero keys are left unbound, as in the other queries.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As Integer Implements ITanqueDAL._obterNoCheckSum
        Dim sSQL As String
        sSQL = TanqueDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoTanque)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoTanque <> 0) Then
            With cmd
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        Try
            ' The scalar query runs twice: once to test for DBNull, returning 0 in that case, and
            ' once more to read the value, which is converted to Integer on return.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar()
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Assigns only the key pair of the given tank to the command from
    ''' _obterComandoCheckSumDeRegistroPAF and executes it. A key equal to Nothing is sent as
    ''' DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO) Implements ITanqueDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cmd
            With TanqueBO
                If Not .CdPessoaUsuaria = Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If Not .NoTanque = Nothing Then
                    cmd.Parameters("@No_Tanque").Value = .NoTanque
                Else
                    cmd.Parameters("@No_Tanque").Value = System.Convert.DBNull
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update. The command has no parameters, so nothing is bound
    ''' before execution.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITanqueDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With cmd
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the parameterless scalar query yields 0. For example, a result of 3
    ''' leaves IcValido False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITanqueDAL._validarCheckSumDeTabelaPAF
        Dim sSQL As String
        sSQL = TanqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Dim IcValido As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                IcValido = True
            End If
            Return IcValido
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks the checksum of one tank row. Here the keys are tested against Nothing rather than 0,
    ''' the tank number is bound as BigInt, and a key that is not bound is simply absent from the
    ''' command.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO) As Boolean Implements ITanqueDAL._validarCheckSumDeRegistroPAF
        Dim sSQL As String
        sSQL = TanqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Dim IcValido As Boolean
        With TanqueBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If Not .NoTanque = Nothing Then
                cmd.Parameters.Add("@No_Tanque", Data.SqlDbType.BigInt)
                cmd.Parameters("@No_Tanque").Value = .NoTanque
            End If
        End With
        Try
            ' IcValido starts as False, the Boolean default, so any result other than 0 makes the
            ' method return False.
            If cmd.ExecuteScalar = 0 Then
                IcValido = True
            End If
            Return IcValido
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts a gauge-stick reading in centimetres into the volume the query returns for that
    ''' tank. A reading of 0 is still bound, as 0, unlike zero keys.
    ''' </summary>
    Private Function _obterMedidaRegua(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoTanque As Integer, QtCentimetro As Decimal) As Decimal Implements ITanqueDAL._obterMedidaRegua
        Dim sSQL As String
        Dim Metro As Decimal
        sSQL = TanqueDALSQL._obterMedidaReguaSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoTanque <> 0) Then
            With cmd
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        ' Both branches add @QtCentimetro as Decimal with the same value; only the form of the
        ' call differs.
        If (QtCentimetro <> 0) Then
            With cmd
                .Parameters.Add("@QtCentimetro", Data.SqlDbType.Decimal)
                .Parameters("@QtCentimetro").Value = QtCentimetro
            End With
        Else
            cmd.Parameters.Add("@QtCentimetro", Data.SqlDbType.Decimal).Value = QtCentimetro
        End If

        Try
            ' The scalar result is converted implicitly to Decimal. A DBNull result cannot be
            ' converted, so it throws, and the general Catch rethrows that exception.
            Metro = cmd.ExecuteScalar()
            Return Metro
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the tanks that the query links to one piping system for one
    ''' user, and the caller must close it. The SQL text is built without arguments, so it stays the
    ''' same whether or not the zero-skipping binding below adds each parameter.
    ''' </summary>
    Private Function _tanquesLigadosAoSistemaDeTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSisTubulacao As Integer) As Common.DbDataReader Implements ITanqueDAL._tanquesLigadosAoSistemaDeTubulacao
        Dim sSQL As String
        sSQL = TanqueDALSQL._tanquesLigadosAoSistemaDeTubulacaoSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdSisTubulacao <> 0) Then
            With cmd
                .Parameters.Add("@CdSisTubulacao", Data.SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        Try
            Dim reader As System.Data.SqlClient.SqlDataReader
            reader = cmd.ExecuteReader()
            Return reader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares all ten insert parameters with a type, a size and a source column name, but no
    ''' value. _incluir then assigns each value by the same name. Qt_Estoque is declared as Float,
    ''' while Qt_Capacidade is Decimal.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._consultarSQLInsert()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", Data.SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_SisTubulacao", Data.SqlDbType.Int, 10, "Cd_SisTubulacao")
        cmd.Parameters.Add("@Ic_Ativo", Data.SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ChecksumPAF", Data.SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_Tanque", Data.SqlDbType.Int, 10, "No_Tanque")
        cmd.Parameters.Add("@Qt_Capacidade", Data.SqlDbType.Decimal, 15, "Qt_Capacidade")
        cmd.Parameters.Add("@Qt_Estoque", Data.SqlDbType.Float, 15, "Qt_Estoque")
        cmd.Parameters.Add("@Tp_MedidaTanque", Data.SqlDbType.Int, 10, "Tp_MedidaTanque")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert builder, against the update text. These names
    ''' must stay in step with the ones _alterar assigns.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._consultarSQLUpdate()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", Data.SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_SisTubulacao", Data.SqlDbType.Int, 10, "Cd_SisTubulacao")
        cmd.Parameters.Add("@Ic_Ativo", Data.SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ChecksumPAF", Data.SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_Tanque", Data.SqlDbType.Int, 10, "No_Tanque")
        cmd.Parameters.Add("@Qt_Capacidade", Data.SqlDbType.Decimal, 15, "Qt_Capacidade")
        cmd.Parameters.Add("@Qt_Estoque", Data.SqlDbType.Float, 15, "Qt_Estoque")
        cmd.Parameters.Add("@Tp_MedidaTanque", Data.SqlDbType.Int, 10, "Tp_MedidaTanque")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters of the delete command. _excluir sets their values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As System.Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._consultarSQLDelete()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Tanque", Data.SqlDbType.Int, 10, "No_Tanque")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the key pair for the per-row checksum update, without values.
    ''' _atualizarCheckSumDeRegistroPAF fills them and sends DBNull for a key equal to Nothing.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Tanque", Data.SqlDbType.Int, 10, "No_Tanque")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-level checksum command with no parameters. It is typed as DbCommand but
    ''' created as a SqlCommand on the given connection.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand
        Dim sSQL As String
        sSQL = TanqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        cmd = New System.Data.SqlClient.SqlCommand(sSQL, conexao)
        Return cmd
    End Function

End Class
