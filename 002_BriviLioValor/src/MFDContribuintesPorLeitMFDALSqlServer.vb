Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

''' <summary>
'''  Implementação SQLServer 2000 / 2005 do CONTRATO / IMPLEMENTAÇÃO da camada de acesso a dados (DAL - MFDContribuintesPorLeitMF)
''' </summary>
''' <remarks></remarks>
Public Class MFDContribuintesPorLeitMFDALSqlServer
    Implements IMFDContribuintesPorLeitMFDAL


#Region "CONSULTAR"
    ''' <summary>
    ''' Consulta no banco SqlServer apropriu
    ''' </summary>
    ''' <param name="CNPJ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CNPJ As String = "") As System.Data.Common.DbDataReader Implements IMFDContribuintesPorLeitMFDAL._consultar


        Dim strComandoSelect As String                      'Comando SQL

        ' *** Na hora de executar o select, os parametros tb são usados, estes podem ser ignorados se contiverem nulos
        strComandoSelect = MFDContribuintesPorLeitMFDALSQL._consultarSQLSelect(CNPJ)

        ' BDados.Conexao must hold a SqlConnection, otherwise the CType cast throws
        ' InvalidCastException. It must already be open for ExecuteReader to succeed.
        Dim comando As New SqlClient.SqlCommand(strComandoSelect, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' *** ATENÇÂO: Estes parametros devem ser alterados de acordo com os parametros que vc deseja usar para fazer seus filtros
        If CNPJ.Trim() <> "" Then
            ' @CNPJ is added only when CNPJ is not blank, so the text returned by
            ' _consultarSQLSelect must not use @CNPJ for a blank CNPJ. CNPJ must not be Nothing,
            ' because Trim is called on it.
            With comando
                .Parameters.Add("@CNPJ", SqlDbType.VarChar)
                .Parameters("@CNPJ").Value = CNPJ
            End With

        End If


        Dim dataReader As SqlClient.SqlDataReader
        Try
            '*** Consultar qual sera o dataReader
            dataReader = comando.ExecuteReader()     'Retorna ponteiro para um DataReader com registros determinados pelo comando
            '***

            Return dataReader
            '
        Catch ex As SqlClient.SqlException
            ' SQL Server errors are rethrown as ExecuteSqlException with the original SqlException
            ' as the inner exception. Other exceptions propagate.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)    'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex    'Relança mensagens não esperadas
        End Try
    End Function
#End Region

#Region "OBTER"
    '''  <summary>
    '''  Implementação da rotina que obtem um Contribuintes Por Leit MF do banco de dados SqlServer
    ''' </summary>
    ''' <param name="CNPJ">Chaves primárias - Obrigatório</param>
    ''' <returns>MFDContribuintesPorLeitMF</returns>
    ''' <remarks></remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As System.Data.Common.DbDataReader Implements IMFDContribuintesPorLeitMFDAL._obter


        Dim comando As SqlClient.SqlCommand        'Guarda comando SQL
        Dim strComandoSelect As String        'Comando SQL

        'Variáveis de negocio - não alterar
        strComandoSelect = MFDContribuintesPorLeitMFDALSQL._obterSQLSelect(CNPJ)

        ' BDados.Conexao must be an open SqlConnection; the cast throws for any other connection
        ' type.
        comando = New SqlClient.SqlCommand(strComandoSelect, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' *** ATENÇÂO: Quando estes comando são executados, é necessário, inserir parametros que contém o valor do critério do select que fará a busca
        If CNPJ.Trim() <> "" Then
            ' As in _consultar, @CNPJ is bound only for a non-blank key, so the SQL text and the
            ' parameter list must agree on when @CNPJ appears. A Nothing CNPJ throws at Trim.
            With comando
                .Parameters.Add("@CNPJ", SqlDbType.VarChar)
                .Parameters("@CNPJ").Value = CNPJ
            End With
        End If

        Dim dataReader As SqlClient.SqlDataReader

        Try
            '*** Consulta qual sera o dataReader
            dataReader = comando.ExecuteReader()     'Retorna ponteiro para um DataReader com registros determinados pelo comando
            '***

            Return dataReader
            '
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)    'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex    'Relança mensagens não esperadas
            '
        End Try

    End Function
#End Region

#Region "INCLUIR"
    '''  <summary>
    '''  Implementação da rotina que inclui um Contribuintes Por Leit MF no banco de dados SqlServer
    ''' </summary>
    ''' <param name="MFDContribuintesPorLeitMFBO">Contribuintes Por Leit MF a ser incluso no banco de dados</param>
    ''' <remarks></remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO) Implements IMFDContribuintesPorLeitMFDAL._incluir
        '
        Dim comando As System.Data.Common.DbCommand                        'Guarda comando SQL

        ' This builds a new command with all fourteen parameters declared but no values yet; the
        ' block below fills every one.
        comando = _consultarComandoIncluir(BDados.Conexao)

        '    ' *** Informação de valores a serem inseridos, nas instruçoes abaixo
        With MFDContribuintesPorLeitMFBO
            ' Each value goes into a parameter created by _consultarComandoIncluir, looked up by
            ' exact name. A name missing from that list makes the indexer throw before anything
            ' runs, so both lists must stay in step. Note "@Ic_Sincronizado" keeps its underscore
            ' while the property has none.
            If Not .CNPJ Is String.Empty Then comando.Parameters("@CNPJ").Value = .CNPJ Else comando.Parameters("@CNPJ").Value = Convert.DBNull
            If Not .CodificacaoGT Is Nothing Then comando.Parameters("@CodificacaoGT").Value = .CodificacaoGT Else comando.Parameters("@CodificacaoGT").Value = Convert.DBNull
            If Not IsDBNull(.contCOOLeitMF) Then comando.Parameters("@contCOOLeitMF").Value = .contCOOLeitMF Else comando.Parameters("@contCOOLeitMF").Value = Convert.DBNull
            If Not IsDBNull(.contCRO) Then comando.Parameters("@contCRO").Value = .contCRO Else comando.Parameters("@contCRO").Value = Convert.DBNull
            ' A Date that equals Nothing is DateTime.MinValue, which is earlier than SQL Server
            ' datetime accepts (1753 onward). That case is sent as DBNull instead.
            If Not .DataHoraProg = Nothing Then comando.Parameters("@DataHoraProg").Value = .DataHoraProg Else comando.Parameters("@DataHoraProg").Value = Convert.DBNull
            If Not .HoraInicioLeitMF = Nothing Then comando.Parameters("@HoraInicioLeitMF").Value = .HoraInicioLeitMF Else comando.Parameters("@HoraInicioLeitMF").Value = Convert.DBNull
            If Not IsDBNull(.HorarioVerao) Then comando.Parameters("@HorarioVerao").Value = .HorarioVerao Else comando.Parameters("@HorarioVerao").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .InscEstadual Is Nothing Then comando.Parameters("@InscEstadual").Value = .InscEstadual Else comando.Parameters("@InscEstadual").Value = Convert.DBNull
            If Not .InscMunicipal Is Nothing Then comando.Parameters("@InscMunicipal").Value = .InscMunicipal Else comando.Parameters("@InscMunicipal").Value = Convert.DBNull
            If Not IsDBNull(.Ordem) Then comando.Parameters("@Ordem").Value = .Ordem Else comando.Parameters("@Ordem").Value = Convert.DBNull
            If Not .TipoImpressora Is Nothing Then comando.Parameters("@TipoImpressora").Value = .TipoImpressora Else comando.Parameters("@TipoImpressora").Value = Convert.DBNull
            If Not .UF Is Nothing Then comando.Parameters("@UF").Value = .UF Else comando.Parameters("@UF").Value = Convert.DBNull
            If Not IsDBNull(.ValorGT) Then comando.Parameters("@ValorGT").Value = .ValorGT Else comando.Parameters("@ValorGT").Value = Convert.DBNull
        End With

        Try
            ' *** Executando o comandoComo não esta havendo um retorno, então usamos ExecuteNonQuery() que retorna o número de registros alterados
            comando.ExecuteNonQuery()                                     'Executar o comando
            ' *** 
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex                                                    'Relança mensagens não esperadas
        End Try

    End Sub
#End Region

#Region "ALTERAR"
    '''  <summary>
    '''  Implementação da rotina que altera um Contribuintes Por Leit MF do banco de dados SqlServer
    ''' </summary>
    ''' <param name="MFDContribuintesPorLeitMFBO">Um objeto do tipo MFDContribuintesPorLeitMF</param>
    ''' <remarks></remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO) Implements IMFDContribuintesPorLeitMFDAL._alterar


        Dim comando As System.Data.Common.DbCommand                        'Guarda comando SQL

        ' This builds a new command with the same fourteen parameters as the insert; the block
        ' below fills every one.
        comando = _consultarComandoAtualizar(BDados.Conexao)

        ' *** Informação de valores a serem alterados, nas instruçoes abaixo
        With MFDContribuintesPorLeitMFBO
            ' These names must match those added in _consultarComandoAtualizar. The same fourteen
            ' values are bound as for the insert, so both blocks change together.
            If Not .CNPJ Is String.Empty Then comando.Parameters("@CNPJ").Value = .CNPJ Else comando.Parameters("@CNPJ").Value = Convert.DBNull
            If Not .CodificacaoGT Is Nothing Then comando.Parameters("@CodificacaoGT").Value = .CodificacaoGT Else comando.Parameters("@CodificacaoGT").Value = Convert.DBNull
            If Not IsDBNull(.contCOOLeitMF) Then comando.Parameters("@contCOOLeitMF").Value = .contCOOLeitMF Else comando.Parameters("@contCOOLeitMF").Value = Convert.DBNull
            If Not IsDBNull(.contCRO) Then comando.Parameters("@contCRO").Value = .contCRO Else comando.Parameters("@contCRO").Value = Convert.DBNull
            ' As in the insert, a Date equal to Nothing (DateTime.MinValue) falls outside the
            ' datetime range and is sent as DBNull.
            If Not .DataHoraProg = Nothing Then comando.Parameters("@DataHoraProg").Value = .DataHoraProg Else comando.Parameters("@DataHoraProg").Value = Convert.DBNull
            If Not .HoraInicioLeitMF = Nothing Then comando.Parameters("@HoraInicioLeitMF").Value = .HoraInicioLeitMF Else comando.Parameters("@HoraInicioLeitMF").Value = Convert.DBNull
            If Not IsDBNull(.HorarioVerao) Then comando.Parameters("@HorarioVerao").Value = .HorarioVerao Else comando.Parameters("@HorarioVerao").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .InscEstadual Is Nothing Then comando.Parameters("@InscEstadual").Value = .InscEstadual Else comando.Parameters("@InscEstadual").Value = Convert.DBNull
            If Not .InscMunicipal Is Nothing Then comando.Parameters("@InscMunicipal").Value = .InscMunicipal Else comando.Parameters("@InscMunicipal").Value = Convert.DBNull
            If Not IsDBNull(.Ordem) Then comando.Parameters("@Ordem").Value = .Ordem Else comando.Parameters("@Ordem").Value = Convert.DBNull
            If Not .TipoImpressora Is Nothing Then comando.Parameters("@TipoImpressora").Value = .TipoImpressora Else comando.Parameters("@TipoImpressora").Value = Convert.DBNull
            If Not .UF Is Nothing Then comando.Parameters("@UF").Value = .UF Else comando.Parameters("@UF").Value = Convert.DBNull
            If Not IsDBNull(.ValorGT) Then comando.Parameters("@ValorGT").Value = .ValorGT Else comando.Parameters("@ValorGT").Value = Convert.DBNull
        End With

        Try
            ' The row count is not checked, so an update that matches no row completes without
            ' error.
            comando.ExecuteNonQuery()     'Executar o comando SQL
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex                                                    'Relança mensagens não esperadas
            '
        End Try

    End Sub
