' Reads and writes CNAB240 file records in SQL Server. Each method takes the SQL text from
' ArquivoCNAB240DALSQL, builds a SqlCommand on the connection held by BancoDeDados, binds the
' values as parameters and runs it. Selects add a key parameter only when its key is nonzero.
' Inserts and updates send zero or unset fields as NULL. Every SqlException is rethrown as an
' ExecuteSqlException whose message merges the command with its parameters, and the original error
' is kept as the inner exception. Readers come back still open, so the connection must stay open
' until the caller has finished reading them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ArquivoCNAB240DALSqlServer
    Implements IArquivoCNAB240DAL

#Region "Select"

    ''' <summary>
    ''' Both keys are optional, and 0 means "not given". The result is a live reader over whatever
    ''' rows the generated SELECT returns.
    ''' </summary>
    Private Function iArquivoCNAB240DAL__consultar(ByRef BDados As BancoDeDados, 
                                      Optional ByVal CdArquivoCNAB240 As Integer = 0, 
                                      Optional ByVal CdPessoaUsuaria As Integer = 0)As DbDataReader _
        Implements IArquivoCNAB240DAL._consultar 
        
        Dim SQLSelect As String
    
        ' The same key values go to the SQL builder, so the parameters bound below have to match
        ' the placeholders that builder writes for these inputs.
        SQLSelect = ArquivoCNAB240DALSQL._consultarSQLSelect(CdArquivoCNAB240, CdPessoaUsuaria)
        Dim oCmdSel As New SqlCommand(SQLSelect, BDados.Conexao)

        ' A key is bound only when it is nonzero. For example, CdArquivoCNAB240 = 0 and
        ' CdPessoaUsuaria = 7 bind only @CdPessoaUsuaria.
        If CdArquivoCNAB240 <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
    
        If CdPessoaUsuaria <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
    
        Try
            Dim reader As SqlDataReader
            ' The reader is returned without being closed. The caller owns it and must close it
            ' before running another command on the same connection.
            reader = oCmdSel.ExecuteReader
            Return reader
        Catch sqlex As SqlClient.SqlException
            ' The merged message records the SQL and the values of its parameters, so a failing
            ' statement can be reproduced from the exception alone.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmdSel, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    
    End Function
    
    ''' <summary>
    ''' Binds parameters the same way as _consultar, skipping any key that is 0, but takes its SQL
    ''' from _obterSQLSelect. It also returns an open reader that the caller must close.
    ''' </summary>
    Private Function iArquivoCNAB240DAL__obter(ByRef BDados As BancoDeDados, 
                                      ByRef CdArquivoCNAB240 As Integer, 
                                      ByRef CdPessoaUsuaria As Integer)As DbDataReader _
        Implements IArquivoCNAB240DAL._obter 
        
        Dim SQLSelect As String
    
        SQLSelect = ArquivoCNAB240DALSQL._obterSQLSelect(CdArquivoCNAB240, CdPessoaUsuaria)
        Dim oCmdSel As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdArquivoCNAB240 <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
    
        If CdPessoaUsuaria <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
    
        Try
            Dim reader As SqlDataReader
            reader = oCmdSel.ExecuteReader
            Return reader
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmdSel, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    
    End Function
    
