' Implements the data access for synchronisation records on SQL Server. Each method takes SQL text
' from SincronizacaoDALSQL, builds a SqlCommand on BDados.Conexao, binds typed parameters and runs
' it. Reads return an open DbDataReader or a scalar, and writes run ExecuteNonQuery. A value-type
' argument left at its VB default (0 for Integer, Date.MinValue for Date) counts as absent: the
' filter parameter is skipped, or NULL is stored. The connection must already be open and must be
' a SqlConnection at runtime, because the DbConnection is passed straight to the SqlCommand
' constructor and nothing here opens or closes it.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.SqlClient
Imports System.Data.Common
Public Class SincronizacaoDALSqlServer
    Implements ISincronizacaoDAL

    ''' <summary>
    ''' Builds a filtered query where every argument is optional. The same arguments go to the SQL
    ''' builder and to the parameter binding below, so the query text and the parameter set come
    ''' from the same values. The returned reader stays open on BDados.Conexao. The caller owns it
    ''' and must close it before that connection can run another command, unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional DsChave As String = "", Optional DsEvento As String = "", Optional HrSincronizacaoInicial As Date = Nothing, Optional HrSincronizacaoFinal As Date = Nothing, Optional IdSincronizacao As Integer = Nothing, Optional NmTabela As String = "") As System.Data.Common.DbDataReader Implements ISincronizacaoDAL._consultar
                        
        ' The builder gets the raw values, including empty strings and default dates, so it can
        ' tell which filters are in use.
        Dim commandText As String = SincronizacaoDALSQL._consultarSQLSelect(DsChave, DsEvento, HrSincronizacaoInicial, HrSincronizacaoFinal , IdSincronizacao ,NmTabela)
        
        Dim cmd As SqlCommand = New SqlCommand(commandText,BDados.Conexao)
        
                        
                                    ' Blank and whitespace-only strings are both treated as "no
                                    ' filter". For example, DsChave = "  " trims to "", so
                                    ' @DsChave is not added.
                                    If DsChave.Trim <> "" Then
                                        With cmd
                                            .Parameters.Add("@DsChave", SqlDbType.VarChar)
                                             .Parameters("@DsChave").Value =  DsChave  
                                        End With                                         
                                    End If
                                            
                                                                    
                                    If DsEvento.Trim <> "" Then
                                        With cmd
                                            .Parameters.Add("@DsEvento", SqlDbType.VarChar)
                                             .Parameters("@DsEvento").Value =  DsEvento  
                                        End With                                         
                                    End If
                                            
                                    ' The date range is bound only when both ends are set. If only
                                    ' HrSincronizacaoInicial is given and the final date is left
                                    ' at Date.MinValue, neither date parameter is added.
                                    If (HrSincronizacaoInicial <> Nothing) And (HrSincronizacaoFinal <> Nothing) Then
                                        With cmd
                                            .Parameters.Add("@HrSincronizacaoInicial", SqlDbType.DateTime)
                                            .Parameters.Add("@HrSincronizacaoFinal", SqlDbType.DateTime)    
                                             .Parameters("@HrSincronizacaoInicial").Value =  HrSincronizacaoInicial 
                                            .Parameters("@HrSincronizacaoFinal").Value =  HrSincronizacaoFinal   
                                        End With                                         
                                    End If                                
                                                                    
                                    ' For an Integer, Nothing means 0, so IdSincronizacao = 0 is
                                    ' the same as not filtering by id and can never be bound as a
                                    ' real id.
                                    If IdSincronizacao <> Nothing Then
                                        With cmd
                                            .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                                             .Parameters("@IdSincronizacao").Value =  IdSincronizacao  
                                        End With                                         
                                    End If
                                                                                                       
                                    If NmTabela.Trim <> "" Then
                                        With cmd
                                            .Parameters.Add("@NmTabela", SqlDbType.VarChar)
                                             .Parameters("@NmTabela").Value =  NmTabela  
                                        End With                                         
                                    End If
                            
            ' Each executing method in this class follows the same error pattern: a SqlException
            ' is wrapped in ExecuteSqlException, with a message built by
            ' ParaString.MergeSqlEParametro from the command and the error. Any other exception is
            ' rethrown.
            Try
                Return cmd.ExecuteReader
            Catch e as SqlException
                ' The original SqlException is kept as the inner exception, so the server error
                ' number and details are still available to the caller.
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd , e) , e)
            Catch ex As Exception
                Throw ex
            End Try

    End Function

    ''' <summary>
    ''' Fetches one record by id as an open reader. The ownership rule for the reader is the same as
    ''' in _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As System.Data.Common.DbDataReader Implements ISincronizacaoDAL._obter
        
        Dim commandText As String = SincronizacaoDALSQL._obterSQLSelect(IdSincronizacao)
                        
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)
                                                        
                                     ' When the id is 0, no @IdSincronizacao parameter is bound.
                                     ' The SQL text from _obterSQLSelect was also built from that
                                     ' 0.
                                     If IdSincronizacao <> Nothing Then
                                        With cmd
                                            .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                                             .Parameters("@IdSincronizacao").Value =  IdSincronizacao  
                                        End With                                         
                                     End If                        
                            
            Try
                Return cmd.ExecuteReader
            Catch e as SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd , e) , e)
            Catch ex As Exception
                Throw ex
            End Try

    End Function

    ''' <summary>
    ''' Inserts one record. The command comes with all seven parameters already declared by
    ''' _consultarComandoIncluir, so each one here only needs a value. Assigning to a name that was
    ''' not declared there would fail at lookup.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO) Implements ISincronizacaoDAL._incluir

        ' The command is rebuilt on every call and is not cached between inserts.
        Dim cmd as DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' The null mapping works the same way for every field. Strings that are Nothing become
        ' DBNull, and value types at their default become DBNull as well. An empty string "" is
        ' not Nothing, so it is stored as an empty string rather than NULL.
        With SincronizacaoBO
                If .DsChave IsNot Nothing Then
                  cmd.Parameters("@Ds_Chave").Value = .DsChave
                Else
                  cmd.Parameters("@Ds_Chave").Value = Convert.DBNull
                End If
                If .DsEvento IsNot Nothing Then
                  cmd.Parameters("@Ds_Evento").Value = .DsEvento
                Else
                  cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
                End If
                        ' A date equal to Date.MinValue (VB's Nothing for Date) is written as
                        ' NULL, not as that minimum date.
                        If .HrSincronizacao <> Nothing Then
                  cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
                Else
                  cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
                End If
                                    ' An IdSincronizacao of 0 is inserted as NULL. Whether that is
                                    ' accepted depends on the column definition in the SQL from
                                    ' _consultarSQLInsert.
                                    If .IdSincronizacao <> Nothing Then
                  cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
                Else
                  cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
                End If
                If .NmTabela IsNot Nothing Then
                  cmd.Parameters("@Nm_Tabela").Value = .NmTabela
                Else
                  cmd.Parameters("@Nm_Tabela").Value = Convert.DBNull
                End If
                If .NmUsuarioDB IsNot Nothing Then
                  cmd.Parameters("@Nm_UsuarioDB").Value = .NmUsuarioDB
                Else
                  cmd.Parameters("@Nm_UsuarioDB").Value = Convert.DBNull
                End If
                                    ' A checksum of exactly 0 cannot be stored. It becomes NULL,
                                    ' and _obterNoCheckSum later reads NULL back as 0.
                                    If .NoBinaryChecksum <> Nothing Then
                  cmd.Parameters("@No_BinaryChecksum").Value = .NoBinaryChecksum
                Else
                  cmd.Parameters("@No_BinaryChecksum").Value = Convert.DBNull
                End If
                        End With 
        ' ExecuteNonQuery's affected-row count is discarded, so the caller gets no signal if the
        ' insert touched no rows.
        Try
            cmd.ExecuteNonQuery()
        Catch esql as SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd , esql) , esql)
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' Updates one record. The null mapping is the same as in _incluir, but the parameters come
    ''' from _consultarComandoAtualizar. The fields here and in _incluir must be kept in step with
    ''' the parameter lists declared in those two helpers.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO) Implements ISincronizacaoDAL._alterar
        Dim cmd as DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With SincronizacaoBO
                If .DsChave IsNot Nothing Then
                  cmd.Parameters("@Ds_Chave").Value = .DsChave
                Else
                  cmd.Parameters("@Ds_Chave").Value = Convert.DBNull
                End If
                If .DsEvento IsNot Nothing Then
                  cmd.Parameters("@Ds_Evento").Value = .DsEvento
                Else
                  cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
                End If
                        If .HrSincronizacao <> Nothing Then
                  cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
                Else
                  cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
                End If
                                    If .IdSincronizacao <> Nothing Then
                  cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
                Else
                  cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
                End If
                If .NmTabela IsNot Nothing Then
                  cmd.Parameters("@Nm_Tabela").Value = .NmTabela
                Else
                  cmd.Parameters("@Nm_Tabela").Value = Convert.DBNull
                End If
                If .NmUsuarioDB IsNot Nothing Then
                  cmd.Parameters("@Nm_UsuarioDB").Value = .NmUsuarioDB
                Else
                  cmd.Parameters("@Nm_UsuarioDB").Value = Convert.DBNull
                End If
                                    If .NoBinaryChecksum <> Nothing Then
                  cmd.Parameters("@No_BinaryChecksum").Value = .NoBinaryChecksum
                Else
                  cmd.Parameters("@No_BinaryChecksum").Value = Convert.DBNull
                End If
                        End With 
        ' As in _incluir, no exception is raised if the UPDATE matches zero rows.
        Try
            cmd.ExecuteNonQuery()
        Catch esql as SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd , esql) , esql)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by id. The id is bound to the single parameter declared by _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) Implements ISincronizacaoDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdSincronizacao)
        ' The value is assigned here, after the command is built. An id of 0 is bound as 0, not as
        ' DBNull, unlike the insert and update paths.
        cmd.Parameters("@Id_Sincronizacao").Value = IdSincronizacao
    
        Try
            cmd.ExecuteNonQuery()
        Catch esql As sqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, esql), esql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks for a record by reading the first column of the first row as a String.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Boolean Implements ISincronizacaoDAL._existe
    
        Dim commandText As String = SincronizacaoDALSQL._existeSQLSelect(IdSincronizacao)
                        
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)
            
        Dim retorno As String

        If IdSincronizacao <> Nothing Then
            With cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when the query yields no rows. CType of Nothing to
            ' String is Nothing.
            retorno = CType(cmd.ExecuteScalar(), String)

            ' VB's string comparison treats Nothing as equal to String.Empty. So "no row" and an
            ' empty first column both give False, and any non-empty text gives True.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch Sqle As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Sqle), Sqle)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the SQL from _consultarSQLSelectIdentificador produces. A result
    ''' that cannot be converted to Integer raises an exception, which is rethrown.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISincronizacaoDAL._consultarIdentificador

        Dim commandText As String = SincronizacaoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)

        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one record.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Integer Implements ISincronizacaoDAL._obterNoCheckSum

        Dim commandText As String = SincronizacaoDALSQL._obterNoCheckSumSQLSelect(IdSincronizacao)
                        
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)
                                                        
        If IdSincronizacao <> Nothing Then
            With cmd
                .Parameters.Add("@IdSincronizacao", SqlDbType.Int)
                .Parameters("@IdSincronizacao").Value = IdSincronizacao
            End With
        End If                        
                            
        Try
            ' A NULL checksum is reported as 0. Together with _incluir and _alterar, which store 0
            ' as NULL, this means callers cannot tell a NULL checksum from a zero one.
            If (IsDBNull(cmd.ExecuteScalar()) = true)  Then
                Return 0
            End If
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region " Comandos "

    ''' <summary>
    ''' Builds the insert command with every column parameter declared up front, each with a fixed
    ''' SQL type and size. _incluir then sets only the values.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim commandText As String = SincronizacaoDALSQL._consultarSQLInsert()
        
        Dim cmd As SqlCommand = New SqlCommand(commandText,conexao)
                
            With cmd
                                    ' The fourth argument names the source column, and the third
                                    ' sets the declared size. For VarChar parameters, the size
                                    ' limits the length of the value that is sent, for example 50
                                    ' characters for Ds_Chave and 1 for Ds_Evento.
                                    .Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50 , "Ds_Chave")
                                .Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 1 , "Ds_Evento")
                                ' For the DateTime and Int parameters, the size argument has no
                                ' effect on how the value is sent.
                                .Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10 , "Hr_Sincronizacao")
                                .Parameters.Add("@Id_Sincronizacao", SqlDbType.Int, 10 , "Id_Sincronizacao")
                                .Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100 , "Nm_Tabela")
                                .Parameters.Add("@Nm_UsuarioDB", SqlDbType.VarChar, 20 , "Nm_UsuarioDB")
                                .Parameters.Add("@No_BinaryChecksum", SqlDbType.Int, 10 , "No_BinaryChecksum")
                        
            End With
        Return cmd

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir with the UPDATE text. The names, types and sizes must stay
    ''' identical so that _alterar can fill both commands in the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim commandText As String = SincronizacaoDALSQL._consultarSQLUpdate()
        
        Dim cmd As SqlCommand = New SqlCommand(commandText,conexao)
                
            With cmd
                                    .Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50 ,"Ds_Chave")
                                .Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 1 ,"Ds_Evento")
                                .Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10 ,"Hr_Sincronizacao")
                                .Parameters.Add("@Id_Sincronizacao", SqlDbType.Int, 10 ,"Id_Sincronizacao")
                                .Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100 ,"Nm_Tabela")
                                .Parameters.Add("@Nm_UsuarioDB", SqlDbType.VarChar, 20 ,"Nm_UsuarioDB")
                                .Parameters.Add("@No_BinaryChecksum", SqlDbType.Int, 10 ,"No_BinaryChecksum")
                        
            End With
        Return cmd

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdSincronizacao As Integer) As DbCommand

        Dim commandText As String = SincronizacaoDALSQL._consultarSQLDelete()
        
        Dim cmd As SqlCommand = New SqlCommand(commandText,conexao)
                
            With cmd
                .Parameters.Add("@Id_Sincronizacao", SqlDbType.Int, 10, "Id_Sincronizacao")
                    
            End With
        Return cmd

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim commandText As String = SincronizacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        
        Dim cmd As SqlCommand = New SqlCommand(commandText, conexao)
                
            With cmd
                .Parameters.Add("@Id_Sincronizacao", SqlDbType.Int, 10, "Id_Sincronizacao")
                    
            End With
        Return cmd

    End Function

    ''' <summary>
    ''' The table-level checksum command takes no parameters, so the caller passes no values into
    ''' it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim commandText As String = SincronizacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        
        Return New SqlCommand(commandText, conexao)

    End Function