#End Region

#Region "EXCLUIR"
    ''' <summary>
    '''  Implementação da rotina que apaga um Contribuintes Por Leit MF do banco de dados SqlServer
    ''' </summary>
    ''' <param name="CNPJ">Chaves primárias</param>
    ''' <remarks></remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CNPJ As String) Implements IMFDContribuintesPorLeitMFDAL._excluir

        Dim comando As System.Data.Common.DbCommand     'Guarda comando SQL

        ' *** Apagando as informações
        comando = _consultarComandoExcluir(BDados.Conexao, CNPJ)
        ' @CNPJ is always bound here, even when blank, unlike the select methods, which skip a
        ' blank key.
        comando.Parameters("@CNPJ").Value = CNPJ

        Try
            ' The row count is not checked, so deleting a CNPJ that has no row completes without
            ' error.
            comando.ExecuteNonQuery()     'Executar o comando SQL
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex                                                    'Relança mensagens não esperadas
            '
        End Try

    End Sub
#End Region

#Region "EXISTE"
    '''  <summary>
    '''  Implementação da rotina que avalia se um Contribuintes Por Leit MF existe no banco de dados SqlServer
    ''' </summary>
    ''' <param name="CNPJ">Chaves primárias</param>
    ''' <remarks></remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As Boolean Implements IMFDContribuintesPorLeitMFDAL._existe


        Dim comando As SqlClient.SqlCommand        'Guarda comando SQL
        Dim strComandoSelect As String        'Comando SQL
        Dim strretorno As String
        Dim Existe As Boolean = False

        'Variáveis de negocio - não alterar
        strComandoSelect = MFDContribuintesPorLeitMFDALSQL._existeSQLSelect(CNPJ)

        comando = New SqlClient.SqlCommand(strComandoSelect, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' The parameter is bound only when CNPJ is not blank, so the text from _existeSQLSelect
        ' must not reference @CNPJ for a blank key.
        If CNPJ.Trim() <> "" Then
            With comando
                .Parameters.Add("@CNPJ", SqlDbType.VarChar)
                .Parameters("@CNPJ").Value = CNPJ
            End With
        End If

        Try
            ' When no row is found, ExecuteScalar returns Nothing. In VB a Nothing string compares
            ' equal to String.Empty, so Existe stays False. A first column holding an empty string
            ' also reads as not existing.
            strretorno = CStr(comando.ExecuteScalar()) 'Retorna o valor encontrado pelo comando
            If strretorno <> String.Empty Then Existe = True
            Return Existe 'Retorna se encontrou ou não o registro, caso True ele utilizo a condição visto que esta-se fazendo uma busca valor <> String.Empty
            '
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex    'Relança mensagens não esperadas
            '
        End Try


    End Function
#End Region

#Region "COMPLEMENTARES"
    '''  <summary>
    '''  Implementação da rotina que consulta o proximo identificador a ser utilizado
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMFDContribuintesPorLeitMFDAL._consultarIdentificador

        Dim strComandoSelect As String        'Comando SQL

        strComandoSelect = MFDContribuintesPorLeitMFDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlClient.SqlCommand(strComandoSelect, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            ' The value is only read; this method does not reserve it. With no row, CInt(Nothing)
            ' yields 0.
            Return CInt(comando.ExecuteScalar())                      'Retorna o valor encontrado pelo comando

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex    'Relança mensagens não esperadas
            '
        End Try


    End Function


    ''' <summary>
    ''' Implementação da rotina que obtem o NoCheckSum  apartir da chave primária 
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CNPJ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CNPJ As String) As Integer Implements IMFDContribuintesPorLeitMFDAL._obterNoCheckSum


        Dim comando As SqlClient.SqlCommand        'Guarda comando SQL
        Dim strComandoSelect As String        'Comando SQL

        'Variáveis de negocio - não alterar
        strComandoSelect = MFDContribuintesPorLeitMFDALSQL._obterNoCheckSumSQLSelect(CNPJ)


        comando = New SqlClient.SqlCommand(strComandoSelect, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' *** ATENÇÂO: Quando estes comando são executados, é necessário, inserir parametros que contém o valor do critério do select que fará a busca
        If CNPJ.Trim() <> "" Then
            With comando
                .Parameters.Add("@CNPJ", SqlDbType.VarChar)
                .Parameters("@CNPJ").Value = CNPJ
            End With
        End If

        Try
            ' A DBNull result returns 0. With no row, ExecuteScalar gives Nothing and CInt turns
            ' that into 0 too. Callers therefore cannot tell a missing row, a null value and a
            ' stored zero apart.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                ' The query runs a second time here, and this second result is the one converted.
                Return CInt(comando.ExecuteScalar())
            End If
            '
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex    'Relança mensagens não esperadas
            '
        End Try
    End Function

    ''' <summary>
    '''  Implementação da rotina que apaga todos os dados do banco de dados SqlServer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMFDContribuintesPorLeitMFDAL._excluir
        '
        Dim comando As SqlClient.SqlCommand     'Guarda comando SQL
        Dim strComandoDelete As String             'Comando SQL

        ' *** Apagando as informações
        strComandoDelete = MFDContribuintesPorLeitMFDALSQL._apagarTodosSQL()
        ' This runs the statement from _apagarTodosSQL with no parameters or key filter.
        comando = New SqlClient.SqlCommand(strComandoDelete, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            ' Nothing here asks for confirmation or checks the row count.
            comando.ExecuteNonQuery()     'Executar o comando SQL
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)       'Levanta uma exceção de execução de SQL
        Catch ex As Exception
            Throw ex                                                    'Relança mensagens não esperadas
            '
        End Try
    End Sub
#End Region

#Region "SQL Parametrizado"
    '''  <summary>
    '''  Implementação da função que retorna o comando de inclusão de um Contribuintes Por Leit MF
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>DBCommand</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        '*******************************************
        ' *** ALTERAR de acordo com os dados que deseja trabalhar
        ' *********************************************
        '
        Dim strComandoInsert As String              'Comando SQL
        Dim comando As SqlClient.SqlCommand                        'Guarda comando SQL

        strComandoInsert = MFDContribuintesPorLeitMFDALSQL._consultarSQLInsert()
        '    ' *** Informaçao dos parametros existentes

        comando = New SqlClient.SqlCommand(strComandoInsert, CType(conexao, System.Data.SqlClient.SqlConnection))
        With comando
            ' For VarChar the size caps what is sent; for example, a 3-character UF goes out as
            ' its first 2 characters. The last argument names a DataRow source column and only
            ' matters when a data adapter runs the command.
            .Parameters.Add("@CNPJ", SqlDbType.VarChar, 30, "CNPJ")
            .Parameters.Add("@CodificacaoGT", SqlDbType.VarChar, 20, "CodificacaoGT")
            .Parameters.Add("@contCOOLeitMF", SqlDbType.Int, 10, "contCOOLeitMF")
            .Parameters.Add("@contCRO", SqlDbType.Int, 10, "contCRO")
            .Parameters.Add("@DataHoraProg", SqlDbType.DateTime, 10, "DataHoraProg")
            .Parameters.Add("@HoraInicioLeitMF", SqlDbType.DateTime, 10, "HoraInicioLeitMF")
            .Parameters.Add("@HorarioVerao", SqlDbType.Int, 10, "HorarioVerao")
            ' For Bit the size argument has no effect; only the type decides what is sent.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@InscEstadual", SqlDbType.VarChar, 30, "InscEstadual")
            .Parameters.Add("@InscMunicipal", SqlDbType.VarChar, 30, "InscMunicipal")
            .Parameters.Add("@Ordem", SqlDbType.Int, 10, "Ordem")
            .Parameters.Add("@TipoImpressora", SqlDbType.VarChar, 5, "TipoImpressora")
            .Parameters.Add("@UF", SqlDbType.VarChar, 2, "UF")
            .Parameters.Add("@ValorGT", SqlDbType.Decimal, 15, "ValorGT")
        End With

        Return comando
        '
    End Function
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        '
        Dim strComandoUpdate As String              'Comando SQL
        Dim comando As SqlClient.SqlCommand                        'Guarda comando SQL

        strComandoUpdate = MFDContribuintesPorLeitMFDALSQL._consultarSQLUpdate()
        ' *** Informaçao dos parametros existentes

        comando = New SqlClient.SqlCommand(strComandoUpdate, CType(conexao, System.Data.SqlClient.SqlConnection))
        With comando

            ' This list mirrors _consultarComandoIncluir one for one, including the sizes. A
            ' parameter added to the UPDATE text must appear in both this list and the value block
            ' in _alterar.
            .Parameters.Add("@CNPJ", SqlDbType.VarChar, 30, "CNPJ")
            .Parameters.Add("@CodificacaoGT", SqlDbType.VarChar, 20, "CodificacaoGT")
            .Parameters.Add("@contCOOLeitMF", SqlDbType.Int, 10, "contCOOLeitMF")
            .Parameters.Add("@contCRO", SqlDbType.Int, 10, "contCRO")
            .Parameters.Add("@DataHoraProg", SqlDbType.DateTime, 10, "DataHoraProg")
            .Parameters.Add("@HoraInicioLeitMF", SqlDbType.DateTime, 10, "HoraInicioLeitMF")
            .Parameters.Add("@HorarioVerao", SqlDbType.Int, 10, "HorarioVerao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@InscEstadual", SqlDbType.VarChar, 30, "InscEstadual")
            .Parameters.Add("@InscMunicipal", SqlDbType.VarChar, 30, "InscMunicipal")
            .Parameters.Add("@Ordem", SqlDbType.Int, 10, "Ordem")
            .Parameters.Add("@TipoImpressora", SqlDbType.VarChar, 5, "TipoImpressora")
            .Parameters.Add("@UF", SqlDbType.VarChar, 2, "UF")
            .Parameters.Add("@ValorGT", SqlDbType.Decimal, 15, "ValorGT")
        End With

        Return comando
        '
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CNPJ As String) As System.Data.Common.DbCommand

        Dim strComandoDelete As String             'Comando SQL
        Dim comando As SqlClient.SqlCommand                        'Guarda comando SQL

        strComandoDelete = MFDContribuintesPorLeitMFDALSQL._consultarSQLDelete()
        ' *** Informaçao dos parametros existentes
        comando = New SqlClient.SqlCommand(strComandoDelete, CType(conexao, System.Data.SqlClient.SqlConnection))
        ' Only the key parameter is declared; its value is set by _excluir after this returns.
        With comando
            .Parameters.Add("@CNPJ", SqlDbType.VarChar, 30, "CNPJ")
        End With

        Return comando
        '
    End Function
#End Region

End Class 'MFDContribuintesPorLeitMFDALSqlServer
