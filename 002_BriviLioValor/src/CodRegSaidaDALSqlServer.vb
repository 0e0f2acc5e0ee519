''' <summary>
''' Reads and writes rows keyed by CdCfop, CdPessoaUsuaria, TpProduto and TpRecebimento on SQL
''' Server, using the connection held by a BancoDeDados instance and implementing ICodRegSaidaDAL.
''' SQL text comes from CodRegSaidaDALSQL. The read paths build a SqlCommand and attach only the
''' filter parameters that are non-blank or non-zero. The write paths take a command with every
''' parameter already declared from a private factory method, then fill values from a CodRegSaidaBO,
''' mapping empty or zero to DBNull. Besides query, fetch, insert, update, delete and existence
''' checks, it updates and validates per-row and per-table PAF checksums. No state is kept between
''' calls, and each SqlException is rethrown as ExecuteSqlException carrying the command text and
''' parameter values.
''' </summary>
Public Class CodRegSaidaDALSqlServer
    Implements ICodRegSaidaDAL
    ''' <summary>
    ''' Returns a reader over the rows matching whichever of the four filters are set; the defaults,
    ''' an empty string and zero, mean no filter. The same values go to CodRegSaidaDALSQL, so the
    ''' SQL and the parameter list are built from one set of conditions. Each @-name the generated
    ''' SQL uses must get a parameter below, or SQL Server rejects the command. The caller owns the
    ''' returned reader and must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,  _
                                Optional ByVal CdCfop As String = "",  _
                                Optional ByVal CdPessoaUsuaria As Integer = 0,  _
                                Optional ByVal TpProduto As Byte = 0,  _
                                Optional ByVal TpRecebimento As Byte = 0) As System.Data.Common.DbDataReader Implements ICodRegSaidaDAL._consultar
        Dim sqlString As String = CodRegSaidaDALSQL._consultarSQLSelect(CdCfop,  _
                                                                        CdPessoaUsuaria, _
                                                                        TpProduto, _
                                                                        TpRecebimento)

        ' DirectCast requires BDados.Conexao to be a SqlConnection; any other DbConnection makes
        ' the cast throw InvalidCastException.
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))

        ' Trim is called on CdCfop, so it must not be Nothing. A value of only spaces counts as
        ' blank and adds no @CdCfop parameter. When a parameter is added, the untrimmed value is
        ' sent: " 01" is not blank and is sent as " 01".
        If (CdCfop.Trim() <> "") Then
            With sqlCmd
                .Parameters.Add("@CdCfop", System.Data.SqlDbType.VarChar)
                .Parameters.Item("@CdCfop").Value = CdCfop
            End With
        End If
        ' Zero is the no-filter marker, so a real key of 0 cannot be searched for through this
        ' method.
        If (CdPessoaUsuaria <> 0) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' TpProduto is a Byte, from 0 to 255, but is sent as SqlDbType.Int, so SQL Server compares
        ' the widened value.
        If (TpProduto <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpProduto", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpProduto").Value = TpProduto
            End With
        End If
        If (TpRecebimento <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpRecebimento", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpRecebimento").Value = TpRecebimento
            End With
        End If
        ' ExecuteReader needs an open connection. The returned reader keeps that connection busy
        ' until the caller closes it, unless the connection allows multiple active result sets.
        Try

            'Executar comando SQL
            Dim leitor As System.Data.SqlClient.SqlDataReader = sqlCmd.ExecuteReader
            Return leitor

        Catch ex As System.Data.SqlClient.SqlException
            ' SQL errors become an ExecuteSqlException whose message merges the command text with
            ' its parameter values, and the original is kept as the inner exception. Any other
            ' exception goes up unwrapped.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Fetches by key with the SQL from _obterSQLSelect, using the same filter and parameter scheme
    ''' as _consultar. The ByRef arguments are only read, never reassigned. A zero or blank key part
    ''' adds no parameter, so what a partial key matches depends on the SQL the builder produces for
    ''' it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As System.Data.Common.DbDataReader Implements ICodRegSaidaDAL._obter
        Dim sqlString As String = CodRegSaidaDALSQL._obterSQLSelect(CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))

        If (CdCfop.Trim() <> "") Then
            With sqlCmd
                .Parameters.Add("@CdCfop", System.Data.SqlDbType.VarChar)
                .Parameters.Item("@CdCfop").Value = CdCfop
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (TpProduto <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpProduto", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpProduto").Value = TpProduto
            End With
        End If
        If (TpRecebimento <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpRecebimento", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpRecebimento").Value = TpRecebimento
            End With
        End If
        Try


            'Executar comando SQL
            Dim leitor As System.Data.SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            Return leitor

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from CodRegSaidaBO. The command from _consultarComandoIncluir has all nine
    ''' parameters declared without values, so each must get a value here, and a new column needs a
    ''' new assignment block.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO) Implements ICodRegSaidaDAL._incluir
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With cmd
            With CodRegSaidaBO

                ' VB compares Nothing as equal to String.Empty, so both Nothing and "" store NULL
                ' for Cd_Cfop; a value made of spaces is sent unchanged.
                If (.CdCfop <> String.Empty) Then
                    cmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    cmd.Parameters("@Cd_Cfop").Value = System.Convert.DBNull
                End If
                ' This field is tested against DBNull rather than zero or Nothing, so only a
                ' DBNull.Value on the business object maps to NULL.
                If (Not IsDBNull(.CdCodIntegrado)) Then
                    cmd.Parameters("@Cd_CodIntegrado").Value = .CdCodIntegrado
                Else
                    cmd.Parameters("@Cd_CodIntegrado").Value = System.Convert.DBNull
                End If
                If (.CdContabil IsNot Nothing) Then
                    cmd.Parameters("@Cd_Contabil").Value = .CdContabil
                Else
                    cmd.Parameters("@Cd_Contabil").Value = System.Convert.DBNull
                End If
                ' Zero in the numeric key fields is stored as NULL, matching the zero-means-unset
                ' rule of the read methods. For example, TpProduto = 0 sends NULL and TpProduto =
                ' 3 sends 3.
                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If (Not IsDBNull(.IcSincronizado)) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                If (.NmDescProduto IsNot Nothing) Then
                    cmd.Parameters("@Nm_DescProduto").Value = .NmDescProduto
                Else
                    cmd.Parameters("@Nm_DescProduto").Value = System.Convert.DBNull
                End If
                If (.NmDescRecebimento IsNot Nothing) Then
                    cmd.Parameters("@Nm_DescRecebimento").Value = .NmDescRecebimento
                Else
                    cmd.Parameters("@Nm_DescRecebimento").Value = System.Convert.DBNull
                End If
                If (.TpProduto <> 0) Then
                    cmd.Parameters("@Tp_Produto").Value = .TpProduto
                Else
                    cmd.Parameters("@Tp_Produto").Value = System.Convert.DBNull
                End If
                If (.TpRecebimento <> 0) Then
                    cmd.Parameters("@Tp_Recebimento").Value = .TpRecebimento
                Else
                    cmd.Parameters("@Tp_Recebimento").Value = System.Convert.DBNull
                End If
            End With
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that changes
            ' nothing is not reported as a failure.
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Updates from CodRegSaidaBO with the same null rules as _incluir, so a zero or empty field is
    ''' sent as NULL rather than skipped. The key columns come from the same object, so the row that
    ''' is hit depends on how the SQL from _consultarSQLUpdate uses them.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO) Implements ICodRegSaidaDAL._alterar
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With cmd
            With CodRegSaidaBO
                
                If (.CdCfop <> String.Empty) Then
                    cmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    cmd.Parameters("@Cd_Cfop").Value = System.Convert.DBNull
                End If
                If (Not IsDBNull(.CdCodIntegrado)) Then
                    cmd.Parameters("@Cd_CodIntegrado").Value = .CdCodIntegrado
                Else
                    cmd.Parameters("@Cd_CodIntegrado").Value = System.Convert.DBNull
                End If
                If (.CdContabil IsNot Nothing) Then
                    cmd.Parameters("@Cd_Contabil").Value = .CdContabil
                Else
                    cmd.Parameters("@Cd_Contabil").Value = System.Convert.DBNull
                End If
                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If (Not IsDBNull(.IcSincronizado)) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                If (.NmDescProduto IsNot Nothing) Then
                    cmd.Parameters("@Nm_DescProduto").Value = .NmDescProduto
                Else
                    cmd.Parameters("@Nm_DescProduto").Value = System.Convert.DBNull
                End If
                If (.NmDescRecebimento IsNot Nothing) Then
                    cmd.Parameters("@Nm_DescRecebimento").Value = .NmDescRecebimento
                Else
                    cmd.Parameters("@Nm_DescRecebimento").Value = System.Convert.DBNull
                End If
                If (.TpProduto <> 0) Then
                    cmd.Parameters("@Tp_Produto").Value = .TpProduto
                Else
                    cmd.Parameters("@Tp_Produto").Value = System.Convert.DBNull
                End If
                If (.TpRecebimento <> 0) Then
                    cmd.Parameters("@Tp_Recebimento").Value = .TpRecebimento
                Else
                    cmd.Parameters("@Tp_Recebimento").Value = System.Convert.DBNull
                End If
            End With
            Try
                ' The count of updated rows is ignored, so an update whose key matches nothing
                ' ends without error.
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Deletes by the four key parts. Unlike the insert and update paths, zero and empty values are
    ''' sent literally as 0 or "" and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) Implements ICodRegSaidaDAL._excluir
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)
        With cmd
            .Parameters.Item("@Cd_Cfop").Value = CdCfop
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Tp_Produto").Value = TpProduto
            .Parameters.Item("@Tp_Recebimento").Value = TpRecebimento
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Runs the query from _existeSQLSelect with the usual optional-filter parameters and turns its
    ''' single scalar result into a Boolean.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As Boolean Implements ICodRegSaidaDAL._existe
        Dim sqlString As String = CodRegSaidaDALSQL._existeSQLSelect(CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))

        If (CdCfop.Trim() <> "") Then
            With sqlCmd
                .Parameters.Add("@CdCfop", System.Data.SqlDbType.VarChar)
                .Parameters.Item("@CdCfop").Value = CdCfop
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (TpProduto <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpProduto", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpProduto").Value = TpProduto
            End With
        End If
        If (TpRecebimento <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpRecebimento", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpRecebimento").Value = TpRecebimento
            End With
        End If
        
        Dim resultadoObtido As String
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. For example, a result of 1 becomes "1" and gives True. No rows gives
            ' Nothing, which VB compares as equal to String.Empty, so the result is False.
            resultadoObtido = sqlCmd.ExecuteScalar
            If resultadoObtido <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the single value of _consultarSQLSelectIdentificador converted to Integer. The query
    ''' must return a number, because a NULL result cannot be converted and ends in an exception
    ''' rather than in zero.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICodRegSaidaDAL._consultarIdentificador
        Dim sqlString As String = CodRegSaidaDALSQL._consultarSQLSelectIdentificador()
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))

        Try
            Return CType(sqlCmd.ExecuteScalar(), Integer)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for the given key, using the same optional-parameter scheme as
    ''' _existe.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As Integer Implements ICodRegSaidaDAL._obterNoCheckSum
        Dim sqlString As String = CodRegSaidaDALSQL._obterNoCheckSumSQLSelect(CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))
        If (CdCfop.Trim() <> "") Then
            With sqlCmd
                .Parameters.Add("@CdCfop", System.Data.SqlDbType.VarChar)
                .Parameters.Item("@CdCfop").Value = CdCfop
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (TpProduto <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpProduto", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpProduto").Value = TpProduto
            End With
        End If
        If (TpRecebimento <> 0) Then
            With sqlCmd
                .Parameters.Add("@TpRecebimento", System.Data.SqlDbType.Int)
                .Parameters.Item("@TpRecebimento").Value = TpRecebimento
            End With
        End If
        Try
            ' A NULL checksum returns Nothing, which for an Integer function is 0, so callers
            ' cannot tell a missing checksum from a stored 0. When the value is not NULL, the
            ' query runs a second time to fetch it.
            If IsDBNull(sqlCmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CType(sqlCmd.ExecuteScalar(), Integer)
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-row checksum statement from _selectUpDateCheckSumDeRegistroPAFSQL for the row
    ''' named by the four key parts of CodRegSaidaBO; no other field of the object is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO) Implements ICodRegSaidaDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cmd
            With CodRegSaidaBO
                ' Cd_Cfop is tested with IsNot Nothing here, so "" is sent as an empty string,
                ' while _incluir and _alterar send NULL for it. The key sent for an empty code can
                ' therefore differ between those paths.
                If (.CdCfop IsNot Nothing) Then
                    cmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    cmd.Parameters("@Cd_Cfop").Value = System.Convert.DBNull
                End If
                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If (.TpProduto <> 0) Then
                    cmd.Parameters("@Tp_Produto").Value = .TpProduto
                Else
                    cmd.Parameters("@Tp_Produto").Value = System.Convert.DBNull
                End If
                If (.TpRecebimento <> 0) Then
                    cmd.Parameters("@Tp_Recebimento").Value = .TpRecebimento
                Else
                    cmd.Parameters("@Tp_Recebimento").Value = System.Convert.DBNull
                End If
            End With
           
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the parameterless statement from _selectUpDateCheckSumDeTabelaPAFSQL once, on the
    ''' caller's connection.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICodRegSaidaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With cmd
            Try
                .ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Treats a scalar result of 0 as valid and anything else as invalid, comparing the Object
    ''' returned by ExecuteScalar with 0. For example, 0 gives True and 2 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICodRegSaidaDAL._validarCheckSumDeTabelaPAF
        Dim sqlString As String = CodRegSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))
        Dim retorno As Boolean = False

        Try
            If sqlCmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares its four key parameters inline, fills them from CodRegSaidaBO, and returns True
    ''' only when the scalar is 0. retorno starts as False, so any other result gives False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO) As Boolean Implements ICodRegSaidaDAL._validarCheckSumDeRegistroPAF
        Dim sqlString As String = CodRegSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlCmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(BDados.Conexao, Global.System.Data.SqlClient.SqlConnection))
        Dim retorno As Boolean

        ' Each parameter gets a fixed SQL type and size up front, so the values assigned below are
        ' converted to those types when sent.
        sqlCmd.Parameters.Add("@Cd_Cfop", System.Data.SqlDbType.VarChar, 4, "Cd_Cfop")
        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Tp_Produto", System.Data.SqlDbType.Int, 10, "Tp_Produto")
        sqlCmd.Parameters.Add("@Tp_Recebimento", System.Data.SqlDbType.Int, 10, "Tp_Recebimento")

        With CodRegSaidaBO
            If .CdCfop IsNot Nothing Then
                sqlCmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                sqlCmd.Parameters("@Cd_Cfop").Value = System.Convert.DBNull
            End If

            ' For Integer and Byte, <> Nothing means <> 0, so a zero key part goes as NULL, the
            ' same as in _atualizarCheckSumDeRegistroPAF.
            If ((.CdPessoaUsuaria) <> Nothing) Then
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If ((.TpProduto) <> Nothing) Then
                sqlCmd.Parameters("@Tp_Produto").Value = .TpProduto
            Else
                sqlCmd.Parameters("@Tp_Produto").Value = System.Convert.DBNull
            End If
            If ((.TpRecebimento) <> Nothing) Then
                sqlCmd.Parameters("@Tp_Recebimento").Value = .TpRecebimento
            Else
                sqlCmd.Parameters("@Tp_Recebimento").Value = System.Convert.DBNull
            End If
        End With
        Try
            If sqlCmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with nine parameters and no values. The third argument is the
    ''' size, and the fourth is the source column name, used only when a DataAdapter drives the
    ''' command. VarChar values longer than the size are cut to it when sent, so Cd_Cfop keeps at
    ''' most 4 characters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlString As String = CodRegSaidaDALSQL._consultarSQLInsert
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(conexao, Global.System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cfop", System.Data.SqlDbType.VarChar, 4, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_CodIntegrado", System.Data.SqlDbType.Int, 10, "Cd_CodIntegrado")
        cmd.Parameters.Add("@Cd_Contabil", System.Data.SqlDbType.VarChar, 10, "Cd_Contabil")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_DescProduto", System.Data.SqlDbType.VarChar, 20, "Nm_DescProduto")
        cmd.Parameters.Add("@Nm_DescRecebimento", System.Data.SqlDbType.VarChar, 20, "Nm_DescRecebimento")
        cmd.Parameters.Add("@Tp_Produto", System.Data.SqlDbType.Int, 10, "Tp_Produto")
        cmd.Parameters.Add("@Tp_Recebimento", System.Data.SqlDbType.Int, 10, "Tp_Recebimento")
        Return cmd
    End Function
    ''' <summary>
    ''' Declares the same nine parameters as _consultarComandoIncluir, so _alterar fills them the
    ''' same way _incluir does. A column added to the table needs a parameter in both factories and
    ''' a value assignment in both callers.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlString As String = CodRegSaidaDALSQL._consultarSQLUpdate
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(conexao, Global.System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cfop", System.Data.SqlDbType.VarChar, 4, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_CodIntegrado", System.Data.SqlDbType.Int, 10, "Cd_CodIntegrado")
        cmd.Parameters.Add("@Cd_Contabil", System.Data.SqlDbType.VarChar, 10, "Cd_Contabil")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_DescProduto", System.Data.SqlDbType.VarChar, 20, "Nm_DescProduto")
        cmd.Parameters.Add("@Nm_DescRecebimento", System.Data.SqlDbType.VarChar, 20, "Nm_DescRecebimento")
        cmd.Parameters.Add("@Tp_Produto", System.Data.SqlDbType.Int, 10, "Tp_Produto")
        cmd.Parameters.Add("@Tp_Recebimento", System.Data.SqlDbType.Int, 10, "Tp_Recebimento")
        Return cmd
    End Function
    ''' <summary>
    ''' Declares only the four key parameters, with the same types and sizes as the insert. _excluir
    ''' sets their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As System.Data.Common.DbCommand
        Dim sqlString As String = CodRegSaidaDALSQL._consultarSQLDelete()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(conexao, Global.System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cfop", System.Data.SqlDbType.VarChar, 4, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Tp_Produto", System.Data.SqlDbType.Int, 10, "Tp_Produto")
        cmd.Parameters.Add("@Tp_Recebimento", System.Data.SqlDbType.Int, 10, "Tp_Recebimento")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the per-row checksum statement, and
    ''' _atualizarCheckSumDeRegistroPAF assigns their values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlString As String = CodRegSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(conexao, Global.System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cfop", System.Data.SqlDbType.VarChar, 4, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Tp_Produto", System.Data.SqlDbType.Int, 10, "Tp_Produto")
        cmd.Parameters.Add("@Tp_Recebimento", System.Data.SqlDbType.Int, 10, "Tp_Recebimento")
        Return cmd
    End Function
    ''' <summary>
    ''' The table-level checksum statement takes no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlString As String = CodRegSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlString, DirectCast(conexao, Global.System.Data.SqlClient.SqlConnection))
        Return cmd
    End Function
End Class
