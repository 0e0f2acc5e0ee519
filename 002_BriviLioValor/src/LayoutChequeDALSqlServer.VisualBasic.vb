' Reads and writes cheque layout rows on SQL Server, keyed by a bank code, and maintains a
' checksum for each row and for the whole table. Every interface operation follows the same path:
' it takes SQL text from LayoutChequeDALSQL, builds a SqlCommand on the connection held by
' BancoDeDados, binds parameters, executes, and turns any SqlException into an ExecuteSqlException
' whose message merges the command and its parameters. Insert, update, delete and checksum-update
' commands come from the private helpers at the end, which declare the parameters and leave the
' values to the caller. Readers returned by the query methods stay open on the shared connection,
' so the caller has to close them before that connection runs another command, unless multiple
' active result sets are enabled.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member implements ILayoutChequeDAL privately, so it can be reached only through the
''' interface. The class has no fields, and all state travels in the BancoDeDados passed to each
''' call.
''' </summary>
Public Class LayoutChequeDALSqlServer
    Implements ILayoutChequeDAL

#Region "Consulta"
    Private Function ILayoutChequeDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBanco As Integer = 0) As System.Data.Common.DbDataReader Implements ILayoutChequeDAL._consultar
        Dim comandoSQLLayoutChequeDAL As String = LayoutChequeDALSQL._consultarSQLSelect(CdBanco)
        ' CType throws InvalidCastException if BDados.Conexao is not a SqlConnection. This happens
        ' before the Try, so that failure is not wrapped in ExecuteSqlException.
        Dim comandoLayoutChequeDAL As New SqlCommand(comandoSQLLayoutChequeDAL,
                                                        CType(BDados.Conexao, SqlConnection))

        With comandoLayoutChequeDAL
            ' For an Integer, Nothing means 0, so this branch is taken exactly when CdBanco is 0.
            ' For example, 0 adds no parameter, while 341 binds @CdBanco = 341.
            If Not (CdBanco <> Nothing) Then

                'Nenhuma chave foi informada, o comando select fica sem a clausula where
            Else

                ' Query parameters are named @CdBanco, without the underscore that the insert,
                ' update, delete and checksum commands use in @Cd_Banco.
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco

            End If
        End With

        Try
            Dim msdrLayoutChequeDAL As SqlDataReader
            ' The reader is returned unread and still open. The caller owns it and must close it.
            msdrLayoutChequeDAL = comandoLayoutChequeDAL.ExecuteReader
            Return msdrLayoutChequeDAL

        Catch excecao As SqlException
            ' SQL errors are rewrapped so that the message carries the command text and parameter
            ' values from MergeSqlEParametro, and the SqlException stays as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comandoLayoutChequeDAL, excecao), excecao)
        Catch excecao As Exception
            ' Other failures inside the Try, such as an InvalidOperationException from
            ' ExecuteReader on a closed connection, are rethrown with their own type.
            Throw excecao
        End Try

    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Same flow as the consultar method, except that CdBanco is required and the SQL comes from
    ''' _obterSQLSelect. A code of 0 still binds no parameter, so the builder's text for 0 decides
    ''' what is read.
    ''' </summary>
    Private Function ILayoutChequeDAL_obter(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As System.Data.Common.DbDataReader Implements ILayoutChequeDAL._obter
        Dim comandoSQLLayoutChequeDAL As String = LayoutChequeDALSQL._obterSQLSelect(CdBanco)
        Dim comandoLayoutChequeDAL As New SqlCommand(comandoSQLLayoutChequeDAL,
                                                        CType(BDados.Conexao, SqlConnection))

        With comandoLayoutChequeDAL

            ' True only for CdBanco = 0, following the Integer-versus-Nothing rule explained in
            ' the consultar method.
            If Not (CdBanco <> Nothing) Then

                'Nenhuma chave foi informada, o comando select fica sem a clausula where
            Else

                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco

            End If
        End With
        Try
            Dim msdrLayoutChequeDAL As SqlDataReader
            msdrLayoutChequeDAL = comandoLayoutChequeDAL.ExecuteReader
            ' As in consultar, the reader is handed back open and the caller must close it.
            Return msdrLayoutChequeDAL

        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comandoLayoutChequeDAL, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region

#Region "Inclusao"
    ''' <summary>
    ''' Inserts one layout row. _consultarComandoIncluir supplies a command with all twenty-three
    ''' parameters declared, and each one is filled here from the matching LayoutChequeBO property
    ''' before a single ExecuteNonQuery.
    ''' </summary>
    Private Sub ILayoutChequeDAL_incluir(ByRef BDados As BancoDeDados, ByRef LayoutChequeBO As LayoutChequeBO) Implements ILayoutChequeDAL._incluir

        Dim comando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With comando

            Dim LayoutCheque As LayoutChequeBO = LayoutChequeBO
            ' A bank code of 0 fails this test, because Nothing is 0 for an Integer, so a layout
            ' with CdBanco 0 is inserted with a NULL bank code rather than 0.
            If LayoutCheque.CdBanco <> Nothing Then
                .Parameters("@Cd_Banco").Value = LayoutCheque.CdBanco
            Else
                .Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            ' Each remaining property becomes NULL only when it holds DBNull.Value itself. Any
            ' other value, including 0, is sent unchanged.
            If Not IsDBNull(LayoutCheque.IcSincronizado) Then
                .Parameters("@Ic_Sincronizado").Value = LayoutCheque.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresExtenso1) Then
                .Parameters("@Qt_CaracteresExtenso1").Value = LayoutCheque.QtCaracteresExtenso1
            Else
                .Parameters("@Qt_CaracteresExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresExtenso2) Then
                .Parameters("@Qt_CaracteresExtenso2").Value = LayoutCheque.QtCaracteresExtenso2
            Else
                .Parameters("@Qt_CaracteresExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresFavorecido) Then
                .Parameters("@Qt_CaracteresFavorecido").Value = LayoutCheque.QtCaracteresFavorecido
            Else
                .Parameters("@Qt_CaracteresFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresValor) Then
                .Parameters("@Qt_CaracteresValor").Value = LayoutCheque.QtCaracteresValor
            Else
                .Parameters("@Qt_CaracteresValor").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaAno) Then
                .Parameters("@Qt_DistanciaEsquerdaAno").Value = LayoutCheque.QtDistanciaEsquerdaAno
            Else
                .Parameters("@Qt_DistanciaEsquerdaAno").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaDiaMes) Then
                .Parameters("@Qt_DistanciaEsquerdaDiaMes").Value = LayoutCheque.QtDistanciaEsquerdaDiaMes
            Else
                .Parameters("@Qt_DistanciaEsquerdaDiaMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtenso1) Then
                .Parameters("@Qt_DistanciaEsquerdaExtenso1").Value = LayoutCheque.QtDistanciaEsquerdaExtenso1
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtenso2) Then
                .Parameters("@Qt_DistanciaEsquerdaExtenso2").Value = LayoutCheque.QtDistanciaEsquerdaExtenso2
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtensoMes) Then
                .Parameters("@Qt_DistanciaEsquerdaExtensoMes").Value = LayoutCheque.QtDistanciaEsquerdaExtensoMes
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtensoMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaFavorecido) Then
                .Parameters("@Qt_DistanciaEsquerdaFavorecido").Value = LayoutCheque.QtDistanciaEsquerdaFavorecido
            Else
                .Parameters("@Qt_DistanciaEsquerdaFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaIdentificacaoChequeEmitido) Then
                .Parameters("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido").Value = LayoutCheque.QtDistanciaEsquerdaIdentificacaoChequeEmitido
            Else
                .Parameters("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaLocalidade) Then
                .Parameters("@Qt_DistanciaEsquerdaLocalidade").Value = LayoutCheque.QtDistanciaEsquerdaLocalidade
            Else
                .Parameters("@Qt_DistanciaEsquerdaLocalidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaObservacao) Then
                .Parameters("@Qt_DistanciaEsquerdaObservacao").Value = LayoutCheque.QtDistanciaEsquerdaObservacao
            Else
                .Parameters("@Qt_DistanciaEsquerdaObservacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaValor) Then
                .Parameters("@Qt_DistanciaEsquerdaValor").Value = LayoutCheque.QtDistanciaEsquerdaValor
            Else
                .Parameters("@Qt_DistanciaEsquerdaValor").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoData) Then
                .Parameters("@Qt_DistanciaTopoData").Value = LayoutCheque.QtDistanciaTopoData
            Else
                .Parameters("@Qt_DistanciaTopoData").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoExtenso1) Then
                .Parameters("@Qt_DistanciaTopoExtenso1").Value = LayoutCheque.QtDistanciaTopoExtenso1
            Else
                .Parameters("@Qt_DistanciaTopoExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoExtenso2) Then
                .Parameters("@Qt_DistanciaTopoExtenso2").Value = LayoutCheque.QtDistanciaTopoExtenso2
            Else
                .Parameters("@Qt_DistanciaTopoExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoFavorecido) Then
                .Parameters("@Qt_DistanciaTopoFavorecido").Value = LayoutCheque.QtDistanciaTopoFavorecido
            Else
                .Parameters("@Qt_DistanciaTopoFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoIdentificacaoChequeEmitido) Then
                .Parameters("@Qt_DistanciaTopoIdentificacaoChequeEmitido").Value = LayoutCheque.QtDistanciaTopoIdentificacaoChequeEmitido
            Else
                .Parameters("@Qt_DistanciaTopoIdentificacaoChequeEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoObservacao) Then
                .Parameters("@Qt_DistanciaTopoObservacao").Value = LayoutCheque.QtDistanciaTopoObservacao
            Else
                .Parameters("@Qt_DistanciaTopoObservacao").Value = Convert.DBNull
            End If
            ' The last field set here. Every parameter declared by the helper must have been
            ' assigned before execution, so a new column needs a line in this block as well as in
            ' the helper.
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoValor) Then
                .Parameters("@Qt_DistanciaTopoValor").Value = LayoutCheque.QtDistanciaTopoValor
            Else
                .Parameters("@Qt_DistanciaTopoValor").Value = Convert.DBNull
            End If

            Try

                ' The affected-row count is discarded, so an insert that changes no rows raises
                ' nothing here.
                .ExecuteNonQuery()

            Catch excecao As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
            Catch excecao As Exception
                Throw excecao
            End Try

        End With

    End Sub
#End Region

#Region "Alteracao"
    ''' <summary>
    ''' Updates one layout row with exactly the same property-to-parameter mapping as incluir, using
    ''' the command from _consultarComandoAtualizar. Which row changes is decided by the update SQL
    ''' and the bound values, so adding a column means editing this block, the insert block and both
    ''' helpers together.
    ''' </summary>
    Private Sub ILayoutChequeDAL_alterar(ByRef BDados As BancoDeDados, ByRef LayoutChequeBO As LayoutChequeBO) Implements ILayoutChequeDAL._alterar

        Dim comando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With comando

            Dim LayoutCheque As LayoutChequeBO = LayoutChequeBO
            ' As on insert, CdBanco 0 is sent as NULL for @Cd_Banco.
            If LayoutCheque.CdBanco <> Nothing Then
                .Parameters("@Cd_Banco").Value = LayoutCheque.CdBanco
            Else
                .Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            ' A property becomes NULL only when it holds DBNull.Value, the same rule as on insert.
            If Not IsDBNull(LayoutCheque.IcSincronizado) Then
                .Parameters("@Ic_Sincronizado").Value = LayoutCheque.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresExtenso1) Then
                .Parameters("@Qt_CaracteresExtenso1").Value = LayoutCheque.QtCaracteresExtenso1
            Else
                .Parameters("@Qt_CaracteresExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresExtenso2) Then
                .Parameters("@Qt_CaracteresExtenso2").Value = LayoutCheque.QtCaracteresExtenso2
            Else
                .Parameters("@Qt_CaracteresExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresFavorecido) Then
                .Parameters("@Qt_CaracteresFavorecido").Value = LayoutCheque.QtCaracteresFavorecido
            Else
                .Parameters("@Qt_CaracteresFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtCaracteresValor) Then
                .Parameters("@Qt_CaracteresValor").Value = LayoutCheque.QtCaracteresValor
            Else
                .Parameters("@Qt_CaracteresValor").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaAno) Then
                .Parameters("@Qt_DistanciaEsquerdaAno").Value = LayoutCheque.QtDistanciaEsquerdaAno
            Else
                .Parameters("@Qt_DistanciaEsquerdaAno").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaDiaMes) Then
                .Parameters("@Qt_DistanciaEsquerdaDiaMes").Value = LayoutCheque.QtDistanciaEsquerdaDiaMes
            Else
                .Parameters("@Qt_DistanciaEsquerdaDiaMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtenso1) Then
                .Parameters("@Qt_DistanciaEsquerdaExtenso1").Value = LayoutCheque.QtDistanciaEsquerdaExtenso1
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtenso2) Then
                .Parameters("@Qt_DistanciaEsquerdaExtenso2").Value = LayoutCheque.QtDistanciaEsquerdaExtenso2
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaExtensoMes) Then
                .Parameters("@Qt_DistanciaEsquerdaExtensoMes").Value = LayoutCheque.QtDistanciaEsquerdaExtensoMes
            Else
                .Parameters("@Qt_DistanciaEsquerdaExtensoMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaFavorecido) Then
                .Parameters("@Qt_DistanciaEsquerdaFavorecido").Value = LayoutCheque.QtDistanciaEsquerdaFavorecido
            Else
                .Parameters("@Qt_DistanciaEsquerdaFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaIdentificacaoChequeEmitido) Then
                .Parameters("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido").Value = LayoutCheque.QtDistanciaEsquerdaIdentificacaoChequeEmitido
            Else
                .Parameters("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaLocalidade) Then
                .Parameters("@Qt_DistanciaEsquerdaLocalidade").Value = LayoutCheque.QtDistanciaEsquerdaLocalidade
            Else
                .Parameters("@Qt_DistanciaEsquerdaLocalidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaObservacao) Then
                .Parameters("@Qt_DistanciaEsquerdaObservacao").Value = LayoutCheque.QtDistanciaEsquerdaObservacao
            Else
                .Parameters("@Qt_DistanciaEsquerdaObservacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaEsquerdaValor) Then
                .Parameters("@Qt_DistanciaEsquerdaValor").Value = LayoutCheque.QtDistanciaEsquerdaValor
            Else
                .Parameters("@Qt_DistanciaEsquerdaValor").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoData) Then
                .Parameters("@Qt_DistanciaTopoData").Value = LayoutCheque.QtDistanciaTopoData
            Else
                .Parameters("@Qt_DistanciaTopoData").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoExtenso1) Then
                .Parameters("@Qt_DistanciaTopoExtenso1").Value = LayoutCheque.QtDistanciaTopoExtenso1
            Else
                .Parameters("@Qt_DistanciaTopoExtenso1").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoExtenso2) Then
                .Parameters("@Qt_DistanciaTopoExtenso2").Value = LayoutCheque.QtDistanciaTopoExtenso2
            Else
                .Parameters("@Qt_DistanciaTopoExtenso2").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoFavorecido) Then
                .Parameters("@Qt_DistanciaTopoFavorecido").Value = LayoutCheque.QtDistanciaTopoFavorecido
            Else
                .Parameters("@Qt_DistanciaTopoFavorecido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoIdentificacaoChequeEmitido) Then
                .Parameters("@Qt_DistanciaTopoIdentificacaoChequeEmitido").Value = LayoutCheque.QtDistanciaTopoIdentificacaoChequeEmitido
            Else
                .Parameters("@Qt_DistanciaTopoIdentificacaoChequeEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoObservacao) Then
                .Parameters("@Qt_DistanciaTopoObservacao").Value = LayoutCheque.QtDistanciaTopoObservacao
            Else
                .Parameters("@Qt_DistanciaTopoObservacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(LayoutCheque.QtDistanciaTopoValor) Then
                .Parameters("@Qt_DistanciaTopoValor").Value = LayoutCheque.QtDistanciaTopoValor
            Else
                .Parameters("@Qt_DistanciaTopoValor").Value = Convert.DBNull
            End If

            Try
                ' The affected-row count is not checked, so an update that matches no row
                ' completes without error.
                .ExecuteNonQuery()

            Catch excecao As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
            Catch excecao As Exception
                Throw excecao
            End Try

        End With
    End Sub
#End Region

#Region "Exclusao"
    ''' <summary>
    ''' Deletes the layout for one bank code. Unlike incluir and alterar, a code of 0 is bound as
    ''' the value 0, not as NULL.
    ''' </summary>
    Private Sub ILayoutChequeDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) Implements ILayoutChequeDAL._excluir

        ' The helper only declares @Cd_Banco, and the value is assigned on the next line.
        Dim comando As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdBanco)
        With comando

            .Parameters("@Cd_Banco").Value = CdBanco

            Try
                .ExecuteNonQuery()

            Catch excecao As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
            Catch excecao As Exception
                Throw excecao
            End Try

        End With

    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether a layout exists for the bank code. The parameter rule is the same as in the
    ''' query methods: a code of 0 binds nothing.
    ''' </summary>
    Private Function ILayoutChequeDAL_existe(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Boolean Implements ILayoutChequeDAL._existe
        Dim comandoSQLLayoutChequeDAL As String = LayoutChequeDALSQL._existeSQLSelect(CdBanco)
        Dim comandoLayoutChequeDAL As New SqlCommand(comandoSQLLayoutChequeDAL,
                                                        CType(BDados.Conexao, SqlConnection))

        With comandoLayoutChequeDAL
            If Not (CdBanco <> Nothing) Then

                'Nenhuma chave foi informada, o comando select fica sem a clausula where
            Else

                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco

            End If
        End With

        Try
            Dim retorno As String
            ' The Object scalar is converted implicitly to String. When no row comes back,
            ' ExecuteScalar gives Nothing, and VB string comparison treats Nothing as equal to
            ' String.Empty, so the method returns False. A scalar of 1 becomes "1" and yields
            ' True.
            retorno = comandoLayoutChequeDAL.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comandoLayoutChequeDAL, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function
#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar, converted implicitly to
    ''' Integer.
    ''' </summary>
    Private Function ILayoutChequeDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILayoutChequeDAL._consultarIdentificador
        Dim comandoSQL As String = LayoutChequeDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Dim identificador As Integer
            ' If the query returns no row, the scalar is Nothing, which converts to 0.
            identificador = _comando.ExecuteScalar
            Return identificador

        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function
#End Region

#Region "Métodos de Pais PAF-Ecf."

#Region "NoCheckSum"
    ''' <summary>
    ''' Returns the stored checksum number, filtered by bank code when CdBanco is nonzero.
    ''' </summary>
    Private Function ILayoutChequeDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Integer Implements ILayoutChequeDAL._obterNoCheckSum

        'Se a tabela estiver vazia, o NoCheckSum é o zero.
        Dim comandoSQL As String = LayoutChequeDALSQL._obterNoCheckSumSQLSelect(CdBanco)

        Dim comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
        With comando
            ' Only a nonzero code binds @CdBanco, the same rule as the query methods, so the SQL
            ' text for 0 must not reference the parameter.
            If CdBanco <> Nothing Then
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End If
        End With

        Dim NoChechSum As Object

        Try
            'Executar o Scalar Retorna o valor nulo? Se sim então o não foi encontrado registro e no checksum é 0 (Zero).
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            ' ExecuteScalar runs a second time here, so the query executes twice on each call that
            ' gets past the DBNull test.
            NoChechSum = comando.ExecuteScalar
            ' The Object is converted to Integer on return. When no row is found the scalar is
            ' Nothing rather than DBNull, which passes the test above and still converts to 0
            ' here.
            Return NoChechSum
        Catch excecao As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region

#Region "AtualizarCheckSumDeRegistroPAF-ECF"

    ''' <summary>
    ''' Recomputes the stored checksum of one layout row. Only CdBanco is read from the BO, and 0 is
    ''' sent as NULL.
    ''' </summary>
    Private Sub ILayoutChequeDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LayoutChequeBO As LayoutChequeBO) Implements ILayoutChequeDAL._atualizarCheckSumDeRegistroPAF

        Dim comando As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With comando

            Dim LayoutCheque As LayoutChequeBO = LayoutChequeBO
            If LayoutCheque.CdBanco <> Nothing Then
                .Parameters("@Cd_Banco").Value = LayoutCheque.CdBanco
            Else
                .Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            Try
                ' The affected-row count is ignored, so a code that matches no row leaves all
                ' checksums unchanged without any error.
                .ExecuteNonQuery()
            Catch excecao As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
            Catch excecao As Exception
                Throw excecao
            End Try
        End With
    End Sub