#End Region
    ''' <summary>
    ''' Runs the per-record checksum command for the record identified by
    ''' SincronizacaoBO.IdSincronizacao.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO) Implements ISincronizacaoDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With SincronizacaoBO
            ' An id of 0 is bound as DBNull, so the statement receives NULL rather than 0 for that
            ' parameter.
            If .IdSincronizacao <> Nothing Then
                cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            Else
                cmd.Parameters("@Id_Sincronizacao").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch exSql As sqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum command with no inputs. Any errors are wrapped in the same way
    ''' as elsewhere.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISincronizacaoDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As sqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports True only when the scalar returned by _selectValidarCheckSumDeTabelaPAFSQL equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISincronizacaoDAL._validarCheckSumDeTabelaPAF
        Dim commandText As String = SincronizacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)
        Dim validaCheckSumTrue As Boolean = False

        Try
            ' The Object result is compared with 0 through VB late binding. For example, a result
            ' of 0 gives True, and a result of 3 leaves validaCheckSumTrue at False.
            If cmd.ExecuteScalar() = 0 Then
                validaCheckSumTrue = True
            End If

            Return validaCheckSumTrue
        Catch Sqle As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Sqle), Sqle)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates one record's checksum by the same "scalar equals 0" rule as the table-level check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO) As Boolean Implements ISincronizacaoDAL._validarCheckSumDeRegistroPAF
        Dim commandText As String = SincronizacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)
        ' A VB Boolean starts as False, so any non-zero result returns False.
        Dim validaCheckSumTrue As Boolean

        With SincronizacaoBO
            ' Unlike _atualizarCheckSumDeRegistroPAF, an id of 0 leaves the parameter undeclared
            ' instead of binding DBNull. The SQL text is fixed and does not change either way.
            If .IdSincronizacao <> Nothing Then
                cmd.Parameters.Add("@Id_Sincronizacao", SqlDbType.Int)
                cmd.Parameters("@Id_Sincronizacao").Value = .IdSincronizacao
            End If
        End With

        Try
            If cmd.ExecuteScalar() = 0 Then
                validaCheckSumTrue = True
            End If

            Return validaCheckSumTrue
        Catch Sqle As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Sqle), Sqle)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Deletes records matched by event and key, using the fixed text from
    ''' _excluirSincronizacaoSQL.
    ''' </summary>
    Private Sub _excluirSincronizacao(ByRef BDados As BancoDeDados, DsEvento As String, DsChave As String) Implements ISincronizacaoDAL._excluirSincronizacao

        Dim commandText As String = SincronizacaoDALSQL._excluirSincronizacaoSQL
        Dim cmd As SqlCommand = New SqlCommand(commandText, BDados.Conexao)

        ' Here the strings are not trimmed, unlike in _consultar. A value of "   " is still bound,
        ' while Nothing compares equal to String.Empty and leaves the parameter out.
        If DsEvento <> String.Empty Then
            With cmd
                .Parameters.Add("@DsEvento", SqlDbType.VarChar)
                .Parameters("@DsEvento").Value = DsEvento
            End With
        End If

        If DsChave <> String.Empty Then
            With cmd
                .Parameters.Add("@DsChave", SqlDbType.VarChar)
                .Parameters("@DsChave").Value = DsChave
            End With
        End If

        ' As in the other write methods, the number of deleted rows is not returned, so zero
        ' matches raises no error.
        Try
            cmd.ExecuteNonQuery()
        Catch Sqle As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Sqle), Sqle)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
End Class
