' Runs the Funcao table's SQL Server data access behind IFuncaoDAL: each method fetches its SQL
' text from FuncaoDALSQL, builds a SqlCommand on the connection carried by BancoDeDados, binds
' parameters and executes it. Insert, update, delete and row-checksum updates use private builder
' methods that declare parameters without values, and the public method then fills the values from
' FuncaoBO or the key. Every command catches SqlException and rethrows it as ExecuteSqlException,
' with the SQL text and parameter values merged into the message. Readers, scalars and non-queries
' all run on the caller's connection, so it must already be open.
Imports BriviLio.Valor.Comum

Public Class FuncaoDALSqlServer
  Implements IFuncaoDAL

#Region "Metodos Privados"


  ''' <summary>
  ''' Declares one parameter per column of the insert, each with a SqlDbType, a size and a
  ''' SourceColumn mapping; values are left unset for _incluir to assign.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim cmm As Data.SqlClient.SqlCommand

    Dim SQL As String = FuncaoDALSQL._consultarSQLInsert()

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

    cmm.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
    cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmm.Parameters.Add("@Nm_Funcao", SqlDbType.VarChar, 40, "Nm_Funcao")
    cmm.Parameters.Add("@Tx_AdicionalPericulosidade", SqlDbType.Decimal, 15, "Tx_AdicionalPericulosidade")
    cmm.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")

    Return cmm

  End Function

  ''' <summary>
  ''' Declares the same five parameters as the insert builder, so _incluir and _alterar can share
  ''' the same value-binding logic.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim cmm As Data.SqlClient.SqlCommand

    Dim SQL As String = FuncaoDALSQL._consultarSQLUpdate()

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

    cmm.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
    cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    cmm.Parameters.Add("@Nm_Funcao", SqlDbType.VarChar, 40, "Nm_Funcao")
    cmm.Parameters.Add("@Tx_AdicionalPericulosidade", SqlDbType.Decimal, 15, "Tx_AdicionalPericulosidade")
    cmm.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")

    Return cmm

  End Function

  Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                            ByRef CdFuncao As Integer) As Common.DbCommand

    Dim cmm As Data.SqlClient.SqlCommand

    Dim SQL As String = FuncaoDALSQL._consultarSQLDelete()

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(conexao, Data.SqlClient.SqlConnection))
    cmm.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")

    Return cmm

  End Function

  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim cmm As Data.SqlClient.SqlCommand

    Dim SQL As String = FuncaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

    cmm.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")

    Return cmm

  End Function

  ''' <summary>
  ''' The table-level checksum statement takes no parameters, so the command is returned as soon as
  ''' it is built.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim cmm As Common.DbCommand

    Dim SQL As String = FuncaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

    Return cmm

  End Function

  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncao As Integer = 0) As Common.DbDataReader Implements IFuncaoDAL._consultar

    Dim SQL As String = FuncaoDALSQL._consultarSQLSelect(CdFuncao)

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

    If CdFuncao <> 0 Then
      With cmm
        .Parameters.Add("@CdFuncao", SqlDbType.Int)
        .Parameters("@CdFuncao").Value = CdFuncao
      End With
    End If

    ' A SqlException becomes an ExecuteSqlException carrying the SQL text and parameters, with the
    ' original kept as the inner exception; any other exception is thrown again.
    Try
      Return cmm.ExecuteReader()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Looks up rows by name text and returns an open reader for the caller to close.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef NmFuncao As String) As Common.DbDataReader Implements IFuncaoDAL._obter

    Dim SQL As String
    Dim cmm As Data.SqlClient.SqlCommand

    SQL = FuncaoDALSQL._obterSQLSelect(NmFuncao)

    cmm = New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

    ' In Visual Basic both Nothing and "" compare equal to "", so either one skips the parameter.
    If NmFuncao <> "" Then
      With cmm
        .Parameters.Add("@NmFuncao", SqlDbType.VarChar)
        ' The name is wrapped in % wildcards, so "Aux" is sent as "%Aux%", a pattern that matches
        ' any name containing that text.
        .Parameters("@NmFuncao").Value = "%" & NmFuncao & "%"
      End With
    End If

    Try
      Return cmm.ExecuteReader()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Inserts one row from FuncaoBO. A code of 0 is sent as NULL instead of 0; each other field is
  ''' sent as NULL only when it is Nothing (the name) or DBNull.Value.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO) Implements IFuncaoDAL._incluir

    Dim cmm As Common.DbCommand
    cmm = Me._consultarComandoIncluir(BDados.Conexao)

    With FuncaoBO
      If .CdFuncao <> 0 THEN
        cmm.Parameters("@Cd_Funcao").Value = .CdFuncao
      Else
        cmm.Parameters("@Cd_Funcao").Value = System.Convert.DBNull
      End if

      If Not IsDBNull(.IcSincronizado) Then
        cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmm.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
      End If

      If Not .NmFuncao Is Nothing Then
        cmm.Parameters("@Nm_Funcao").Value = .NmFuncao
      Else
        cmm.Parameters("@Nm_Funcao").Value = System.Convert.DBNull
      End If

      If Not IsDBNull(.TxAdicionalPericulosidade) Then
        cmm.Parameters("@Tx_AdicionalPericulosidade").Value = .TxAdicionalPericulosidade
      Else
        cmm.Parameters("@Tx_AdicionalPericulosidade").Value = System.Convert.DBNull
      End If

      If Not IsDBNull(.VlSalario) Then
        cmm.Parameters("@Vl_Salario").Value = .VlSalario
      Else
        cmm.Parameters("@Vl_Salario").Value = System.Convert.DBNull
      End If

    End With

    Try
      cmm.ExecuteNonQuery()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Sub

  ''' <summary>
  ''' Updates a row from FuncaoBO using the same binding rules as _incluir: code 0 and Nothing or
  ''' DBNull.Value fields become NULL.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO) Implements IFuncaoDAL._alterar

    Dim cmm As Common.DbCommand
    cmm = Me._consultarComandoAtualizar(BDados.Conexao)

    With FuncaoBO
      If .CdFuncao <> 0 THEN
        cmm.Parameters("@Cd_Funcao").Value = .CdFuncao
      Else
        cmm.Parameters("@Cd_Funcao").Value = System.Convert.DBNull
      End if

      If Not IsDBNull(.IcSincronizado) Then
        cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmm.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
      End If

      If Not .NmFuncao Is Nothing Then
        cmm.Parameters("@Nm_Funcao").Value = .NmFuncao
      Else
        cmm.Parameters("@Nm_Funcao").Value = System.Convert.DBNull
      End If

      If Not IsDBNull(.TxAdicionalPericulosidade) Then
        cmm.Parameters("@Tx_AdicionalPericulosidade").Value = .TxAdicionalPericulosidade
      Else
        cmm.Parameters("@Tx_AdicionalPericulosidade").Value = System.Convert.DBNull
      End If

      If Not IsDBNull(.VlSalario) Then
        cmm.Parameters("@Vl_Salario").Value = .VlSalario
      Else
        cmm.Parameters("@Vl_Salario").Value = System.Convert.DBNull
      End If

    End With

    Try
      cmm.ExecuteNonQuery()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Sub

  ''' <summary>
  ''' Deletes the row with the given code.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer) Implements IFuncaoDAL._excluir

    Dim cmm As Common.DbCommand
    cmm = Me._consultarComandoExcluir(BDados.Conexao, CdFuncao)

    ' The code is assigned as given, with no mapping of 0 to NULL as in _incluir and _alterar.
    cmm.Parameters("@Cd_Funcao").Value = CdFuncao

    Try
      cmm.ExecuteNonQuery()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Sub

  ''' <summary>
  ''' Reports whether the query returns a value: ExecuteScalar reads the first column of the first
  ''' row.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer) As Boolean Implements IFuncaoDAL._existe

    Dim SQL As String = FuncaoDALSQL._existeSQLSelect(CdFuncao)

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
    Dim retorno As String

    If CdFuncao <> 0 Then
      With cmm
        .Parameters.Add("@CdFuncao", SqlDbType.Int)
        .Parameters("@CdFuncao").Value = CdFuncao
      End With
    End If

    Try
      ' When there is no row, ExecuteScalar returns Nothing and CStr turns it into "", so the
      ' method returns False; any non-empty text returns True.
      retorno = CStr(cmm.ExecuteScalar())
      If retorno <> String.Empty Then
        Return True
      End If
      Return False
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Returns the scalar result of the identifier query as an Integer; if no row comes back,
  ''' CInt(Nothing) gives 0.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFuncaoDAL._consultarIdentificador

    Dim SQL As String = FuncaoDALSQL._consultarSQLSelectIdentificador()

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

    Try
      Return CInt(cmm.ExecuteScalar())
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Reads the stored checksum number for one code and returns 0 when the column is NULL.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer) As Integer Implements IFuncaoDAL._obterNoCheckSum

    Dim SQL As String = FuncaoDALSQL._obterNoCheckSumSQLSelect(CdFuncao)

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

    If CdFuncao <> 0 Then
      With cmm
        .Parameters.Add("@CdFuncao", SqlDbType.Int)
        .Parameters("@CdFuncao").Value = CdFuncao
      End With
    End If

    Try
      ' The query runs once to test for DBNull and again to convert the value, so it is executed
      ' twice on the success path. For example, a NULL result returns 0, and 12345 returns 12345.
      If IsDBNull(cmm.ExecuteScalar()) Then
        Return 0
      End If
      Return CInt(cmm.ExecuteScalar())
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Recomputes the stored checksum for the row whose code is in FuncaoBO; code 0 is sent as NULL.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                              ByRef FuncaoBO As FuncaoBO) Implements IFuncaoDAL._atualizarCheckSumDeRegistroPAF

    Dim cmm As Common.DbCommand
    cmm = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
    With FuncaoBO

      If .CdFuncao <> 0 THEN
        cmm.Parameters("@Cd_Funcao").Value = .CdFuncao
      Else
        cmm.Parameters("@Cd_Funcao").Value = System.Convert.DBNull
      End if

    End With

    Try
      cmm.ExecuteNonQuery()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Sub

  ''' <summary>
  ''' Runs the table-level checksum update, which needs no input.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFuncaoDAL._atualizarCheckSumDeTabelaPAF

    Dim cmm As Common.DbCommand
    cmm = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      cmm.ExecuteNonQuery()
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Sub

  ''' <summary>
  ''' Returns True only when the validation query's scalar equals 0, so any other value marks the
  ''' table as invalid.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFuncaoDAL._validarCheckSumDeTabelaPAF

    Dim SQL As String = FuncaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
    Dim valido As Boolean = False

    Try
      ' The comparison between Object and 0 is resolved at run time.
      If cmm.ExecuteScalar() = 0 Then
        valido = True
      End If
      Return valido
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

  ''' <summary>
  ''' Checks one row's checksum, keyed by FuncaoBO.CdFuncao, with code 0 sent as NULL; the result is
  ''' True only when the scalar equals 0.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                 ByRef FuncaoBO As FuncaoBO) As Boolean Implements IFuncaoDAL._validarCheckSumDeRegistroPAF

    Dim SQL As String = FuncaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

    Dim cmm As New Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
    ' Boolean starts as False, so valido stays False unless the scalar equals 0.
    Dim valido As Boolean

    ' This command declares its parameter inline instead of using a builder method, with the same
    ' type, size and source column as the builders.
    cmm.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")

    With FuncaoBO

      If .CdFuncao <> 0 Then
        cmm.Parameters("@Cd_Funcao").Value = .CdFuncao
      Else
        cmm.Parameters("@Cd_Funcao").Value = System.Convert.DBNull
      End If

    End With

    Try
      If cmm.ExecuteScalar() = 0 Then
        valido = True
      End If
      Return valido
    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
    Catch erro As System.Exception
      Throw erro
    End Try

  End Function

#End Region

End Class
