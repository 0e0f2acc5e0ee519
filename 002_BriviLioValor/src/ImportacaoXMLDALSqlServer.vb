' Reads and writes import records in SQL Server, keyed by a user code and a DsChaveNfe key, behind
' the IImportacaoXMLDAL interface. Query methods get their SQL text from ImportacaoXMLDALSQL,
' built from the same arguments, and add only the parameters whose arguments carry a value. Write
' methods first get a command with every parameter declared from a private builder, then fill each
' value or DBNull. Every command runs on BDados.Conexao; nothing here opens, closes or begins a
' transaction on it. Each executing method wraps a SqlException in ExecuteSqlException and
' rethrows any other exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Stateless: no fields, so each call builds a fresh SqlCommand and shares nothing with other calls
''' except the caller's connection.
''' </summary>
Public Class ImportacaoXMLDALSqlServer
    Implements IImportacaoXMLDAL

#Region "Consultas"
    ''' <summary>
    ''' Returns rows filtered by whichever optional arguments are given. An argument left at its
    ''' default adds no parameter, so a call with only BDados passes no parameters at all.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaRemetente As Integer = 0, _
                                       Optional CdPessoaUsuaria As Integer = 0, _
                                       Optional DsChaveNfe As String = "", _
                                       Optional DtEmissaoInicial As Date = Nothing, Optional DtEmissaoFinal As Date = Nothing, Optional NoNota As Integer = Nothing) As DbDataReader _
        Implements IImportacaoXMLDAL._consultar

        ' Each placeholder in this SQL text needs a matching parameter below, and each test below
        ' decides whether one is added. A filter added in the builder therefore needs a matching
        ' test here.
        Dim sql As String = ImportacaoXMLDALSQL._consultarSQLSelect(CdPessoaRemetente, CdPessoaUsuaria, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, NoNota)
        Dim comm As New SqlCommand(sql, BDados.Conexao)

        ' For an Integer, Nothing is 0, so this test reads as "not zero". CdPessoaRemetente = 0 is
        ' treated as "no filter", and a real code of 0 cannot be searched for.
        If CdPessoaRemetente <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaRemetente", SqlDbType.Int)
                .Parameters("@CdPessoaRemetente").Value = CdPessoaRemetente
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' DsChaveNfe must not be Nothing, or Trim throws. The trimmed text is only used for the
        ' emptiness test; the untrimmed value is what gets sent.
        If DsChaveNfe.Trim <> "" Then
            With comm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        ' The range is applied only when both ends are set. A Date that is Nothing equals
        ' Date.MinValue, so passing only DtEmissaoInicial adds neither parameter. `And` evaluates
        ' both sides, which is harmless here.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            With comm
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If

        ' NoNota defaults to Nothing, which for Integer is 0, so note number 0 means "no filter".
        If NoNota <> Nothing Then
            With comm
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' The reader is returned still open on the shared connection. The caller must read and
            ' close it before running another command on that connection.
            Return comm.ExecuteReader

        Catch SqlErr As SqlException
            ' The new exception carries text merged from the command and the SQL error, and keeps
            ' the original as its inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Same filtering rules as _consultar, limited to the user code and key. A user code of 0 or a
    ''' blank key leaves that parameter out.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As DbDataReader Implements IImportacaoXMLDAL._obter
        Dim sql As String = ImportacaoXMLDALSQL._obterSQLSelect(CdPessoaUsuaria, DsChaveNfe)
        Dim comm As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNfe.Trim <> "" Then
            With comm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        Try
            Return comm.ExecuteReader

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try

    End Function
#End Region