#End Region
    
    ''' <summary>
    ''' Builds the INSERT with all eight parameters declared, copies each field of the business
    ''' object into its parameter, and then runs the statement once.
    ''' </summary>
    Private Sub iArquivoCNAB240DAL__incluir(ByRef BDados As BancoDeDados, ByRef ArquivoCNAB240BO As ArquivoCNAB240BO) _
        Implements IArquivoCNAB240DAL._incluir
        Dim oCmd As DbCommand
        With BDados
            oCmd = _consultarComandoIncluir(.Conexao)
        End With

        With ArquivoCNAB240BO
            ' A key of 0 is stored as NULL rather than as 0. For example, CdAgencia = 0 sends
            ' DBNull for @Cd_Agencia.
            If .CdAgencia <> 0 Then
                oCmd.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                oCmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdArquivoCNAB240 <> 0 Then
                oCmd.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
            Else
                oCmd.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                oCmd.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                oCmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdConta <> 0 Then
                oCmd.Parameters("@Cd_Conta").Value = .CdConta
            Else
                oCmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' In Visual Basic, comparing with Nothing tests against the default value of the
            ' field's type, so a date that was never set is written as NULL.
            If .DtGeracaoArquivoCNAB240 <> Nothing Then
                oCmd.Parameters("@Dt_GeracaoArquivoCNAB240").Value = .DtGeracaoArquivoCNAB240
            Else
                oCmd.Parameters("@Dt_GeracaoArquivoCNAB240").Value = Convert.DBNull
            End If
            ' Only a field that holds DBNull becomes NULL. Any other value, including False or 0,
            ' is passed through unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                oCmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                oCmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            ' The number of affected rows is not examined. Only an exception signals failure.
            oCmd.ExecuteNonQuery()

        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, including zero and unset values
    ''' becoming NULL, but runs the UPDATE text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub iArquivoCNAB240DAL__alterar(ByRef BDados As BancoDeDados, ByRef ArquivoCNAB240BO As ArquivoCNAB240BO) _
        Implements IArquivoCNAB240DAL._alterar 

        Dim oCmd As DbCommand
        With BDados
            oCmd = _consultarComandoAtualizar(.Conexao)
        End With

        With ArquivoCNAB240BO
            If .CdAgencia <> 0 Then
                oCmd.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                oCmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdArquivoCNAB240 <> 0 Then
                oCmd.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
            Else
                oCmd.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                oCmd.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                oCmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdConta <> 0 Then
                oCmd.Parameters("@Cd_Conta").Value = .CdConta
            Else
                oCmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtGeracaoArquivoCNAB240 <> Nothing Then
                oCmd.Parameters("@Dt_GeracaoArquivoCNAB240").Value = .DtGeracaoArquivoCNAB240
            Else
                oCmd.Parameters("@Dt_GeracaoArquivoCNAB240").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                oCmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                oCmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            oCmd.ExecuteNonQuery()

        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the two keys. The command comes with both parameters already declared and is
    ''' filled in here.
    ''' </summary>
    Private Sub iArquivoCNAB240DAL__excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, 
        ByRef CdPessoaUsuaria As Integer ) _
        Implements IArquivoCNAB240DAL._excluir
        
        Dim oCmd As DbCommand
        With BDados
            oCmd = _consultarComandoExcluir(.Conexao, CdArquivoCNAB240, CdPessoaUsuaria)
        End With

            With oCmd
                ' Unlike the select methods, both keys are always bound, even when they are 0,
                ' because the DELETE command declares both parameters.
                .Parameters("@Cd_ArquivoCNAB240").Value = CdArquivoCNAB240
        
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        
            End With

            Try
                oCmd.ExecuteNonQuery()
            Catch sqlex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmd, sqlex), sqlex)
            Catch ex As Exception
                Throw ex
            End Try


    End Sub
    
    ''' <summary>
    ''' Returns whether the generated query yields a non-empty scalar for the given keys. It uses
    ''' the same bind-if-nonzero rule as the selects.
    ''' </summary>
    Private Function iArquivoCNAB240DAL__existe(ByRef BDados As BancoDeDados, 
                                       ByRef CdArquivoCNAB240 As Integer, 
                                       ByRef CdPessoaUsuaria As Integer )As Boolean _
        Implements IArquivoCNAB240DAL._existe 
        
        Dim SQLSelect As String
    
        SQLSelect = ArquivoCNAB240DALSQL._existeSQLSelect(CdArquivoCNAB240, CdPessoaUsuaria)
        Dim oCmdSel As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdArquivoCNAB240 <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
    
        If CdPessoaUsuaria <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
    
        Try
            ' ExecuteScalar gives Nothing when there are no rows. Converted to String, this
            ' compares equal to String.Empty in Visual Basic, so the method returns False. A
            ' result of 1 becomes "1", so the method returns True.
            Dim count As String = oCmdSel.ExecuteScalar()
            If Not count = String.Empty Then
                Return True
            Else
                Return False
            End If
            
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmdSel, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    
    End Function
    
    ''' <summary>
    ''' Runs the identifier query, which takes no parameters, and returns its single scalar as an
    ''' Integer.
    ''' </summary>
    Private Function iArquivoCNAB240DAL__consultarIdentificador(ByRef BDados As BancoDeDados)As Integer _
        Implements IArquivoCNAB240DAL._consultarIdentificador
        
        Dim SQLSelect As String
    
        SQLSelect = ArquivoCNAB240DALSQL._consultarSQLSelectIdentificador()
        Dim oCmdSel As New SqlCommand(SQLSelect, BDados.Conexao)
    
        Try
            Dim IdentificadorAutoIncremento As Int32
            ' The implicit conversion turns a Nothing result into 0.
            IdentificadorAutoIncremento = oCmdSel.ExecuteScalar
            Return IdentificadorAutoIncremento
            
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmdSel, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    
    End Function
    
    ''' <summary>
    ''' Returns the checksum value for the given keys as an Integer, or 0 when the database returns
    ''' NULL. Keys are bound only when nonzero.
    ''' </summary>
    Private Function iArquivoCNAB240DAL__obterNoCheckSum(ByRef BDados As BancoDeDados, 
                                      ByRef CdArquivoCNAB240 As Integer, 
                                      ByRef CdPessoaUsuaria As Integer)As Integer _
        Implements IArquivoCNAB240DAL._obterNoCheckSum 
        
        Dim SQLSelect As String
    
        SQLSelect = ArquivoCNAB240DALSQL._obterNoCheckSumSQLSelect(CdArquivoCNAB240, CdPessoaUsuaria)
        Dim oCmdSel As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdArquivoCNAB240 <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
    
        If CdPessoaUsuaria <> 0 Then
            With oCmdSel
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
    
        Try
            Dim NoCheckSum As Integer
            Dim itemObtidoCheckSum = oCmdSel.ExecuteScalar

            ' A DBNull result maps to 0. Otherwise the scalar is fetched and converted to Integer.
            If IsDBNull(itemObtidoCheckSum) Then NoCheckSum = 0 Else NoCheckSum = oCmdSel.ExecuteScalar
        
            Return NoCheckSum
            
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCmdSel, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    
    End Function
    
    
    ''' <summary>
    ''' Declares every parameter that _incluir fills, with its SQL type. The fourth argument names
    ''' the source column that each parameter maps to.
    ''' </summary>
    Private Shadows Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQLInsert As String = ArquivoCNAB240DALSQL._consultarSQLInsert()
        Dim oCmd As New SqlCommand(SQLInsert, conexao)

        oCmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")

        oCmd.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")

        oCmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        oCmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        oCmd.Parameters.Add("@Dt_GeracaoArquivoCNAB240", SqlDbType.DateTime, 10, "Dt_GeracaoArquivoCNAB240")

        ' Ic_Sincronizado is sent as a SQL bit, so the value assigned to it must be convertible to
        ' a boolean.
        oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        oCmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")

        Return oCmd
    End Function

    ''' <summary>
    ''' Declares the same eight parameters as the insert command, so _alterar can fill them with
    ''' identical code.
    ''' </summary>
    Private Shadows Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQLUpdate As String = ArquivoCNAB240DALSQL._consultarSQLUpdate()
        Dim oCmd As New SqlCommand(SQLUpdate, conexao)

        oCmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")

        oCmd.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")

        oCmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        oCmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        oCmd.Parameters.Add("@Dt_GeracaoArquivoCNAB240", SqlDbType.DateTime, 10, "Dt_GeracaoArquivoCNAB240")

        oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        oCmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")

        Return oCmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters that _excluir assigns, with the key values themselves
    ''' set by the caller afterwards.
    ''' </summary>
    Private Shadows Function _consultarComandoExcluir(ByRef conexao As DbConnection, 
                                                      ByRef CdArquivoCNAB240 As Integer, 
                                                      ByRef CdPessoaUsuaria As Integer
                                                      ) As DbCommand
        Dim SQLDelete As String = ArquivoCNAB240DALSQL._consultarSQLDelete()
        Dim oCmd As New SqlCommand(SQLDelete, conexao)

        oCmd.Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        
        Return oCmd

    End Function
    
End Class
