' Provides SQL Server data access for the TipoImposto table. Every public method takes the SQL
' text from TipoImpostoDALSQL, runs a SqlCommand on BDados.Conexao and either returns a reader or
' scalar result or executes a write. The write and checksum methods first obtain commands from the
' private builders at the end, which declare the typed parameters, and then fill those parameters
' from a TipoImpostoBO. Every SqlException is wrapped in an ExecuteSqlException whose message is
' built by MergeSqlEParametro from the command and the error, and any other exception is rethrown.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Public Class TipoImpostoDALSqlServer : Implements ITipoImpostoDAL
#Region " ITipoImpostoDAL "
#Region " consultar "
    ''' <summary>
    ''' Consulta da tabela 'TipoImposto' com opção de da cláusula 'where' pela 
    ''' chave primária 'Cd_TipoImposto'
    ''' Caso informe o valor do parâmetro, irá fazer um where pela chave primária.
    ''' </summary>
    ''' <param name="CdTipoImposto">Parâmetro opcional, caso não seja informado, ele faz a consulta de todos.</param>
    ''' <returns>DataReader com o conteúdo retornado do Sql Server.</returns>
    ''' <remarks>Metodo de Consulta.</remarks> 
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoImposto As Integer = 0) As DbDataReader Implements ITipoImpostoDAL._consultar
        Dim sSQL As String

        ' The SQL builder receives the code, so the text can change with it. The @CdTipoImposto
        ' parameter is added only for a nonzero code, so the text returned for 0 must not
        ' reference it: 0 binds nothing and lists all rows, while 5 binds @CdTipoImposto = 5.
        sSQL = TipoImpostoDALSQL._consultarSQLSelect(CdTipoImposto)
        Dim cmd As New SqlCommand(sSQL, BDados.Conexao)

        If CdTipoImposto <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If

        Try
            ' The reader is handed back still open and the caller must close it; while it is open
            ' it keeps the connection busy for other commands.
            Return cmd.ExecuteReader

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
#Region "_obter"
   Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As DbDataReader Implements ITipoImpostoDAL._obter
      Dim sSQL As String

      sSQL = TipoImpostoDALSQL._obterSQLSelect(CdTipoImposto)
      Dim cmd As New SqlCommand(sSQL, BDados.Conexao)

      If CdTipoImposto <> 0 Then
         With cmd
            .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
            .Parameters("@CdTipoImposto").Value = CdTipoImposto
         End With
      End If

      Try
         Return cmd.ExecuteReader

      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try

   End Function
#End Region
#Region " _incluir "
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO) Implements ITipoImpostoDAL._incluir
        With TipoImpostoBO
            ' The builder only declares @Cd_TipoImposto, @Ds_TipoImposto and @Ic_Sincronizado;
            ' their values are assigned below.
            Dim com As DbCommand = _consultarComandoIncluir(BDados.Conexao)

            ' A code of 0 is sent as NULL, not 0. For example, CdTipoImposto = 0 stores NULL in
            ' the key column, which leaves any key generation to the database side.
            If .CdTipoImposto <> 0 Then com.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto Else com.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            ' A description of Nothing becomes DBNull. An empty string is still sent as an empty
            ' string.
            If Not .DsTipoImposto Is Nothing Then com.Parameters("@Ds_TipoImposto").Value = .DsTipoImposto Else com.Parameters("@Ds_TipoImposto").Value = Convert.DBNull
            ' NULL is sent only when the property itself holds DBNull; any other value is passed
            ' through unchanged.
            If Not IsDBNull(.IcSincronizado) Then com.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else com.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            Try
                ' The affected-row count is discarded, so an insert that writes nothing raises no
                ' error here.
                com.ExecuteNonQuery()

            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(com, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
#End Region
#Region " Alterar"

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO) Implements ITipoImpostoDAL._alterar
        With TipoImpostoBO
            ' This uses the same zero/Nothing/DBNull mapping as _incluir, so the update text must
            ' use the same three parameter names.
            Dim com As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

            If .CdTipoImposto <> 0 Then com.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto Else com.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            If Not .DsTipoImposto Is Nothing Then com.Parameters("@Ds_TipoImposto").Value = .DsTipoImposto Else com.Parameters("@Ds_TipoImposto").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then com.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else com.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            Try
                com.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(com, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
#End Region
#Region " Excluir "
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) Implements ITipoImpostoDAL._excluir
        ' The builder receives the code but only declares the parameter; the value is assigned on
        ' the next line.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoImposto)
        ' Unlike _incluir and _alterar, the value here is assigned without the zero check, so a
        ' code of 0 is sent as 0 rather than NULL.
        cmd.Parameters("@Cd_TipoImposto").Value = CdTipoImposto
        Try
            cmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region " Existe "
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As Boolean Implements ITipoImpostoDAL._existe
        Dim sSQL As String

        sSQL = TipoImpostoDALSQL._existeSQLSelect(CdTipoImposto)
        Dim cmd As New SqlCommand(sSQL, BDados.Conexao)

        If CdTipoImposto <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If

        Try
            ' The scalar is converted to String. With no rows ExecuteScalar gives Nothing, which
            ' VB compares as equal to String.Empty, so the method returns False. A returned value
            ' such as 3 becomes "3" and yields True.
            Dim oRetorno As String = cmd.ExecuteScalar

            If oRetorno <> String.Empty Then
                Return True
            End If
            Return False

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region " ConsultarIdentificador "
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoImpostoDAL._consultarIdentificador
      Dim sSQL As String

      sSQL = TipoImpostoDALSQL._consultarSQLSelectIdentificador()

      Dim cmd As New SqlCommand(sSQL, BDados.Conexao)

      Try
         ' If the query returns no row, the Nothing scalar is turned into 0 by CInt.
         Return CInt(cmd.ExecuteScalar)

      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try
   End Function