#Region "Persistência"
    ''' <summary>
    ''' Inserts one record. Parameters are declared by _consultarComandoIncluir and filled here, one
    ''' per property. An "empty" property value is stored as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO) Implements IImportacaoXMLDAL._incluir
        Dim comm As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ImportacaoXMLBO
            ' Integer codes use "<> Nothing", meaning non-zero: CdPessoaRemetente = 0 is written
            ' as NULL, and 15 is written as 15.
            If .CdPessoaRemetente <> Nothing Then
                comm.Parameters("@Cd_PessoaRemetente").Value = .CdPessoaRemetente
            Else
                comm.Parameters("@Cd_PessoaRemetente").Value = Convert.DBNull
            End If

            If .CdPessoaTransportador <> Nothing Then
                comm.Parameters("@Cd_PessoaTransportador").Value = .CdPessoaTransportador
            Else
                comm.Parameters("@Cd_PessoaTransportador").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' VB compares Nothing equal to String.Empty, so both a Nothing key and a "" key become
            ' NULL.
            If .DsChaveNfe <> String.Empty Then
                comm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                comm.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If

            ' A DtEmissao left at Date.MinValue (the default Date) is written as NULL.
            If .DtEmissao <> Nothing Then
                comm.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                comm.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            ' These three use IsDBNull instead of a default-value test. A value of 0 or False is
            ' therefore sent as is, and only an actual DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNota) Then
                comm.Parameters("@No_Nota").Value = .NoNota
            Else
                comm.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                comm.Parameters("@Vl_Total").Value = .VlTotal
            Else
                comm.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so an insert that affects no row raises nothing
            ' here.
            comm.ExecuteNonQuery()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Uses exactly the same value mapping as _incluir. The update text from _consultarSQLUpdate
    ''' decides which row the values reach, and an update that matches no row is not reported.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO) Implements IImportacaoXMLDAL._alterar
        Dim comm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ImportacaoXMLBO
            If .CdPessoaRemetente <> Nothing Then
                comm.Parameters("@Cd_PessoaRemetente").Value = .CdPessoaRemetente
            Else
                comm.Parameters("@Cd_PessoaRemetente").Value = Convert.DBNull
            End If

            If .CdPessoaTransportador <> Nothing Then
                comm.Parameters("@Cd_PessoaTransportador").Value = .CdPessoaTransportador
            Else
                comm.Parameters("@Cd_PessoaTransportador").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsChaveNfe <> String.Empty Then
                comm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                comm.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If

            If .DtEmissao <> Nothing Then
                comm.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                comm.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNota) Then
                comm.Parameters("@No_Nota").Value = .NoNota
            Else
                comm.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                comm.Parameters("@Vl_Total").Value = .VlTotal
            Else
                comm.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With

        Try
            comm.ExecuteNonQuery()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Deletes by user code and key. Both values are assigned directly, with no zero or empty test.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) Implements IImportacaoXMLDAL._excluir

        Dim comm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsChaveNfe)

        ' Unlike _incluir, a user code of 0 is sent as 0 rather than NULL, and a Nothing key is
        ' assigned as Nothing.
        comm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        comm.Parameters("@Ds_ChaveNfe").Value = DsChaveNfe


        Try
            comm.ExecuteNonQuery()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub
#End Region

#Region "Validações"
    ''' <summary>
    ''' Returns True when the lookup yields a non-empty string in its first column of the first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As Boolean Implements IImportacaoXMLDAL._existe
        Dim sql As String = ImportacaoXMLDALSQL._existeSQLSelect(CdPessoaUsuaria, DsChaveNfe)
        Dim comm As New SqlCommand(sql, BDados.Conexao)
        Dim DsChaveNfeResp As String

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNfe.Trim <> "" Then
            With comm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        Try
            ' With no row, ExecuteScalar gives Nothing. VB compares Nothing equal to String.Empty,
            ' so that case returns False.
            DsChaveNfeResp = comm.ExecuteScalar()
            If DsChaveNfeResp <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region

