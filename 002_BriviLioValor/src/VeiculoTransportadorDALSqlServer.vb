' Performs SQL Server reads and writes for vehicle-carrier records behind
' IVeiculoTransportadorDAL. SQL text comes from VeiculoTransportadorDALSQL, and each method binds
' the placeholders that text expects on the caller's BancoDeDados connection. Writes start from a
' command with every parameter pre-declared by a private builder, then fill its values from a
' VeiculoTransportadorBO. Every SqlException is wrapped in ExecuteSqlException, with a message
' built from the failing command. The connection must already be open, and readers handed back
' stay tied to it until the caller closes them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member implements the interface privately, so callers can only reach them through an
''' IVeiculoTransportadorDAL reference, not through this class type.
''' </summary>
Public Class VeiculoTransportadorDALSqlServer
    Implements IVeiculoTransportadorDAL

#Region " Consulta "
    ''' <summary>
    ''' Filtered lookup: a zero code and an empty plate each mean "no filter", and the same two
    ''' arguments decide both the SQL text and which parameters get bound.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                Optional ByVal CdVeiculoTransportador As Integer = 0, _
                Optional ByVal DsPlaca As String = "") As DbDataReader Implements IVeiculoTransportadorDAL._consultar

        Dim SQL As String
        Dim Cmd As SqlCommand
        Dim Reader As SqlDataReader

        ' The SQL builder gets the same filter values, so its text must contain exactly the
        ' placeholders added below; a placeholder with no bound parameter fails at execution.
        SQL = VeiculoTransportadorDALSQL._consultarSQLSelect(CdVeiculoTransportador, DsPlaca)
        Cmd = New SqlCommand(SQL, BDados.Conexao)

        ' For an Integer, comparing with Nothing means comparing with 0, so code 0 adds no
        ' parameter and leaves that column unfiltered.
        If Not CdVeiculoTransportador = Nothing Then
            With Cmd
                .Parameters.Add("@CdVeiculoTransportador", SqlDbType.Int)
                .Parameters("@CdVeiculoTransportador").Value = CdVeiculoTransportador
            End With
        End If

        ' VB string equality treats Nothing like an empty string, so both Nothing and "" skip the
        ' plate parameter.
        If Not DsPlaca = String.Empty Then
            With Cmd
                .Parameters.Add("@Ds_Placa", SqlDbType.VarChar)
                .Parameters("@Ds_Placa").Value = DsPlaca
            End With
        End If

        Try
            ' The reader is returned open and is not disposed here; the caller must close it, and
            ' until then the connection is busy with this result set.
            Reader = Cmd.ExecuteReader
            Return Reader
        Catch ex As SqlException
            ' The wrapped exception keeps the SqlException as its inner exception, so error
            ' numbers stay available to callers.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Single-record read by code; a code of 0 binds no parameter, so the text from _obterSQLSelect
    ''' must work without it in that case.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As DbDataReader Implements IVeiculoTransportadorDAL._obter

        Dim SQL As String
        Dim Cmd As SqlCommand
        Dim Reader As SqlDataReader

        SQL = VeiculoTransportadorDALSQL._obterSQLSelect(CdVeiculoTransportador)
        Cmd = New SqlCommand(SQL, BDados.Conexao)

        If Not CdVeiculoTransportador = Nothing Then
            With Cmd
                .Parameters.Add("@CdVeiculoTransportador", SqlDbType.Int)
                .Parameters("@CdVeiculoTransportador").Value = CdVeiculoTransportador
            End With
        End If

        Try
            Reader = Cmd.ExecuteReader
            Return Reader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Inclusão "
    ''' <summary>
    ''' Insert: the builder returns a command with all twelve parameters declared, and this method
    ''' only assigns values, so every name used here must exist in the builder.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef VeiculoTransportadorBO As VeiculoTransportadorBO) Implements IVeiculoTransportadorDAL._incluir
        Dim Cmd As DbCommand
        Cmd = _consultarComandoIncluir(BDados.Conexao)

        With VeiculoTransportadorBO
            ' Integer codes use the "= Nothing" test, so 0 is stored as NULL; e.g. CdUF 0 becomes
            ' NULL, while CdUF 35 is sent as 35.
            If Not .CdUF = Nothing Then
                Cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                Cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If Not .CdVeiculoTransportador = Nothing Then
                Cmd.Parameters("@Cd_VeiculoTransportador").Value = .CdVeiculoTransportador
            Else
                Cmd.Parameters("@Cd_VeiculoTransportador").Value = Convert.DBNull
            End If
            ' Strings map Nothing to an empty string rather than NULL, so a missing plate or
            ' registration is stored as "".
            If Not IsNothing(.DsPlaca) Then
                Cmd.Parameters("@Ds_Placa").Value = .DsPlaca
            Else
                Cmd.Parameters("@Ds_Placa").Value = String.Empty
            End If
            If Not IsNothing(.DsRenavam) Then
                Cmd.Parameters("@Ds_Renavam").Value = .DsRenavam
            Else
                Cmd.Parameters("@Ds_Renavam").Value = String.Empty
            End If
            ' From here on, fields are tested with IsDBNull, so only an actual DBNull value
            ' becomes NULL; a 0 or False passes through unchanged, unlike the codes above.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPropriedade) Then
                Cmd.Parameters("@No_Propriedade").Value = .NoPropriedade
            Else
                Cmd.Parameters("@No_Propriedade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoCarroceria) Then
                Cmd.Parameters("@No_TipoCarroceria").Value = .NoTipoCarroceria
            Else
                Cmd.Parameters("@No_TipoCarroceria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRodado) Then
                Cmd.Parameters("@No_TipoRodado").Value = .NoTipoRodado
            Else
                Cmd.Parameters("@No_TipoRodado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVeiculo) Then
                Cmd.Parameters("@No_TipoVeiculo").Value = .NoTipoVeiculo
            Else
                Cmd.Parameters("@No_TipoVeiculo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtCapacidadeKg) Then
                Cmd.Parameters("@Qt_CapacidadeKg").Value = .QtCapacidadeKg
            Else
                Cmd.Parameters("@Qt_CapacidadeKg").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtCapacidadeM3) Then
                Cmd.Parameters("@Qt_CapacidadeM3").Value = .QtCapacidadeM3
            Else
                Cmd.Parameters("@Qt_CapacidadeM3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTaraKg) Then
                Cmd.Parameters("@Qt_TaraKg").Value = .QtTaraKg
            Else
                Cmd.Parameters("@Qt_TaraKg").Value = Convert.DBNull
            End If
        End With

        Try
            ' The statement runs directly on the caller's connection; any transaction or commit
            ' handling has to come from the caller's BancoDeDados setup.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Alteração "
    ''' <summary>
    ''' Update: the value mapping is identical to _incluir, including zero codes becoming NULL, so a
    ''' change to one field's rule should be made in both methods.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef VeiculoTransportadorBO As VeiculoTransportadorBO) Implements IVeiculoTransportadorDAL._alterar
        Dim Cmd As DbCommand
        ' The update builder declares the same twelve parameters as the insert builder, so the
        ' update text must reference only those names.
        Cmd = _consultarComandoAtualizar(BDados.Conexao)

        With VeiculoTransportadorBO
            If Not .CdUF = Nothing Then
                Cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                Cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If Not .CdVeiculoTransportador = Nothing Then
                Cmd.Parameters("@Cd_VeiculoTransportador").Value = .CdVeiculoTransportador
            Else
                Cmd.Parameters("@Cd_VeiculoTransportador").Value = Convert.DBNull
            End If
            If Not IsNothing(.DsPlaca) Then
                Cmd.Parameters("@Ds_Placa").Value = .DsPlaca
            Else
                Cmd.Parameters("@Ds_Placa").Value = String.Empty
            End If
            If Not IsNothing(.DsRenavam) Then
                Cmd.Parameters("@Ds_Renavam").Value = .DsRenavam
            Else
                Cmd.Parameters("@Ds_Renavam").Value = String.Empty
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPropriedade) Then
                Cmd.Parameters("@No_Propriedade").Value = .NoPropriedade
            Else
                Cmd.Parameters("@No_Propriedade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoCarroceria) Then
                Cmd.Parameters("@No_TipoCarroceria").Value = .NoTipoCarroceria
            Else
                Cmd.Parameters("@No_TipoCarroceria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRodado) Then
                Cmd.Parameters("@No_TipoRodado").Value = .NoTipoRodado
            Else
                Cmd.Parameters("@No_TipoRodado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVeiculo) Then
                Cmd.Parameters("@No_TipoVeiculo").Value = .NoTipoVeiculo
            Else
                Cmd.Parameters("@No_TipoVeiculo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtCapacidadeKg) Then
                Cmd.Parameters("@Qt_CapacidadeKg").Value = .QtCapacidadeKg
            Else
                Cmd.Parameters("@Qt_CapacidadeKg").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtCapacidadeM3) Then
                Cmd.Parameters("@Qt_CapacidadeM3").Value = .QtCapacidadeM3
            Else
                Cmd.Parameters("@Qt_CapacidadeM3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTaraKg) Then
                Cmd.Parameters("@Qt_TaraKg").Value = .QtTaraKg
            Else
                Cmd.Parameters("@Qt_TaraKg").Value = Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Exclusão "
    ''' <summary>
    ''' Delete by code: the command is built with its single parameter, and the value is assigned
    ''' afterwards.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
         ByRef CdVeiculoTransportador As Integer) Implements IVeiculoTransportadorDAL._excluir
        Dim Cmd As DbCommand
        Cmd = _consultarComandoExcluir(BDados.Conexao, CdVeiculoTransportador)

        ' Here no zero test is made, so code 0 is sent as 0, not NULL, and simply matches whatever
        ' row has that code.
        Cmd.Parameters("@Cd_VeiculoTransportador").Value = CdVeiculoTransportador

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Existe "
    ''' <summary>
    ''' Reports whether the existence query yields a non-empty first value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As Boolean Implements IVeiculoTransportadorDAL._existe
        Dim SQL As String
        Dim Cmd As SqlCommand
        Dim Existe As String

        SQL = VeiculoTransportadorDALSQL._existeSQLSelect(CdVeiculoTransportador)
        Cmd = New SqlCommand(SQL, BDados.Conexao)

        If Not CdVeiculoTransportador = Nothing Then
            With Cmd
                .Parameters.Add("@CdVeiculoTransportador", SqlDbType.Int)
                .Parameters("@CdVeiculoTransportador").Value = CdVeiculoTransportador
            End With
        End If

        Try
            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows; for example, a row returning 1 becomes "1" and yields True, while no row gives
            ' Nothing.
            Existe = CType(Cmd.ExecuteScalar, String)
            ' Because Nothing compares equal to String.Empty in VB, both "no row" and an empty
            ' string return False.
            If Not Existe = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Outros "
    ''' <summary>
    ''' Fetches a single integer from a parameterless query built by
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IVeiculoTransportadorDAL._consultarIdentificador
        Dim SQL As String
        Dim Cmd As SqlCommand

        SQL = VeiculoTransportadorDALSQL._consultarSQLSelectIdentificador()
        Cmd = New SqlCommand(SQL, BDados.Conexao)

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing and the VB conversion
            ' turns it into 0, so 0 here can mean "no rows".
            Return CType(Cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the checksum-like integer for one code, with 0 standing for both a NULL result and
    ''' no row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdVeiculoTransportador As Integer) As Integer Implements IVeiculoTransportadorDAL._obterNoCheckSum
        Dim SQL As String
        Dim Cmd As SqlCommand

        SQL = VeiculoTransportadorDALSQL._obterNoCheckSumSQLSelect(CdVeiculoTransportador)
        Cmd = New SqlCommand(SQL, BDados.Conexao)

        If Not CdVeiculoTransportador = Nothing Then
            With Cmd
                .Parameters.Add("@CdVeiculoTransportador", SqlDbType.Int)
                .Parameters("@CdVeiculoTransportador").Value = CdVeiculoTransportador
            End With
        End If

        Try
            ' The query runs once for this DBNull test and again for the value returned below, so
            ' each call makes two round trips; with no row, the second call yields Nothing, which
            ' converts to 0.
            If IsDBNull(Cmd.ExecuteScalar) Then Return 0
            Return CType(Cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Métodos Privados "
    ''' <summary>
    ''' Monta o comando utilizado para inclusão da entidade
    ''' </summary>
    ''' <returns>Objeto Cmd</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String
        Dim Cmd As SqlCommand

        SQL = VeiculoTransportadorDALSQL._consultarSQLInsert()
        Cmd = New SqlCommand(SQL, conexao)

        ' The fourth argument names a source column, which only a data adapter would use; this
        ' class always sets each Value by hand before executing.
        With Cmd.Parameters
            .Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Add("@Cd_VeiculoTransportador", SqlDbType.Int, 10, "Cd_VeiculoTransportador")
            ' For VarChar, Size caps what SqlClient sends, so a plate longer than 7 characters
            ' goes out as its first 7, and a registration is cut to 11.
            .Add("@Ds_Placa", SqlDbType.VarChar, 7, "Ds_Placa")
            .Add("@Ds_Renavam", SqlDbType.VarChar, 11, "Ds_Renavam")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Propriedade", SqlDbType.Int, 10, "No_Propriedade")
            .Add("@No_TipoCarroceria", SqlDbType.Int, 10, "No_TipoCarroceria")
            .Add("@No_TipoRodado", SqlDbType.Int, 10, "No_TipoRodado")
            .Add("@No_TipoVeiculo", SqlDbType.Int, 10, "No_TipoVeiculo")
            .Add("@Qt_CapacidadeKg", SqlDbType.Int, 10, "Qt_CapacidadeKg")
            .Add("@Qt_CapacidadeM3", SqlDbType.Int, 10, "Qt_CapacidadeM3")
            .Add("@Qt_TaraKg", SqlDbType.Int, 10, "Qt_TaraKg")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Monta o comando utilizado para atualização da entidade
    ''' </summary>
    ''' <returns>Objeto Cmd</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String
        Dim Cmd As SqlCommand

        SQL = VeiculoTransportadorDALSQL._consultarSQLUpdate()
        Cmd = New SqlCommand(SQL, conexao)

        ' These declarations must stay in step with _consultarComandoIncluir, because _alterar
        ' assigns the same twelve parameter names.
        With Cmd.Parameters
            .Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Add("@Cd_VeiculoTransportador", SqlDbType.Int, 10, "Cd_VeiculoTransportador")
            .Add("@Ds_Placa", SqlDbType.VarChar, 7, "Ds_Placa")
            .Add("@Ds_Renavam", SqlDbType.VarChar, 11, "Ds_Renavam")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Propriedade", SqlDbType.Int, 10, "No_Propriedade")
            .Add("@No_TipoCarroceria", SqlDbType.Int, 10, "No_TipoCarroceria")
            .Add("@No_TipoRodado", SqlDbType.Int, 10, "No_TipoRodado")
            .Add("@No_TipoVeiculo", SqlDbType.Int, 10, "No_TipoVeiculo")
            .Add("@Qt_CapacidadeKg", SqlDbType.Int, 10, "Qt_CapacidadeKg")
            .Add("@Qt_CapacidadeM3", SqlDbType.Int, 10, "Qt_CapacidadeM3")
            .Add("@Qt_TaraKg", SqlDbType.Int, 10, "Qt_TaraKg")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Monta o comando para exclusão da entidade
    ''' </summary>
    ''' <returns>Objeto command</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                  ByRef CdVeiculoTransportador As Integer) As DbCommand

        Dim SQL As String
        Dim Cmd As SqlCommand

        SQL = VeiculoTransportadorDALSQL._consultarSQLDelete()
        Cmd = New SqlCommand(SQL, conexao)

        ' The underscore name here must match both the delete SQL text and the name _excluir
        ' assigns; the plain "@CdVeiculoTransportador" form used by the reads is a different
        ' parameter.
        With Cmd.Parameters
            .Add("@Cd_VeiculoTransportador", SqlDbType.Int, 10, "Cd_VeiculoTransportador")
        End With

        Return Cmd
    End Function
#End Region

End Class