#End Region
#Region " _obterNoCheckSum "
   Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As Integer Implements ITipoImpostoDAL._obterNoCheckSum
      Dim sSQL As String = TipoImpostoDALSQL._obterNoCheckSumSQLSelect(CdTipoImposto)

      Dim cmd As New SqlCommand(sSQL, BDados.Conexao)

      If CdTipoImposto <> 0 Then
         With cmd
            .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
            .Parameters("@CdTipoImposto").Value = CdTipoImposto
         End With
      End If

      Try
         ' The query runs once to test for NULL and a second time to fetch the value, so it
         ' reaches the database twice. A NULL result comes back as 0, and any other value is
         ' converted implicitly to Integer.
         If IsDBNull(cmd.ExecuteScalar) Then
            Return 0
         Else
            Return cmd.ExecuteScalar
         End If

      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try
   End Function
#End Region
#Region " _atualizarCheckSumDeRegistroPAF "
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO) Implements ITipoImpostoDAL._atualizarCheckSumDeRegistroPAF
      With TipoImpostoBO
         Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

         ' A code of 0 is sent as NULL, matching the key mapping in _incluir.
         If .CdTipoImposto <> 0 Then cmd.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto Else cmd.Parameters("@Cd_TipoImposto").Value = Convert.DBNull

         Try
            cmd.ExecuteNonQuery()
         Catch sqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
         Catch ex As Exception
            Throw ex
         End Try
      End With
   End Sub
#End Region
#Region " _atualizarCheckSumDeTabelaPAF "
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoImpostoDAL._atualizarCheckSumDeTabelaPAF

      ' The table-level command has no parameters, so it acts on the whole table rather than on
      ' one record.
      Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


      Try
         cmd.ExecuteNonQuery()
      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub
#End Region
#Region " _validarCheckSumDeTabelaPAF "
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoImpostoDAL._validarCheckSumDeTabelaPAF
      Dim sSQL As String = TipoImpostoDALSQL._selectValidarCheckSumDeTabelaPAFSQL

      Dim cmd As New SqlCommand(sSQL, BDados.Conexao)
      Dim resultado As Boolean = False

      Try
         ' The method returns True only when the scalar equals 0. For example, a result of 2
         ' leaves resultado False.
         If cmd.ExecuteScalar = 0 Then
            resultado = True
         End If
         Return resultado
      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try
   End Function
#End Region
#Region " _validarCheckSumDeRegistroPAF "
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO) As Boolean Implements ITipoImpostoDAL._validarCheckSumDeRegistroPAF
      Dim sSQL As String = TipoImpostoDALSQL._selectValidarCheckSumDeRegistroPAFSQL

      Dim cmd As New SqlCommand(sSQL, BDados.Conexao)
      ' The parameter is declared inline here instead of through a builder, with the same type,
      ' size and source column as the builders use.
      cmd.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")

      With TipoImpostoBO
         If .CdTipoImposto <> 0 Then cmd.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto Else cmd.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
      End With
      ' An uninitialized Boolean starts as False, so any scalar other than 0 returns False.
      Dim resultado As Boolean
      Try
         If cmd.ExecuteScalar = 0 Then
            resultado = True
         End If
         Return resultado
      Catch sqlEx As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlEx), sqlEx)
      Catch ex As Exception
         Throw ex
      End Try
   End Function
#End Region

#End Region

#Region " Construção do command "
    ''' <summary>
    ''' The builders at the end only create the command and declare the parameters. The calling
    ''' method then assigns the values and executes the command, so parameter names here must match
    ''' the SQL text from TipoImpostoDALSQL.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String

        sSQL = TipoImpostoDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sSQL, conexao)

        With cmd
            .Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
            .Parameters.Add("@Ds_TipoImposto", SqlDbType.VarChar, 20, "Ds_TipoImposto")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' This declares the same three parameters with the same types as the insert builder, so
    ''' _alterar can fill them the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String = TipoImpostoDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(sSQL, conexao)

        With cmd
            .Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
            .Parameters.Add("@Ds_TipoImposto", SqlDbType.VarChar, 20, "Ds_TipoImposto")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoImposto As Integer) As DbCommand
        Dim sSQL As String = TipoImpostoDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(sSQL, conexao)
        With cmd
            .Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
        End With

        Return cmd
    End Function

   ''' <summary>
   ''' This declares the key parameter for the per-record checksum update;
   ''' _atualizarCheckSumDeRegistroPAF fills it from the business object.
   ''' </summary>
   Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
      Dim sSQL As String = TipoImpostoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

      Dim cmd As New SqlCommand(sSQL, conexao)

         With cmd
            .Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
         End With

      Return cmd
   End Function

   ''' <summary>
   ''' The command is returned without any parameters, so the table-level SQL text must not
   ''' reference any.
   ''' </summary>
   Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
      Dim sSQL As String = TipoImpostoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

      Dim cmd As New SqlCommand(sSQL, conexao)

      Return cmd
   End Function

#End Region

End Class