#Region "Propriedades da tabela"
    ''' <summary>
    ''' Runs a parameterless scalar query and returns its result converted implicitly to Integer.
    ''' There is no DBNull handling here, unlike _obterNoCheckSum.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IImportacaoXMLDAL._consultarIdentificador
        Dim sql As String = ImportacaoXMLDALSQL._consultarSQLSelectIdentificador()
        Dim comm As New SqlCommand(sql, BDados.Conexao)

        Try
            Return comm.ExecuteScalar()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region

#Region "Identificador"
    ''' <summary>
    ''' Returns the stored checksum number for one user code and key, with 0 standing in for a
    ''' DBNull result.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As Integer Implements IImportacaoXMLDAL._obterNoCheckSum
        Dim sql As String = ImportacaoXMLDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsChaveNfe)
        Dim comm As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNfe.Trim <> "" Then
            With comm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        Try
            ' The query runs twice: the first result only decides the DBNull case, and the second
            ' result is the one returned. With no row, both give Nothing, which converts to 0.
            If IsDBNull(comm.ExecuteScalar) Then
                Return 0
            Else
                Return comm.ExecuteScalar
            End If

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Function


    ''' <summary>
    ''' Recomputes the checksum of one record, identified by the BO's user code and key. The update
    ''' text comes from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO) Implements IImportacaoXMLDAL._atualizarCheckSumDeRegistroPAF
        Dim comm As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ImportacaoXMLBO
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL here, so an empty key is sent as "". This differs from
            ' _incluir, which stores "" as NULL.
            If .DsChaveNfe IsNot Nothing Then
                comm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                comm.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
        End With

        Try
            comm.ExecuteNonQuery()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which has no parameters. It is paired with
    ''' _validarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IImportacaoXMLDAL._atualizarCheckSumDeTabelaPAF
        Dim comm As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comm.ExecuteNonQuery()

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Valid means the check query returns 0. Any other scalar value leaves retorno at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IImportacaoXMLDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ImportacaoXMLDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comm As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean = False
        Try
            ' The Object result is compared to 0 by late binding. A result of 0 (for example, 0
            ' mismatching rows) yields True.
            If comm.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno
        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum. True only when the scalar result is 0, otherwise retorno keeps
    ''' its default False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO) As Boolean Implements IImportacaoXMLDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ImportacaoXMLDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comm As New SqlCommand(sql, BDados.Conexao)

        Dim retorno As Boolean
        With ImportacaoXMLBO
            ' Parameters are added only when the BO has a value, using the underscored names, not
            ' the @CdPessoaUsuaria style used by the query methods. If a value is absent, the
            ' parameter is omitted rather than sent as NULL.
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

            If .DsChaveNfe IsNot Nothing Then
                comm.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar)
                comm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            End If
        End With

        Try
            If comm.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch SqlErr As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comm, SqlErr), SqlErr)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region

#Region "Métodos PRIVADOS"
    ''' <summary>
    ''' Declares every insert parameter with a type, a size and a source column name, leaving values
    ''' unset for _incluir to fill. Names must match the placeholders in _consultarSQLInsert,
    ''' because _incluir looks them up by name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImportacaoXMLDALSQL._consultarSQLInsert()
        Dim comm As New SqlCommand(sql, conexao)
        With comm
            .Parameters.Add("@Cd_PessoaRemetente", SqlDbType.Int, 10, "Cd_PessoaRemetente")
            .Parameters.Add("@Cd_PessoaTransportador", SqlDbType.Int, 10, "Cd_PessoaTransportador")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
            .Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Same parameter set as the insert builder, paired with the update text. _alterar relies on
    ''' these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImportacaoXMLDALSQL._consultarSQLUpdate()
        Dim comm As New SqlCommand(sql, conexao)
        With comm
            .Parameters.Add("@Cd_PessoaRemetente", SqlDbType.Int, 10, "Cd_PessoaRemetente")
            .Parameters.Add("@Cd_PessoaTransportador", SqlDbType.Int, 10, "Cd_PessoaTransportador")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
            .Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Declares the two delete parameters. The two value arguments are not read here; _excluir
    ''' assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As DbCommand
        Dim sql As String = ImportacaoXMLDALSQL._consultarSQLDelete()
        Dim comm As New SqlCommand(sql, conexao)
        With comm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Declares the user code and key parameters that _atualizarCheckSumDeRegistroPAF fills before
    ''' executing.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImportacaoXMLDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comm As New SqlCommand(sql, conexao)
        With comm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Wraps the table checksum update text in a command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImportacaoXMLDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comm As New SqlCommand(sql, conexao)
        Return comm
    End Function

#End Region


End Class
