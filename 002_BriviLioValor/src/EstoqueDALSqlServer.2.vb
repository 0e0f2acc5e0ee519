' Reads and writes stock rows in SQL Server, keyed by CdPessoaUsuaria, CdProduto, CdTipoKardex and
' DtMovimento. The read methods get their SQL text from EstoqueDALSQL, passing it the same key
' values. They then add a typed parameter only for each key that is not VB's default (0 for the
' integers, DateTime.MinValue for the date), so the text and the parameter set stay in step. The
' write methods take a command with a fixed parameter list from one of the private
' _consultarComando* helpers and fill every slot before executing. Each command runs on
' BDados.Conexao, and each SqlException is rethrown as an ExecuteSqlException built from the
' failing command.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class EstoqueDALSqlServer
    Implements IEstoqueDAL

    ''' <summary>
    ''' Returns a reader over the rows that match whichever keys are given. Each Optional key
    ''' defaults to Nothing, so leaving it out is the same as passing 0 (or DateTime.MinValue): no
    ''' parameter is added for it. The reader is returned still open. The caller must read it and
    ''' close it, and the connection stays busy until then.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdProduto As Integer = Nothing, Optional CdTipoKardex As Integer = Nothing, Optional DtMovimento As DateTime = Nothing) As Data.Common.DbDataReader Implements IEstoqueDAL._consultar
        Dim SQL As String = EstoqueDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        ' In VB, comparing an Integer with Nothing tests for 0, so a key of 0 cannot act as a
        ' filter. For example, CdProduto = 0 adds no @CdProduto parameter. If the SQL text built
        ' above names a parameter that is not added here, SQL Server rejects the command.
        If Not (CdPessoaUsuaria = Nothing) Then
            With sc
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With sc
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (CdTipoKardex = Nothing) Then
            With sc
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        ' Nothing for a DateTime is DateTime.MinValue. Skipping that value also keeps it away from
        ' SqlDbType.DateTime, whose range cannot hold it.
        If Not (DtMovimento = Nothing) Then
            With sc
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        Try
            Return sc.ExecuteReader()
        Catch ex As SqlException
            ' SQL errors are wrapped with text built from the command and the original error, and
            ' the SqlException stays as the inner exception. Any other exception is rethrown.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Same parameter rules as _consultar, but all four keys are required and the text comes from
    ''' _obterSQLSelect. A zero key still adds no parameter, even though the caller had to pass it.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdTipoKardex As Integer, ByRef DtMovimento As DateTime) As Data.Common.DbDataReader Implements IEstoqueDAL._obter
        Dim SQL As String = EstoqueDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        If Not (CdPessoaUsuaria = Nothing) Then
            With sc
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With sc
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (CdTipoKardex = Nothing) Then
            With sc
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        If Not (DtMovimento = Nothing) Then
            With sc
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        Try
            Return sc.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Inserts one stock row from EstoqueBO using the command from _consultarComandoIncluir. All
    ''' twelve declared parameters are given a value or DBNull.Value before execution, because a
    ''' parameter left without a value makes SqlClient fail the command.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueBO As EstoqueBO) Implements IEstoqueDAL._incluir
        Dim sc As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With EstoqueBO
            ' Each of the four key fields is compared with Nothing. A key equal to its type's
            ' default, such as CdProduto = 0, is therefore stored as SQL NULL, not 0.
            If (.CdPessoaUsuaria <> Nothing) Then
                sc.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sc.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If (.CdProduto <> Nothing) Then
                sc.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sc.Parameters("@Cd_Produto").Value = DBNull.Value
            End If
            If (.CdTipoKardex <> Nothing) Then
                sc.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                sc.Parameters("@Cd_TipoKardex").Value = DBNull.Value
            End If
            If (.DtMovimento <> Nothing) Then
                sc.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                sc.Parameters("@Dt_Movimento").Value = DBNull.Value
            End If
            ' The quantity, value and flag fields use IsDBNull, not a comparison with Nothing. A 0
            ' quantity or a False flag is therefore still sent as a value, and only a field
            ' holding DBNull becomes NULL.
            If (Not IsDBNull(.IcSincronizado)) Then
                sc.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sc.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEntradas)) Then
                sc.Parameters("@Qt_Entradas").Value = .QtEntradas
            Else
                sc.Parameters("@Qt_Entradas").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEstoqueFinal)) Then
                sc.Parameters("@Qt_EstoqueFinal").Value = .QtEstoqueFinal
            Else
                sc.Parameters("@Qt_EstoqueFinal").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEstoqueInicial)) Then
                sc.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                sc.Parameters("@Qt_EstoqueInicial").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtSaidas)) Then
                sc.Parameters("@Qt_Saidas").Value = .QtSaidas
            Else
                sc.Parameters("@Qt_Saidas").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioEntrada)) Then
                sc.Parameters("@Vl_CustoMedioEntrada").Value = .VlCustoMedioEntrada
            Else
                sc.Parameters("@Vl_CustoMedioEntrada").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioFinal)) Then
                sc.Parameters("@Vl_CustoMedioFinal").Value = .VlCustoMedioFinal
            Else
                sc.Parameters("@Vl_CustoMedioFinal").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioInicial)) Then
                sc.Parameters("@Vl_CustoMedioInicial").Value = .VlCustoMedioInicial
            Else
                sc.Parameters("@Vl_CustoMedioInicial").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count is discarded. Success means only that SQL Server raised no
            ' error.
            sc.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Updates a stock row from EstoqueBO using the same fill rules as _incluir: default keys
    ''' become NULL, and only DBNull fields become NULL otherwise. Any change to how one method maps
    ''' a field should be mirrored in the other so both writes agree.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueBO As EstoqueBO) Implements IEstoqueDAL._alterar
        Dim sc As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With EstoqueBO
            If (.CdPessoaUsuaria <> Nothing) Then
                sc.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sc.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If (.CdProduto <> Nothing) Then
                sc.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sc.Parameters("@Cd_Produto").Value = DBNull.Value
            End If
            If (.CdTipoKardex <> Nothing) Then
                sc.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                sc.Parameters("@Cd_TipoKardex").Value = DBNull.Value
            End If
            If (.DtMovimento <> Nothing) Then
                sc.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                sc.Parameters("@Dt_Movimento").Value = DBNull.Value
            End If
            If (Not IsDBNull(.IcSincronizado)) Then
                sc.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sc.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEntradas)) Then
                sc.Parameters("@Qt_Entradas").Value = .QtEntradas
            Else
                sc.Parameters("@Qt_Entradas").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEstoqueFinal)) Then
                sc.Parameters("@Qt_EstoqueFinal").Value = .QtEstoqueFinal
            Else
                sc.Parameters("@Qt_EstoqueFinal").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtEstoqueInicial)) Then
                sc.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                sc.Parameters("@Qt_EstoqueInicial").Value = DBNull.Value
            End If
            If (Not IsDBNull(.QtSaidas)) Then
                sc.Parameters("@Qt_Saidas").Value = .QtSaidas
            Else
                sc.Parameters("@Qt_Saidas").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioEntrada)) Then
                sc.Parameters("@Vl_CustoMedioEntrada").Value = .VlCustoMedioEntrada
            Else
                sc.Parameters("@Vl_CustoMedioEntrada").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioFinal)) Then
                sc.Parameters("@Vl_CustoMedioFinal").Value = .VlCustoMedioFinal
            Else
                sc.Parameters("@Vl_CustoMedioFinal").Value = DBNull.Value
            End If
            If (Not IsDBNull(.VlCustoMedioInicial)) Then
                sc.Parameters("@Vl_CustoMedioInicial").Value = .VlCustoMedioInicial
            Else
                sc.Parameters("@Vl_CustoMedioInicial").Value = DBNull.Value
            End If
        End With

        Try
            ' The row count is ignored, so an update that matches no row finishes without an
            ' error.
            sc.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Deletes by the four keys, using the command from _consultarComandoExcluir.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdTipoKardex As Integer, ByRef DtMovimento As DateTime) Implements IEstoqueDAL._excluir
        Dim sc As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

        ' Unlike _incluir and _alterar, the keys are set unconditionally here. A key of 0 is sent
        ' as 0 rather than NULL, and DateTime.MinValue is sent as is.
        sc.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        sc.Parameters("@Cd_Produto").Value = CdProduto
        sc.Parameters("@Cd_TipoKardex").Value = CdTipoKardex
        sc.Parameters("@Dt_Movimento").Value = DtMovimento

        Try
            sc.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Reports whether a row exists for the given keys. The parameter rules are the same as in
    ''' _consultar: a zero key adds no parameter.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdTipoKardex As Integer, ByRef DtMovimento As DateTime) As Boolean Implements IEstoqueDAL._existe
        Dim SQL As String = EstoqueDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        If Not (CdPessoaUsuaria = Nothing) Then
            With sc
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With sc
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (CdTipoKardex = Nothing) Then
            With sc
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        If Not (DtMovimento = Nothing) Then
            With sc
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there is no
            ' row. The assignment converts that value to a String.
            Dim Retorno As String = sc.ExecuteScalar()
            ' VB string comparison treats Nothing as equal to String.Empty. So no row gives False,
            ' and a row whose first column converts to a non-empty string gives True.
            If Not Retorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Builds a new insert command on each call, declaring the twelve parameters with their SQL
    ''' types. The fourth argument of each Add names a source column, which only a data adapter
    ''' would use. In this class the values are assigned by hand in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim ComandoSQL As String = EstoqueDALSQL._consultarSQLInsert
        Dim sc As New SqlCommand(ComandoSQL, conexao)

        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sc.Parameters.Add("@Cd_TipoKardex", SqlDbType.Int, 10, "Cd_TipoKardex")
        sc.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        sc.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sc.Parameters.Add("@Qt_Entradas", SqlDbType.Decimal, 15, "Qt_Entradas")
        sc.Parameters.Add("@Qt_EstoqueFinal", SqlDbType.Decimal, 15, "Qt_EstoqueFinal")
        sc.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
        sc.Parameters.Add("@Qt_Saidas", SqlDbType.Decimal, 15, "Qt_Saidas")
        sc.Parameters.Add("@Vl_CustoMedioEntrada", SqlDbType.Decimal, 15, "Vl_CustoMedioEntrada")
        sc.Parameters.Add("@Vl_CustoMedioFinal", SqlDbType.Decimal, 15, "Vl_CustoMedioFinal")
        sc.Parameters.Add("@Vl_CustoMedioInicial", SqlDbType.Decimal, 15, "Vl_CustoMedioInicial")

        Return sc
    End Function


    ''' <summary>
    ''' Same parameter list as _consultarComandoIncluir, but with the update text. The names must
    ''' match those assigned in _alterar, or the Parameters lookup there throws.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim ComandoSQL As String = EstoqueDALSQL._consultarSQLUpdate
        Dim sc As New SqlCommand(ComandoSQL, conexao)

        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sc.Parameters.Add("@Cd_TipoKardex", SqlDbType.Int, 10, "Cd_TipoKardex")
        sc.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        sc.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sc.Parameters.Add("@Qt_Entradas", SqlDbType.Decimal, 15, "Qt_Entradas")
        sc.Parameters.Add("@Qt_EstoqueFinal", SqlDbType.Decimal, 15, "Qt_EstoqueFinal")
        sc.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
        sc.Parameters.Add("@Qt_Saidas", SqlDbType.Decimal, 15, "Qt_Saidas")
        sc.Parameters.Add("@Vl_CustoMedioEntrada", SqlDbType.Decimal, 15, "Vl_CustoMedioEntrada")
        sc.Parameters.Add("@Vl_CustoMedioFinal", SqlDbType.Decimal, 15, "Vl_CustoMedioFinal")
        sc.Parameters.Add("@Vl_CustoMedioInicial", SqlDbType.Decimal, 15, "Vl_CustoMedioInicial")

        Return sc
    End Function


    ''' <summary>
    ''' Declares only the four key parameters used by _excluir. The key arguments are passed in, but
    ''' only the parameter declarations come from here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdTipoKardex As Integer, ByRef DtMovimento As DateTime) As Data.Common.DbCommand
        Dim ComandoSQL As String = EstoqueDALSQL._consultarSQLDelete
        Dim sc As New SqlCommand(ComandoSQL, conexao)

        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sc.Parameters.Add("@Cd_TipoKardex", SqlDbType.Int, 10, "Cd_TipoKardex")
        sc.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")

        Return sc
    End Function

End Class
