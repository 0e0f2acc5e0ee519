#Region "Imports"
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
#End Region

''' <summary>
''' Classe de acesso a dados da tabela Estado-Civil (SQL Server)
''' </summary>
Public Class EstadoCivilDALSqlServer
    Implements IEstadoCivilDAL

#Region "Consultar"

    ''' <summary>
    ''' Retorna um DataReader com os dados da consulta
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdEstadoCivil">Chave Primária</param>
    ''' <returns>DataReader</returns>
    ''' <remarks>Pode ser utilizado DataTable.Load para carregar em um DataTable</remarks>
    ''' 
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdEstadoCivil As Byte = Nothing) As DbDataReader Implements IEstadoCivilDAL._consultar

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._consultarSQLSelect(CdEstadoCivil)

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Parâmetros
        If CdEstadoCivil <> Nothing Then
            ' A Byte code of zero is Nothing in VB, so no @CdEstadoCivil parameter is sent for
            ' zero. The Int type holds the whole Byte range of 0 to 255.
            With cmd
                .Parameters.Add("@CdEstadoCivil", SqlDbType.Int)
                .Parameters("@CdEstadoCivil").Value = CdEstadoCivil
            End With
        End If

        ' The caller must close the returned reader. A SqlConnection cannot run another command
        ' while a reader is open unless multiple active result sets are enabled.
        Try
            ' Executa consulta
            Return cmd.ExecuteReader()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function
      
    ''' <summary>
    ''' Retorna um DataReader com os dados da consulta
    ''' </summary>
    ''' <returns>DataReader</returns>
    ''' <remarks>Pode ser utilizado DataTable.Load para carregar em um DataTable</remarks>
    ''' 
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdEstadoCivil As Byte) As System.Data.Common.DbDataReader Implements IEstadoCivilDAL._obter
        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._obterSQLSelect(CdEstadoCivil)

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Parâmetros
        If CdEstadoCivil <> Nothing Then
            ' A Byte code of zero is Nothing in VB, so no parameter is sent for zero. The Int type
            ' holds every Byte value.
            With cmd
                .Parameters.Add("@CdEstadoCivil", SqlDbType.Int)
                .Parameters("@CdEstadoCivil").Value = CdEstadoCivil
            End With
        End If


        ' The caller must close the returned reader before this connection runs another command,
        ' unless multiple active result sets are enabled.
        Try
            ' Executa consulta
            Return cmd.ExecuteReader()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function
#End Region

#Region "Manutenção"

    ''' <summary>
    ''' Inclui um novo registro
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO) Implements IEstadoCivilDAL._incluir
        
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Parametros
        With EstadoCivilBO
            ' A code equal to its type's default, zero for a number, is sent as database null
            ' rather than as zero.
            If .CdEstadoCivil <> Nothing Then
                cmd.Parameters("@Cd_EstadoCivil").Value = .CdEstadoCivil
            Else
                cmd.Parameters("@Cd_EstadoCivil").Value = Convert.DBNull
            End If
            ' Only a DBNull value on the object becomes database null here; any other value,
            ' including False, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Only Nothing becomes database null, so an empty name is stored as empty text, not as
            ' null.
            If .NmEstadoCivil IsNot Nothing Then
                cmd.Parameters("@Nm_EstadoCivil").Value = .NmEstadoCivil
            Else
                cmd.Parameters("@Nm_EstadoCivil").Value = Convert.DBNull
            End If
        End With

        ' SQL errors are rethrown as ExecuteSqlException with the original exception kept as the
        ' inner exception.
        Try
            ' Executa consulta
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Altera um registro
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO) Implements IEstadoCivilDAL._alterar
        
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        ' Parametros
        With EstadoCivilBO
            ' A default code is sent as database null, so the update only matches the intended row
            ' when a code is given.
            If .CdEstadoCivil <> Nothing Then
                cmd.Parameters("@Cd_EstadoCivil").Value = .CdEstadoCivil
            Else
                cmd.Parameters("@Cd_EstadoCivil").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmEstadoCivil IsNot Nothing Then
                cmd.Parameters("@Nm_EstadoCivil").Value = .NmEstadoCivil
            Else
                cmd.Parameters("@Nm_EstadoCivil").Value = Convert.DBNull
            End If
        End With

        Try
            ' Executa consulta
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um registro através da chave primária
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEstadoCivil As Byte) Implements IEstadoCivilDAL._excluir
        
        ' The builder only declares @Cd_EstadoCivil, and the value is set on the next line.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdEstadoCivil)

        ' Parametros
        cmd.Parameters("@Cd_EstadoCivil").Value = CdEstadoCivil

        Try
            ' Executa consulta
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
#End Region

