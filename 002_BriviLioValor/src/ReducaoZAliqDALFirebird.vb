' Reads and writes rows of CodReducao, CodAliquota, ICMS, Valor, Imposto, ISS and Aliquota in a
' Firebird database, implementing IReducaoZAliq. Statement text comes from
' ReducaoZAliqDALSQLFirebird, and private builders create commands with their parameter lists. The
' insert, update and delete methods fill those parameters from a ReducaoZAliqIntegracaoVO or a
' code, then run them on the caller's open connection and transaction. No method here commits or
' rolls back, so the caller's transaction decides the outcome. A Firebird error comes back as an
' ExecuteSqlException that wraps the original error.
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class ReducaoZAliqDALFirebird
    Implements IReducaoZAliq

    ''' <summary>
    ''' Returns an open reader over the rows for CodReducao. The caller must keep Conexao open while
    ''' reading and must close the reader, because nothing here disposes it.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbDataReader Implements IReducaoZAliq._consultar
        Dim sqlSelect As String = ReducaoZAliqDALSQLFirebird._consultarSQL(CodReducao)
        Dim cmd As FbCommand = New FbCommand(sqlSelect, Conexao)

        ' The parameter is bound only for a nonzero code, so a zero runs the SQL text from
        ' _consultarSQL(0) with no bound parameter.
        If CodReducao <> 0 Then
            With cmd
                .Parameters.Add("@CodReducao", SqlDbType.Int)
                .Parameters("@CodReducao").Value = CodReducao
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As FbException
            ' Wraps the Firebird error with a message that ParaString.MergeSqlEParametro builds
            ' from the command and the error, keeping the original as the inner exception. Any
            ' other exception is rethrown unchanged.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZAliqIntegracaoVO As ReducaoZAliqIntegracaoVO) Implements IReducaoZAliq._incluir
        ' The command arrives with all seven parameters declared but no values. Every one of them
        ' is assigned below before the command runs.
        Dim cmd As FbCommand = _consultarComandoIncluir(Conexao)

        With ReducaoZAliqIntegracaoVO


            ' A zero code counts as absent and is written as NULL. For example, a VO with
            ' CodAliquota = 0 stores NULL in that column, not 0.
            If ReducaoZAliqIntegracaoVO.CodReducao <> 0 Then
                cmd.Parameters("@CODREDUCAO").Value = ReducaoZAliqIntegracaoVO.CodReducao
            Else
                cmd.Parameters("@CODREDUCAO").Value = DBNull.Value
            End If

            If ReducaoZAliqIntegracaoVO.CodAliquota <> 0 Then
                cmd.Parameters("@CODALIQUOTA").Value = ReducaoZAliqIntegracaoVO.CodAliquota
            Else
                cmd.Parameters("@CODALIQUOTA").Value = DBNull.Value
            End If

            ' Only a value that is itself DBNull goes to the database as NULL. Any other value,
            ' including zero, is sent as it is.
            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Icms) Then
                cmd.Parameters("@ICMS").Value = ReducaoZAliqIntegracaoVO.Icms
            Else
                cmd.Parameters("@ICMS").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Valor) Then
                cmd.Parameters("@VALOR").Value = ReducaoZAliqIntegracaoVO.Valor
            Else
                cmd.Parameters("@VALOR").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Imposto) Then
                cmd.Parameters("@IMPOSTO").Value = ReducaoZAliqIntegracaoVO.Imposto
            Else
                cmd.Parameters("@IMPOSTO").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Iss) Then
                cmd.Parameters("@ISS").Value = ReducaoZAliqIntegracaoVO.Iss
            Else
                cmd.Parameters("@ISS").Value = DBNull.Value
            End If

            ' Aliquota is compared with Nothing, which in VB means the type's default value. When
            ' it matches, the column receives NULL.
            If ReducaoZAliqIntegracaoVO.Aliquota <> Nothing Then
                cmd.Parameters("@ALIQUOTA").Value = ReducaoZAliqIntegracaoVO.Aliquota
            Else
                cmd.Parameters("@ALIQUOTA").Value = DBNull.Value
            End If

        End With

        Try
            ' The transaction is attached before execution. This ties the write to the caller's
            ' unit of work, which commits or discards it later.
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef ReducaoZAliqIntegracaoVO As ReducaoZAliqIntegracaoVO) Implements IReducaoZAliq._alterar
        ' Fills the same parameters as _incluir, with the same zero and DBNull rules. The
        ' statement from _consultarSQLUpdate decides which row changes and how these values are
        ' used.
        Dim cmd As FbCommand = _consultarComandoAtualizar(Conexao)

        With ReducaoZAliqIntegracaoVO

            If ReducaoZAliqIntegracaoVO.CodReducao <> 0 Then
                cmd.Parameters("@CODREDUCAO").Value = ReducaoZAliqIntegracaoVO.CodReducao
            Else
                cmd.Parameters("@CODREDUCAO").Value = DBNull.Value
            End If

            If ReducaoZAliqIntegracaoVO.CodAliquota <> 0 Then
                cmd.Parameters("@CODALIQUOTA").Value = ReducaoZAliqIntegracaoVO.CodAliquota
            Else
                cmd.Parameters("@CODALIQUOTA").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Icms) Then
                cmd.Parameters("@ICMS").Value = ReducaoZAliqIntegracaoVO.Icms
            Else
                cmd.Parameters("@ICMS").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Valor) Then
                cmd.Parameters("@VALOR").Value = ReducaoZAliqIntegracaoVO.Valor
            Else
                cmd.Parameters("@VALOR").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Imposto) Then
                cmd.Parameters("@IMPOSTO").Value = ReducaoZAliqIntegracaoVO.Imposto
            Else
                cmd.Parameters("@IMPOSTO").Value = DBNull.Value
            End If

            If Not IsDBNull(ReducaoZAliqIntegracaoVO.Iss) Then
                cmd.Parameters("@ISS").Value = ReducaoZAliqIntegracaoVO.Iss
            Else
                cmd.Parameters("@ISS").Value = DBNull.Value
            End If

            If ReducaoZAliqIntegracaoVO.Aliquota <> Nothing Then
                cmd.Parameters("@ALIQUOTA").Value = ReducaoZAliqIntegracaoVO.Aliquota
            Else
                cmd.Parameters("@ALIQUOTA").Value = DBNull.Value
            End If

        End With

        Try
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CodReducao As Integer) Implements IReducaoZAliq._excluir
        ' Builds the delete command, whose only declared parameter is the reduction code. The next
        ' line then sets that value from CodReducao.
        Dim cmd As FbCommand = _consultarComandoExcluir(Conexao, CodReducao)
        cmd.Parameters("@CodReducao").Value = CodReducao

        Try
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Declares the insert parameters with their types, sizes and source column names. The
    ''' parameter names must match the placeholders in the SQL from _consultarSQLInsert, and
    ''' _incluir looks them up by these same names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand
        Dim sqlInsert As String = ReducaoZAliqDALSQLFirebird._consultarSQLInsert()
        Dim cmd As FbCommand = New FbCommand(sqlInsert, Conexao)

        With cmd
            .Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
            .Parameters.Add("@CODALIQUOTA", SqlDbType.Int, 10, "CODALIQUOTA")
            .Parameters.Add("@ICMS", SqlDbType.Decimal, 15, "ICMS")
            .Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
            .Parameters.Add("@IMPOSTO", SqlDbType.Decimal, 15, "IMPOSTO")
            ' ISS is declared with size 1 and ALIQUOTA with size 3. The values given to them must
            ' fit those lengths.
            .Parameters.Add("@ISS", SqlDbType.NVarChar, 1, "ISS")
            .Parameters.Add("@ALIQUOTA", SqlDbType.NVarChar, 3, "ALIQUOTA")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares exactly the same list as _consultarComandoIncluir. If a column is added or renamed,
    ''' both builders and both filling methods must change together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand
        Dim sqlUpdate As String = ReducaoZAliqDALSQLFirebird._consultarSQLUpdate()
        Dim cmd As FbCommand = New FbCommand(sqlUpdate, Conexao)

        With cmd
            .Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
            .Parameters.Add("@CODALIQUOTA", SqlDbType.Int, 10, "CODALIQUOTA")
            .Parameters.Add("@ICMS", SqlDbType.Decimal, 15, "ICMS")
            .Parameters.Add("@VALOR", SqlDbType.Decimal, 15, "VALOR")
            .Parameters.Add("@IMPOSTO", SqlDbType.Decimal, 15, "IMPOSTO")
            .Parameters.Add("@ISS", SqlDbType.NVarChar, 1, "ISS")
            .Parameters.Add("@ALIQUOTA", SqlDbType.NVarChar, 3, "ALIQUOTA")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with a single declared parameter. Its value is assigned afterwards
    ''' by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbCommand
        Dim sqlDelete As String = ReducaoZAliqDALSQLFirebird._consultarSQLDelete()
        Dim cmd As FbCommand = New FbCommand(sqlDelete, Conexao)

        With cmd
            .Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
        End With

        Return cmd
    End Function

End Class
