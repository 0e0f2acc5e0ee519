' Reads and writes rows of the receivable-account-type table on SQL Server and keeps the table's
' PAF-ECF checksums up to date. Each method gets its SQL text from TipoContaAReceberDALSQL, builds
' a SqlCommand on the open connection held by BancoDeDados, binds the key or the
' TipoContaAReceberBO fields as parameters, and runs it. Insert, update, delete and the record
' checksum update use private factory functions that declare the parameters before values are
' assigned. Every SqlException is rethrown as ExecuteSqlException carrying the command and its
' parameters. The connection must already be open, and any reader from consultar or obter must be
' closed before another command runs on it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements ITipoContaAReceberDAL through private members, so callers reach these methods only
''' through the interface, and each method opens no connection of its own but uses the one in
''' BDados.
''' </summary>
Public Class TipoContaAReceberDALSqlServer : Implements ITipoContaAReceberDAL

#Region "Comando de seleção de dados por uma ou mais chaves"

    ''' <summary>
    ''' Consultar um ou mais elementos.
    ''' </summary>
    ''' <returns>Lista de dados</returns>
    Private Function consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal CdTipoContaAReceber As Byte = 0) As Common.DbDataReader Implements ITipoContaAReceberDAL._consultar


        ' The key is passed to the SQL builder as well, so the text it returns can depend on
        ' whether a code was given, which matters because the parameter below is only added for a
        ' nonzero code.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._consultarSQLSelect(CdTipoContaAReceber)
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        ' A Byte compared to Nothing is compared to 0, so code 0 means "no filter" and no
        ' parameter is bound; for example code 5 binds @CdTipoContaAReceber = 5, while the default
        ' 0 binds nothing.
        If Not CdTipoContaAReceber = Nothing Then
            With comando
                ' The parameter name must match the placeholder in the SQL text exactly; Int is
                ' wider than Byte, so every code from 0 to 255 fits.
                .Parameters.Add("@CdTipoContaAReceber", SqlDbType.Int)
                .Parameters("@CdTipoContaAReceber").Value = CdTipoContaAReceber
            End With
        End If

        Try
            Dim resultConsultar As SqlDataReader
            ' The reader is returned still open and tied to the connection; the caller owns it and
            ' must close it, because SQL Server allows one open reader per connection unless
            ' multiple active result sets are enabled.
            resultConsultar = comando.ExecuteReader()
            Return resultConsultar
        Catch ex As SqlException
            ' The merged message joins the command text and its parameter values with the SQL
            ' error, and the original exception is kept as the inner exception for the caller.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Any other exception is passed on unchanged in type.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consultar um elemento.
    ''' </summary>
    ''' <returns>Lista de dados</returns>
    Private Function obter(ByRef BDados As BancoDeDados,
                               ByRef CdTipoContaAReceber As Byte) As Common.DbDataReader Implements ITipoContaAReceberDAL._obter


        ' Same flow as consultar but with the single-record SQL text; the code is taken by
        ' reference and is not changed here.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._obterSQLSelect(CdTipoContaAReceber)
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        ' As in consultar, code 0 leaves the command without a bound parameter.
        If Not CdTipoContaAReceber = Nothing Then
            With comando
                .Parameters.Add("@CdTipoContaAReceber", SqlDbType.Int)
                .Parameters("@CdTipoContaAReceber").Value = CdTipoContaAReceber
            End With
        End If

        Try
            Dim resultObter As SqlDataReader
            resultObter = comando.ExecuteReader()
            ' The open reader is handed to the caller, who must close it before reusing the
            ' connection.
            Return resultObter
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos de manutenção de registro"

    ''' <summary>
    ''' Incluir um elemento.
    ''' </summary>    
    Private Sub incluir(ByRef BDados As BancoDeDados,
                        ByRef TipoContaAReceberBO As TipoContaAReceberBO) Implements ITipoContaAReceberDAL._incluir

        With TipoContaAReceberBO
            ' The factory returns a new command with all seventeen parameters declared but no
            ' values; every one must be given a value below before executing.
            Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
            ' Numeric codes equal to 0 are written as NULL, so group 0 is stored as NULL while
            ' group 3 is stored as 3.
            If Not .CdGrupoContaAReceber = Nothing Then comando.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber Else comando.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            ' The same rule applies to the key: a type code of 0 is inserted as NULL.
            If Not .CdTipoContaAReceber = Nothing Then comando.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else comando.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
            ' Flags are copied as they are unless the BO holds DBNull, in which case NULL is sent;
            ' the same pattern repeats for every flag and indicator below.
            If Not IsDBNull(.FlBloquear) Then comando.Parameters("@Fl_Bloquear").Value = .FlBloquear Else comando.Parameters("@Fl_Bloquear").Value = Convert.DBNull
            If Not IsDBNull(.FlCobrar) Then comando.Parameters("@Fl_Cobrar").Value = .FlCobrar Else comando.Parameters("@Fl_Cobrar").Value = Convert.DBNull
            If Not IsDBNull(.FlDigAgencia) Then comando.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia Else comando.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            If Not IsDBNull(.FlDigBanco) Then comando.Parameters("@Fl_DigBanco").Value = .FlDigBanco Else comando.Parameters("@Fl_DigBanco").Value = Convert.DBNull
            If Not IsDBNull(.FlDigCmc7) Then comando.Parameters("@Fl_DigCmc7").Value = .FlDigCmc7 Else comando.Parameters("@Fl_DigCmc7").Value = Convert.DBNull
            If Not IsDBNull(.FlDigConta) Then comando.Parameters("@Fl_DigConta").Value = .FlDigConta Else comando.Parameters("@Fl_DigConta").Value = Convert.DBNull
            If Not IsDBNull(.FlDigNumero) Then comando.Parameters("@Fl_DigNumero").Value = .FlDigNumero Else comando.Parameters("@Fl_DigNumero").Value = Convert.DBNull
            If Not IsDBNull(.FlNegativar) Then comando.Parameters("@Fl_Negativar").Value = .FlNegativar Else comando.Parameters("@Fl_Negativar").Value = Convert.DBNull
            If Not IsDBNull(.FlReapresentar) Then comando.Parameters("@Fl_Reapresentar").Value = .FlReapresentar Else comando.Parameters("@Fl_Reapresentar").Value = Convert.DBNull
            If Not IsDBNull(.IcGeraDebitoContaBanco) Then comando.Parameters("@Ic_GeraDebitoContaBanco").Value = .IcGeraDebitoContaBanco Else comando.Parameters("@Ic_GeraDebitoContaBanco").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' Text fields become NULL only when they are Nothing; an empty string is sent as an
            ' empty string, not as NULL.
            If Not .NmContaReceber Is Nothing Then comando.Parameters("@Nm_ContaReceber").Value = .NmContaReceber Else comando.Parameters("@Nm_ContaReceber").Value = Convert.DBNull
            If Not .NmDescricao Is Nothing Then comando.Parameters("@Nm_Descricao").Value = .NmDescricao Else comando.Parameters("@Nm_Descricao").Value = Convert.DBNull
            If Not .NmMensagem Is Nothing Then comando.Parameters("@Nm_Mensagem").Value = .NmMensagem Else comando.Parameters("@Nm_Mensagem").Value = Convert.DBNull
            If Not .NmMotivoReapresentar Is Nothing Then comando.Parameters("@Nm_MotivoReapresentar").Value = .NmMotivoReapresentar Else comando.Parameters("@Nm_MotivoReapresentar").Value = Convert.DBNull

            Try
                ' The number of affected rows is not read, so an insert that changes no rows does
                ' not raise an error here.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Alterar um elemento.    
    ''' </summary>    
    Private Sub alterar(ByRef BDados As BancoDeDados,
                        ByRef TipoContaAReceberBO As TipoContaAReceberBO) Implements ITipoContaAReceberDAL._alterar

        With TipoContaAReceberBO
            ' Uses the update SQL with the same seventeen parameters as the insert, so both
            ' factories must be kept in step when a column is added or renamed.
            Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
            If Not .CdGrupoContaAReceber = Nothing Then comando.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber Else comando.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            ' The key travels with the other fields, and a key of 0 is sent as NULL like every
            ' other zero code.
            If Not .CdTipoContaAReceber = Nothing Then comando.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else comando.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
            If Not IsDBNull(.FlBloquear) Then comando.Parameters("@Fl_Bloquear").Value = .FlBloquear Else comando.Parameters("@Fl_Bloquear").Value = Convert.DBNull
            If Not IsDBNull(.FlCobrar) Then comando.Parameters("@Fl_Cobrar").Value = .FlCobrar Else comando.Parameters("@Fl_Cobrar").Value = Convert.DBNull
            If Not IsDBNull(.FlDigAgencia) Then comando.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia Else comando.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            If Not IsDBNull(.FlDigBanco) Then comando.Parameters("@Fl_DigBanco").Value = .FlDigBanco Else comando.Parameters("@Fl_DigBanco").Value = Convert.DBNull
            If Not IsDBNull(.FlDigCmc7) Then comando.Parameters("@Fl_DigCmc7").Value = .FlDigCmc7 Else comando.Parameters("@Fl_DigCmc7").Value = Convert.DBNull
            If Not IsDBNull(.FlDigConta) Then comando.Parameters("@Fl_DigConta").Value = .FlDigConta Else comando.Parameters("@Fl_DigConta").Value = Convert.DBNull
            If Not IsDBNull(.FlDigNumero) Then comando.Parameters("@Fl_DigNumero").Value = .FlDigNumero Else comando.Parameters("@Fl_DigNumero").Value = Convert.DBNull
            If Not IsDBNull(.FlNegativar) Then comando.Parameters("@Fl_Negativar").Value = .FlNegativar Else comando.Parameters("@Fl_Negativar").Value = Convert.DBNull
            If Not IsDBNull(.FlReapresentar) Then comando.Parameters("@Fl_Reapresentar").Value = .FlReapresentar Else comando.Parameters("@Fl_Reapresentar").Value = Convert.DBNull
            If Not IsDBNull(.IcGeraDebitoContaBanco) Then comando.Parameters("@Ic_GeraDebitoContaBanco").Value = .IcGeraDebitoContaBanco Else comando.Parameters("@Ic_GeraDebitoContaBanco").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .NmContaReceber Is Nothing Then comando.Parameters("@Nm_ContaReceber").Value = .NmContaReceber Else comando.Parameters("@Nm_ContaReceber").Value = Convert.DBNull
            If Not .NmDescricao Is Nothing Then comando.Parameters("@Nm_Descricao").Value = .NmDescricao Else comando.Parameters("@Nm_Descricao").Value = Convert.DBNull
            If Not .NmMensagem Is Nothing Then comando.Parameters("@Nm_Mensagem").Value = .NmMensagem Else comando.Parameters("@Nm_Mensagem").Value = Convert.DBNull
            ' All parameters are filled before execution; a parameter left without a value would
            ' fail when the command runs.
            If Not .NmMotivoReapresentar Is Nothing Then comando.Parameters("@Nm_MotivoReapresentar").Value = .NmMotivoReapresentar Else comando.Parameters("@Nm_MotivoReapresentar").Value = Convert.DBNull

            Try
                ' As with the insert, an update that matches no row completes silently.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Excluir um elemento.
    ''' </summary>    
    Private Sub excluir(ByRef BDados As BancoDeDados,
                        ByRef CdTipoContaAReceber As Byte) Implements ITipoContaAReceberDAL._excluir

        ' The factory declares @Cd_TipoContaAReceber, and the value is assigned on the next line.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoContaAReceber)

        ' Unlike insert and update, the key is assigned directly, so code 0 is sent as 0 rather
        ' than NULL.
        comando.Parameters("@Cd_TipoContaAReceber").Value = CdTipoContaAReceber

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' verificar se o cadastro existe.
    ''' </summary>
    ''' <returns>Resultado da função</returns>
    Private Function existe(ByRef BDados As BancoDeDados,
                            ByRef CdTipoContaAReceber As Byte) As Boolean Implements ITipoContaAReceberDAL._existe

        ' Same key handling as consultar: the builder receives the code and a parameter is bound
        ' only when it is nonzero.
        Dim sqlSelect As String = TipoContaAReceberDALSQL._existeSQLSelect(CdTipoContaAReceber)
        Dim comando As New SqlCommand(sqlSelect, BDados.Conexao)
        If Not CdTipoContaAReceber = Nothing Then
            With comando
                .Parameters.Add("@CdTipoContaAReceber", SqlDbType.Int)
                .Parameters("@CdTipoContaAReceber").Value = CdTipoContaAReceber
            End With
        End If

        Try
            ' The first column of the first row is converted to a String; when no row comes back
            ' the result is Nothing.
            Dim resultExecuteScalar As String = comando.ExecuteScalar()
            ' Visual Basic compares Nothing equal to String.Empty, so a missing row returns False,
            ' and any non-empty value returns True.
            If resultExecuteScalar <> String.Empty Then Return True

            Return False

        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Consultar o próximo identificador.
    ''' </summary>    
    Private Function consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoContaAReceberDAL._consultarIdentificador

        ' The SQL text takes no parameters, and its single value is taken as the next identifier.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer on return.
            Return comando.ExecuteScalar()
        Catch exec As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exec), exec)
        Catch exec As Exception
            Throw exec
        End Try

    End Function

#End Region

#Region "PAF"

    ''' <summary>
    ''' Obter o digito CheckSum de um elemento. Relative the PAF-ECF
    ''' </summary>
    ''' <returns>CheckSum</returns>    
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdTipoContaAReceber As Byte) As Integer Implements ITipoContaAReceberDAL._obterNoCheckSum

        ' Same key handling as the other selects: code 0 binds no parameter.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._obterNoCheckSumSQLSelect(CdTipoContaAReceber)
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        If Not CdTipoContaAReceber = Nothing Then
            With comando
                .Parameters.Add("@CdTipoContaAReceber", SqlDbType.Int)
                .Parameters("@CdTipoContaAReceber").Value = CdTipoContaAReceber
            End With
        End If

        Try

            ' A NULL checksum in the database is reported as 0.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                ' Otherwise the query is run a second time and that value is returned as an
                ' Integer.
                Return comando.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Alterar CheckSum de um elemento. Relative the PAF-ECF
    ''' </summary>    
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                        ByRef TipoContaAReceberBO As TipoContaAReceberBO) Implements ITipoContaAReceberDAL._atualizarCheckSumDeRegistroPAF

        With TipoContaAReceberBO
            ' The factory declares only the key parameter, since the update works from the stored
            ' row.
            Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
            ' A key of 0 is sent as NULL, following the insert and update convention.
            If Not .CdTipoContaAReceber = Nothing Then comando.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else comando.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
            Try

                ' Affected rows are not checked, so a missing record produces no error.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Alterar CheckSum de uma tabela inteira. Relative the PAF-ECF
    ''' </summary>    
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoContaAReceberDAL._atualizarCheckSumDeTabelaPAF

        ' This command takes no parameters and applies to the whole table.
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validar o CheckSum de toda a tabela. Relative the PAF-ECF
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoContaAReceberDAL._validarCheckSumDeTabelaPAF

        ' The SQL text takes no parameters and returns one value for the whole table.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        ' Starts as False, so only a zero result below turns it True.
        Dim checkSumIsTrue As Boolean = False

        Try
            ' A scalar equal to 0 is treated as a valid checksum; any other number leaves the
            ' result False.
            If comando.ExecuteScalar() = 0 Then
                checkSumIsTrue = True
            End If

            Return checkSumIsTrue
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validar o CheckSum de um único elemento. Relative the PAF-ECF
    ''' </summary>    
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                        ByRef TipoContaAReceberBO As TipoContaAReceberBO) As Boolean Implements ITipoContaAReceberDAL._validarCheckSumDeRegistroPAF

        ' The validation text is built without the key, so the key travels only as the parameter
        ' added below.
        Dim sqlSELECT As String = TipoContaAReceberDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sqlSELECT, BDados.Conexao)

        ' Defaults to False, so only a zero result from the query makes it True.
        Dim checkSumIsTrue As Boolean

        With TipoContaAReceberBO
            ' This method uses the @Cd_TipoContaAReceber name, not the @CdTipoContaAReceber name
            ' used by the select methods, so it must match the placeholder in this SQL text.
            comando.Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
            ' A key of 0 is sent as NULL, as in insert and update.
            If Not .CdTipoContaAReceber = Nothing Then comando.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else comando.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
        End With

        Try
            ' As for the table check, a result of 0 means the stored checksum is valid.
            If comando.ExecuteScalar() = 0 Then
                checkSumIsTrue = True
            End If

            Return checkSumIsTrue
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos de manutenção de registro"

    ''' <summary>
    ''' Incluir um elemento.
    ''' </summary>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' The returned command has parameters declared but no values; incluir assigns them all
        ' before running it.
        Dim sqlQuery As String = TipoContaAReceberDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sqlQuery, conexao)

        With comando
            ' Each entry gives name, SQL type, size and source column; for the VarChar parameters
            ' the size caps what is sent, for example 20 characters for Nm_ContaReceber.
            .Parameters.Add("@Cd_GrupoContaAReceber", SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
            .Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
            .Parameters.Add("@Fl_Bloquear", SqlDbType.Bit, 6, "Fl_Bloquear")
            .Parameters.Add("@Fl_Cobrar", SqlDbType.Bit, 6, "Fl_Cobrar")
            .Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
            .Parameters.Add("@Fl_DigBanco", SqlDbType.Bit, 6, "Fl_DigBanco")
            .Parameters.Add("@Fl_DigCmc7", SqlDbType.Bit, 6, "Fl_DigCmc7")
            .Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
            .Parameters.Add("@Fl_DigNumero", SqlDbType.Bit, 6, "Fl_DigNumero")
            .Parameters.Add("@Fl_Negativar", SqlDbType.Bit, 6, "Fl_Negativar")
            .Parameters.Add("@Fl_Reapresentar", SqlDbType.Bit, 6, "Fl_Reapresentar")
            .Parameters.Add("@Ic_GeraDebitoContaBanco", SqlDbType.Bit, 6, "Ic_GeraDebitoContaBanco")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' VarChar sizes here are 20, 100, 255 and 100; these values must match the table
            ' columns, and the update factory declares the same list.
            .Parameters.Add("@Nm_ContaReceber", SqlDbType.VarChar, 20, "Nm_ContaReceber")
            .Parameters.Add("@Nm_Descricao", SqlDbType.VarChar, 100, "Nm_Descricao")
            .Parameters.Add("@Nm_Mensagem", SqlDbType.VarChar, 255, "Nm_Mensagem")
            .Parameters.Add("@Nm_MotivoReapresentar", SqlDbType.VarChar, 100, "Nm_MotivoReapresentar")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Alterar um elemento.
    ''' </summary>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Declares the same parameter list as the insert factory with the update SQL; alterar
        ' fills every value.
        Dim sqlQuery As String = TipoContaAReceberDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sqlQuery, conexao)

        With comando
            ' Names and sizes must stay identical to those in _consultarComandoIncluir because
            ' both commands are filled by the same assignment pattern.
            .Parameters.Add("@Cd_GrupoContaAReceber", SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
            .Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
            .Parameters.Add("@Fl_Bloquear", SqlDbType.Bit, 6, "Fl_Bloquear")
            .Parameters.Add("@Fl_Cobrar", SqlDbType.Bit, 6, "Fl_Cobrar")
            .Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
            .Parameters.Add("@Fl_DigBanco", SqlDbType.Bit, 6, "Fl_DigBanco")
            .Parameters.Add("@Fl_DigCmc7", SqlDbType.Bit, 6, "Fl_DigCmc7")
            .Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
            .Parameters.Add("@Fl_DigNumero", SqlDbType.Bit, 6, "Fl_DigNumero")
            .Parameters.Add("@Fl_Negativar", SqlDbType.Bit, 6, "Fl_Negativar")
            .Parameters.Add("@Fl_Reapresentar", SqlDbType.Bit, 6, "Fl_Reapresentar")
            .Parameters.Add("@Ic_GeraDebitoContaBanco", SqlDbType.Bit, 6, "Ic_GeraDebitoContaBanco")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_ContaReceber", SqlDbType.VarChar, 20, "Nm_ContaReceber")
            .Parameters.Add("@Nm_Descricao", SqlDbType.VarChar, 100, "Nm_Descricao")
            .Parameters.Add("@Nm_Mensagem", SqlDbType.VarChar, 255, "Nm_Mensagem")
            .Parameters.Add("@Nm_MotivoReapresentar", SqlDbType.VarChar, 100, "Nm_MotivoReapresentar")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Excluir um elemento.
    ''' </summary>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdTipoContaAReceber As Byte) As Common.DbCommand

        ' The delete SQL takes only the key, declared below and assigned by excluir.
        Dim sqlQuery As String = TipoContaAReceberDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sqlQuery, conexao)

        With comando
            ' Only the parameter declaration is made here; the value is set by the caller.
            .Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
        End With

        Return comando
    End Function

#End Region

#Region " PAF "

    ''' <summary>
    ''' Criar comando para atualizar o check sum
    ''' </summary>    
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Builds the command that rewrites the checksum of one record, identified by the key
        ' parameter.
        Dim sqlQuery As String = TipoContaAReceberDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sqlQuery, conexao)

        With comando
            ' The key must be assigned by the caller before the command is executed.
            .Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Criar comando para atualizar o check sum da tabela inteira
    ''' </summary>    
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand


        ' Builds the command that rewrites the checksums of the whole table.
        Dim sqlQuery As String = TipoContaAReceberDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sqlQuery, conexao)

        ' No parameters are declared, so the command can be executed as returned.
        Return comando
    End Function

#End Region

End Class