#End Region

#Region "AtualizarCheckSumDeTabelaPAF-ECF"

    ''' <summary>
    ''' Runs the table-level checksum update. The command takes no parameters, so nothing is bound
    ''' before execution.
    ''' </summary>
    Private Sub ILayoutChequeDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILayoutChequeDAL._atualizarCheckSumDeTabelaPAF

        Dim comando As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With comando

            Try
                .ExecuteNonQuery()
            Catch excecao As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
            Catch excecao As Exception
                Throw excecao
            End Try
        End With
    End Sub
#End Region

#Region "ValidarCheckSumDeTabelaPAF-ECF"

    ''' <summary>
    ''' Returns True when the table validation query yields 0.
    ''' </summary>
    Private Function ILayoutChequeDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILayoutChequeDAL._validarCheckSumDeTabelaPAF

        Dim comandoSQL As String = LayoutChequeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        ' Starts as False, so any nonzero scalar makes the method return False.
        Dim validou As Boolean = False

        Try
            'Executar o Scalar Retorna 0 se o checksum esta valido. Deve validar todos os registro e afirmar se a tabela é valida
            If _comando.ExecuteScalar = 0 Then
                validou = True
            End If
            ' The comparison with 0 is late-bound on Object. A Nothing result, meaning no row, is
            ' treated as 0 and also returns True.
            Return validou
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function
#End Region

#Region "ValidarCheckSumDeRegistroPAF-ECF"

    ''' <summary>
    ''' Validates the checksum of the single row keyed by the BO's CdBanco, using the same rule as
    ''' the table version: a scalar of 0 means valid.
    ''' </summary>
    Private Function ILayoutChequeDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LayoutChequeBO As LayoutChequeBO) As Boolean Implements ILayoutChequeDAL._validarCheckSumDeRegistroPAF

        Dim comandoSQL As String = LayoutChequeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
        ' Here the parameter is declared inline rather than through a helper. A CdBanco of 0 is
        ' bound as NULL below.
        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        ' Boolean defaults to False, so only a scalar equal to 0 sets it to True.
        Dim validou As Boolean

        With LayoutChequeBO
            'Informa o valor do parâmetro CdBanco
            If .CdBanco <> Nothing Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
        End With

        Try
            'Executar o Scalar Retorna 0 se o checksum esta valido. Deve validar todos os registro e afirmar se a tabela é valida
            If _comando.ExecuteScalar = 0 Then
                validou = True
            End If
            Return validou
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function
#End Region

#End Region

#Region "Metodos privados"
    ''' <summary>
    ''' Builds a new insert command on each call and declares every parameter without a value. The
    ''' caller must assign all of them before executing, and the names must match the insert SQL
    ''' exactly. The source column names matter only if a DataAdapter uses the command, because
    ''' values here are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim _comandoSQL As String = LayoutChequeDALSQL._consultarSQLInsert()
        Dim _comando As New SqlCommand(_comandoSQL, _
                                        CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        ' @Ic_Sincronizado is the only Bit parameter; all the others are Int.
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@Qt_CaracteresExtenso1", SqlDbType.Int, 10, "Qt_CaracteresExtenso1")
        _comando.Parameters.Add("@Qt_CaracteresExtenso2", SqlDbType.Int, 10, "Qt_CaracteresExtenso2")
        _comando.Parameters.Add("@Qt_CaracteresFavorecido", SqlDbType.Int, 10, "Qt_CaracteresFavorecido")
        _comando.Parameters.Add("@Qt_CaracteresValor", SqlDbType.Int, 10, "Qt_CaracteresValor")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaAno", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaAno")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaDiaMes", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaDiaMes")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtenso1", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtenso1")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtenso2", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtenso2")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtensoMes", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtensoMes")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaFavorecido", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaFavorecido")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaLocalidade", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaLocalidade")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaObservacao", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaObservacao")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaValor", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaValor")
        _comando.Parameters.Add("@Qt_DistanciaTopoData", SqlDbType.Int, 10, "Qt_DistanciaTopoData")
        _comando.Parameters.Add("@Qt_DistanciaTopoExtenso1", SqlDbType.Int, 10, "Qt_DistanciaTopoExtenso1")
        _comando.Parameters.Add("@Qt_DistanciaTopoExtenso2", SqlDbType.Int, 10, "Qt_DistanciaTopoExtenso2")
        _comando.Parameters.Add("@Qt_DistanciaTopoFavorecido", SqlDbType.Int, 10, "Qt_DistanciaTopoFavorecido")
        _comando.Parameters.Add("@Qt_DistanciaTopoIdentificacaoChequeEmitido", SqlDbType.Int, 10, "Qt_DistanciaTopoIdentificacaoChequeEmitido")
        _comando.Parameters.Add("@Qt_DistanciaTopoObservacao", SqlDbType.Int, 10, "Qt_DistanciaTopoObservacao")
        _comando.Parameters.Add("@Qt_DistanciaTopoValor", SqlDbType.Int, 10, "Qt_DistanciaTopoValor")

        Return _comando

    End Function

    ''' <summary>
    ''' Declares the same twenty-three parameters, with the same names and types, as the insert
    ''' helper, because alterar fills them in the same way. A change to one list belongs in the
    ''' other as well.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim _comandoSQL As String = LayoutChequeDALSQL._consultarSQLUpdate()
        Dim _comando As New SqlCommand(_comandoSQL, _
                                        CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@Qt_CaracteresExtenso1", SqlDbType.Int, 10, "Qt_CaracteresExtenso1")
        _comando.Parameters.Add("@Qt_CaracteresExtenso2", SqlDbType.Int, 10, "Qt_CaracteresExtenso2")
        _comando.Parameters.Add("@Qt_CaracteresFavorecido", SqlDbType.Int, 10, "Qt_CaracteresFavorecido")
        _comando.Parameters.Add("@Qt_CaracteresValor", SqlDbType.Int, 10, "Qt_CaracteresValor")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaAno", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaAno")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaDiaMes", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaDiaMes")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtenso1", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtenso1")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtenso2", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtenso2")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaExtensoMes", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaExtensoMes")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaFavorecido", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaFavorecido")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaIdentificacaoChequeEmitido", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaIdentificacaoChequeEmitido")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaLocalidade", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaLocalidade")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaObservacao", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaObservacao")
        _comando.Parameters.Add("@Qt_DistanciaEsquerdaValor", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaValor")
        _comando.Parameters.Add("@Qt_DistanciaTopoData", SqlDbType.Int, 10, "Qt_DistanciaTopoData")
        _comando.Parameters.Add("@Qt_DistanciaTopoExtenso1", SqlDbType.Int, 10, "Qt_DistanciaTopoExtenso1")
        _comando.Parameters.Add("@Qt_DistanciaTopoExtenso2", SqlDbType.Int, 10, "Qt_DistanciaTopoExtenso2")
        _comando.Parameters.Add("@Qt_DistanciaTopoFavorecido", SqlDbType.Int, 10, "Qt_DistanciaTopoFavorecido")
        _comando.Parameters.Add("@Qt_DistanciaTopoIdentificacaoChequeEmitido", SqlDbType.Int, 10, "Qt_DistanciaTopoIdentificacaoChequeEmitido")
        _comando.Parameters.Add("@Qt_DistanciaTopoObservacao", SqlDbType.Int, 10, "Qt_DistanciaTopoObservacao")
        _comando.Parameters.Add("@Qt_DistanciaTopoValor", SqlDbType.Int, 10, "Qt_DistanciaTopoValor")

        Return _comando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBanco As Integer) As DbCommand
        Dim _comandoSQL As String = LayoutChequeDALSQL._consultarSQLDelete()
        Dim _comando As New SqlCommand(_comandoSQL, _
                                        CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        Return _comando
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _comandoSQL As String = LayoutChequeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlCommand(_comandoSQL, CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        Return _comando
    End Function

    ''' <summary>
    ''' Command for the table-level checksum update, returned with no parameters because its SQL
    ''' needs none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _comandoSQL As String = LayoutChequeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlCommand(_comandoSQL, CType(conexao, SqlConnection))

        Return _comando
    End Function

#End Region

End Class
