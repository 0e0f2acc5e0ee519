' Runs the SQL Server reads behind ILmcDAL for LMC rows. Each method gets its SQL text from
' LmcDALSQL using the same filter values it receives. It then binds a parameter only for each
' filter that is not the type's default, and runs a reader on the caller's connection.
' SqlException is wrapped in ExecuteSqlException, and the reader is handed back open.
Imports System.Data.Common
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor

Partial Public Class LmcDALSqlServer
    Implements ILmcDAL

#Region "Métodos Públicos"

#Region "ILmcDAL"

    ''' <summary>
    ''' Omitted filters arrive as Nothing, which is 0 for Integer and DateTime.MinValue for dates. A
    ''' real value of 0 or MinValue is therefore treated as no filter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal DtLmc As DateTime = Nothing, Optional ByVal DtLmcInicial As DateTime = Nothing, Optional ByVal DtLmcFinal As DateTime = Nothing, Optional ByVal NmProduto As String = "") As DbDataReader Implements ILmcDAL._consultar

        ' The parameters added below must line up with the placeholders this text contains, so the
        ' emptiness tests here and in LmcDALSQL need to agree.
        Dim Sql As String = LmcDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc, DtLmcInicial, DtLmcFinal, NmProduto)

        Dim cmdList As New SqlCommand(Sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = Nothing) Then
            With cmdList
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With cmdList
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' An empty product name adds no parameter, so no name filter is bound.
        If NmProduto <> String.Empty Then
            With cmdList
                .Parameters.Add("@NmProduto", SqlDbType.VarChar)
                .Parameters("@NmProduto").Value = NmProduto
            End With
        End If

        If Not (DtLmc = Nothing) Then
            With cmdList
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        ' The range is bound only when both ends are set. For example, a start date with no end
        ' date adds neither parameter.
        If Not (DtLmcInicial = Nothing) And Not (DtLmcFinal = Nothing) Then
            With cmdList
                .Parameters.Add("@DtLmcInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtLmcFinal", SqlDbType.DateTime)
                .Parameters("@DtLmcInicial").Value = DtLmcInicial
                .Parameters("@DtLmcFinal").Value = DtLmcFinal
            End With
        End If

        Try
            Dim dr As SqlDataReader
            ' The reader reads through BDados.Conexao, so that connection must stay open until the
            ' caller has finished reading and closed it.
            dr = cmdList.ExecuteReader()
            Return dr
        Catch MyException As SqlException
            ' The new exception carries a message from MergeSqlEParametro built from the command
            ' and the error, and keeps the SqlException as its inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdList, MyException), MyException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The ByRef arguments are only read here. Zero or MinValue again means the matching parameter
    ''' is left off.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As DateTime) As DbDataReader Implements ILmcDAL._obter

        Dim Sql As String = LmcDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)

        Dim cmdList As New SqlCommand(Sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = Nothing) Then
            With cmdList
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With cmdList
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (DtLmc = Nothing) Then
            With cmdList
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = cmdList.ExecuteReader()
            Return dr
        Catch MyException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdList, MyException), MyException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#End Region

End Class