#Region "Existe"

    ''' <summary>
    ''' Retorna se existe um registro na tabela através da chave primária
    ''' </summary>
    ''' <returns>True(verdadeiro) caso exista</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdEstadoCivil As Byte) As Boolean Implements IEstadoCivilDAL._existe

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._existeSQLSelect(CdEstadoCivil)

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Variável de retorno
        Dim scalar As String

        ' Parâmetros
        If CdEstadoCivil <> Nothing Then
            ' A code of zero sends no parameter, so the statement runs without @CdEstadoCivil.
            With cmd
                .Parameters.Add("@CdEstadoCivil", SqlDbType.Int)
                .Parameters("@CdEstadoCivil").Value = CdEstadoCivil
            End With
        End If

        Try
            ' Executa consulta
            scalar = CType(cmd.ExecuteScalar(), System.String)
            ' Se retornou dados verdadeiro
            If scalar <> String.Empty Then Return True

            ' caso contrário não existe
            Return False

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "Identificador"

    ''' <summary>
    ''' Retorna o valor de identificação do registro inserido na tabela.
    ''' </summary>
    ''' <returns>valor da identificação</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstadoCivilDAL._consultarIdentificador

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._consultarSQLSelectIdentificador()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))


        Try
            ' Executa consulta
            Return cmd.ExecuteScalar()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "Exportação"

    ''' <summary>
    ''' Retorna o total de registros para controle de exportação CheckSum
    ''' </summary>
    ''' <returns>Número Inteiro</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEstadoCivil As Byte) As Integer Implements IEstadoCivilDAL._obterNoCheckSum

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._obterNoCheckSumSQLSelect(CdEstadoCivil)

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Parâmetros
        If CdEstadoCivil <> 0 Then
            ' A code of zero sends no parameter, so the statement runs without @CdEstadoCivil.
            With cmd
                .Parameters.Add("@CdEstadoCivil", SqlDbType.Int)
                .Parameters("@CdEstadoCivil").Value = CdEstadoCivil
            End With
        End If

        Try
            ' Executa consulta
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(cmd.ExecuteScalar(), System.Int32)
            End If

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Atualiza informação de checksum pafIcC no registro
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO) Implements IEstadoCivilDAL._atualizarCheckSumDeRegistroPAF
        
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        ' Parametros
        With EstadoCivilBO
            ' A default code is sent as database null, so no record is targeted by a given code.
            If .CdEstadoCivil <> Nothing Then
                cmd.Parameters("@Cd_EstadoCivil").Value = .CdEstadoCivil
            Else
                cmd.Parameters("@Cd_EstadoCivil").Value = Convert.DBNull
            End If
        End With

        Try
            ' Executa consulta
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Atualiza informação de checksum na tabela
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstadoCivilDAL._atualizarCheckSumDeTabelaPAF
        
        ' This command has no parameters and acts on the whole table.
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ' Executa consulta
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Valida checksum na tabela
    ''' </summary>
    ''' <returns>True(verdadeiro) caso sucesso</returns>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstadoCivilDAL._validarCheckSumDeTabelaPAF
        
        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Retorno
        Dim _Retorno As Boolean = False

        Try
            ' Executa consulta
            If cmd.ExecuteScalar() = 0 Then _Retorno = True

            Return _Retorno

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Valida informação de checksum pafIcC no registro
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO) As Boolean Implements IEstadoCivilDAL._validarCheckSumDeRegistroPAF

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        ' Retorno
        Dim _Retorno As Boolean

        ' Parametros
        cmd.Parameters.Add("@Cd_EstadoCivil", SqlDbType.Int, 10, "Cd_EstadoCivil")
        With EstadoCivilBO
            ' A default code is sent as database null.
            If .CdEstadoCivil <> Nothing Then
                cmd.Parameters("@Cd_EstadoCivil").Value = .CdEstadoCivil
            Else
                cmd.Parameters("@Cd_EstadoCivil").Value = Convert.DBNull
            End If
        End With


        Try
            ' Check Sum invalido?
            If cmd.ExecuteScalar() = 0 Then _Retorno = True

            Return _Retorno

        Catch ex As SqlException
            ' Prepara uma exceção personalizada para retornar
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "TabelaPAF"

    ''' <summary>
    ''' BDados.Conexao must be a SqlConnection, or the cast throws InvalidCastException. The command
    ''' is built with no transaction assigned.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._consultarSQLInsert()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmd
            ' Parâmetros
            .Parameters.Add("@Cd_EstadoCivil", SqlDbType.Int, 10, "Cd_EstadoCivil")
            ' The source-column name only matters when the command is used with a data adapter;
            ' here values are set directly.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' A name longer than 30 characters is cut to that size when sent. Size has no effect
            ' on the Int and Bit parameters.
            .Parameters.Add("@Nm_EstadoCivil", SqlDbType.VarChar, 30, "Nm_EstadoCivil")
        End With

        ' The caller owns the returned command and must set every parameter value before executing
        ' it.
        Return cmd

    End Function

    ''' <summary>
    ''' Same parameter set as the insert command, so both are filled from the object in the same
    ''' way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._consultarSQLUpdate()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmd
            ' Parâmetros
            .Parameters.Add("@Cd_EstadoCivil", SqlDbType.Int, 10, "Cd_EstadoCivil")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' A name longer than 30 characters is cut to that size when sent.
            .Parameters.Add("@Nm_EstadoCivil", SqlDbType.VarChar, 30, "Nm_EstadoCivil")
        End With

        Return cmd

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdEstadoCivil As Byte) As DbCommand

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._consultarSQLDelete()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(conexao, SqlConnection))

        ' Parâmetros
        cmd.Parameters.Add("@Cd_EstadoCivil", SqlDbType.Int, 10, "Cd_EstadoCivil")

        Return cmd

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(conexao, SqlConnection))

        ' Parâmetros
        cmd.Parameters.Add("@Cd_EstadoCivil", SqlDbType.Int, 10, "Cd_EstadoCivil")

        Return cmd

    End Function

    ''' <summary>
    ''' Returns a command with no parameters for the table-level checksum update.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        ' SQL
        Dim sSQL As String = EstadoCivilDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        ' Cria objeto de comando
        Dim cmd As New SqlCommand(sSQL, CType(conexao, SqlConnection))

        Return cmd

    End Function

#End Region

End Class
