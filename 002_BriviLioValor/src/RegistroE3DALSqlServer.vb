' Provides SQL Server data access for RegistroE3 records: querying by user code and serial number,
' existence and checksum lookups, insert, update, delete and checksum refresh. Query and write
' methods fetch SQL text from RegistroE3DALSQL, build a SqlCommand on the connection held by the
' BancoDeDados argument, fill the parameters and execute it. Write methods get a parameter set
' from a private factory and then assign values by name, so the names in the factory and in the
' caller must agree. SqlExceptions are rethrown as ExecuteSqlException. The caller owns the
' connection and must open it before any call; nothing here opens or closes it.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class RegistroE3DALSqlServer
    Implements IRegistroE3DAL

    ''' <summary>
    ''' Runs the RegistroE3 select with two optional filters and returns the reader still open. A
    ''' filter left at its default adds no parameter, so the text that _consultarSQLSelect builds
    ''' from the same arguments must then have no placeholder for it, or SQL Server reports a
    ''' missing parameter. The caller must close the reader before running another command on the
    ''' same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoSerie As [String] = "") As DbDataReader Implements IRegistroE3DAL._consultar
        Dim strSql As String = RegistroE3DALSQL._consultarSQLSelect(CdPessoaUsuaria, NoSerie)
        Dim DbCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strSql, BDados.Conexao)


        ' Comparing an Integer with Nothing compares it with 0, so CdPessoaUsuaria = 0 leaves
        ' @CdPessoaUsuaria out and does not filter by user code 0.
        If CdPessoaUsuaria <> Nothing Then
            With DbCom
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' NoSerie must not be Nothing, because Trim is called on it. A value of "  " counts as
        ' blank and leaves @NoSerie out, while " A1 " is sent untrimmed, spaces included.
        If NoSerie.Trim() <> "" Then
            With DbCom
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If

        Try
            Return DbCom.ExecuteReader()
        Catch sqlE As SqlException
            ' The SqlException is wrapped with a message built from the command and the error, and
            ' the original is passed along. Other exceptions propagate.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Consulta os dados da RegistroE3 do banco de dados para preenchimento 
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"> Identificador da pessoa usuaria </param>
    ''' <returns> Retorna DbDataReader que: A RegistroE3 do usuario na empresa informada </returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As [String]) As DbDataReader Implements IRegistroE3DAL._obter
        ' Uses the same parameter rules as _consultar, with the text from _obterSQLSelect. The
        ' ByRef arguments are only read, never changed.
        Dim strSql As String = RegistroE3DALSQL._obterSQLSelect(CdPessoaUsuaria, NoSerie)
        Dim DbCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strSql, BDados.Conexao)


        If CdPessoaUsuaria <> Nothing Then
            With DbCom
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSerie.Trim() <> "" Then
            With DbCom
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If


        Try
            Return DbCom.ExecuteReader()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Grava RegistroE3 no banco de dados
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <param name="RegistroE3BO">Contém dados de registroE3 que serão gravados no banco de dados </param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO) Implements IRegistroE3DAL._incluir
        ' The factory returns all nine parameters declared but without values. Each one is then
        ' set below, either from RegistroE3BO or to DBNull, so the column receives NULL.
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RegistroE3BO
            ' A user code of 0 is stored as NULL, not as 0.
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            ' For the Ds_ fields, only Nothing becomes NULL. An empty string is sent as an empty
            ' string.
            If .DsMarcaECF IsNot Nothing Then Comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF Else Comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
            If .DsMFAdicional IsNot Nothing Then Comando.Parameters("@Ds_MFAdicional").Value = .DsMFAdicional Else Comando.Parameters("@Ds_MFAdicional").Value = Convert.DBNull
            If .DsModeloECF IsNot Nothing Then Comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF Else Comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            If .DsTipoECF IsNot Nothing Then Comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF Else Comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
            ' The default value of the property's type, which Nothing stands for in the
            ' comparison, is sent as NULL.
            If .DtAtualizacaoEstoque <> Nothing Then Comando.Parameters("@Dt_AtualizacaoEstoque").Value = .DtAtualizacaoEstoque Else Comando.Parameters("@Dt_AtualizacaoEstoque").Value = Convert.DBNull
            ' NoChecksumPAF and IcSincronizado are sent as they are unless they already hold
            ' DBNull.
            If Not IsDBNull(.NoChecksumPAF) Then Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            ' In VB a Nothing string equals String.Empty, so both Nothing and "" are stored as
            ' NULL here. This differs from the Ds_ fields above.
            If .NoSerie <> String.Empty Then Comando.Parameters("@No_Serie").Value = .NoSerie Else Comando.Parameters("@No_Serie").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With
        Try
            ' The affected-row count is ignored, so a statement that touches no row still returns
            ' normally.
            Comando.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Sub

    ''' <summary>
    ''' Atuliza RegistroE3 na tabela do banco de dados 
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <param name="RegistroE3BO">Contém dados de RegistroE3 que serão gravados no banco de dados </param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO) Implements IRegistroE3DAL._alterar
        ' Fills the update command field by field with the same NULL rules that _incluir applies
        ' to the insert. A change to one of these mappings has to be repeated in the other to keep
        ' both writes consistent.
        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RegistroE3BO
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            If .DsMarcaECF IsNot Nothing Then Comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF Else Comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
            If .DsMFAdicional IsNot Nothing Then Comando.Parameters("@Ds_MFAdicional").Value = .DsMFAdicional Else Comando.Parameters("@Ds_MFAdicional").Value = Convert.DBNull
            If .DsModeloECF IsNot Nothing Then Comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF Else Comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            If .DsTipoECF IsNot Nothing Then Comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF Else Comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
            If .DtAtualizacaoEstoque <> Nothing Then Comando.Parameters("@Dt_AtualizacaoEstoque").Value = .DtAtualizacaoEstoque Else Comando.Parameters("@Dt_AtualizacaoEstoque").Value = Convert.DBNull
            If Not IsDBNull(.NoChecksumPAF) Then Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            If .NoSerie <> String.Empty Then Comando.Parameters("@No_Serie").Value = .NoSerie Else Comando.Parameters("@No_Serie").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Sub

    ''' <summary>
    ''' Exclui RegistroE3 da tabela do banco de dados
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <param name="CdPessoaUsuaria">Identificador da pessoa usuaria</param>
    ''' <param name="NoSerie">Número de série do registroE3 </param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As [String]) Implements IRegistroE3DAL._excluir
        ' Unlike the query methods, both keys are always assigned here: a user code of 0 is sent
        ' as 0 rather than being skipped or sent as NULL.
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoSerie)
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@No_Serie").Value = NoSerie

        Try
            Comando.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch E As Exception
            Throw E
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se RegistroE3 existe na tabela do banco de dados
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <param name="CdPessoaUsuaria">Identificador da pessoa usuaria</param>
    ''' <param name="NoSerie">Número de série do registroE3 </param>
    ''' <returns>Retorna True se RegistroE3 existir e False se RegistroE3 não existir</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As [String]) As Boolean Implements IRegistroE3DAL._existe
        ' Builds the lookup with the same optional filters as _consultar and reports whether its
        ' scalar result is non-empty.
        Dim strSql As String = RegistroE3DALSQL._existeSQLSelect(CdPessoaUsuaria, NoSerie)
        Dim DbCom As New SqlClient.SqlCommand(strSql, BDados.Conexao)
        Dim id As [String]


        If CdPessoaUsuaria <> Nothing Then
            With DbCom
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSerie.Trim() <> "" Then
            With DbCom
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            ' The scalar object is converted to String. When there are no rows it is Nothing,
            ' which VB treats as equal to String.Empty, so the method returns False. A first
            ' column reading "7" gives True.
            id = DbCom.ExecuteScalar()
            If id <> String.Empty Then Return True Else Return False
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Obtém o último identificador  do registroE3 
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <returns>Retorna o último identificador</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IRegistroE3DAL._consultarIdentificador
        ' Returns the first column of the first row of the identifier query, converted to Int32.
        ' An empty result (Nothing) converts to 0.
        Dim strSql As String = RegistroE3DALSQL._consultarSQLSelectIdentificador()
        Dim DbCom As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        Try
            Return DbCom.ExecuteScalar()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Function

    ''' <summary>
    ''' Obtém o checksum 
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <returns>Retorna o checksum</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoSerie As [String]) As Int32 Implements IRegistroE3DAL._obterNoCheckSum
        ' Looks up the checksum with the same optional filters and parameter rules as _consultar.
        Dim strSql As String = RegistroE3DALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoSerie)
        Dim DbCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strSql, BDados.Conexao)


        If CdPessoaUsuaria <> Nothing Then
            With DbCom
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSerie.Trim() <> "" Then
            With DbCom
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            ' A DBNull checksum yields 0. Otherwise the query is executed a second time and that
            ' result, converted to Int32, is returned, so both runs must see the same row. With no
            ' rows, the second call also returns Nothing, which converts to 0.
            If IsDBNull(DbCom.ExecuteScalar) Then Return 0 Else Return DbCom.ExecuteScalar()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Function

    ''' <summary>
    ''' Atualiza o Checksum do registro do PAF  
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    ''' <param name="RegistroE3BO">Dados referente para atualizar a sequencia do senco do registro</param>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO) Implements IRegistroE3DAL._atualizarCheckSumDeRegistroPAF
        ' Only the two keys are taken from RegistroE3BO; its other fields are not used here.
        Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RegistroE3BO
            If .CdPessoaUsuaria <> Nothing Then Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            ' Here only Nothing becomes NULL. An empty serial is sent as "", unlike in _incluir
            ' and _alterar.
            If .NoSerie IsNot Nothing Then Comando.Parameters("@No_Serie").Value = .NoSerie Else Comando.Parameters("@No_Serie").Value = Convert.DBNull
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Sub

    ''' <summary>
    ''' Atualiza o Checksum da Tabela do PAF  
    ''' </summary>
    ''' <param name="BDados">Estancia do Banco da Dados</param>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRegistroE3DAL._atualizarCheckSumDeTabelaPAF
        ' The command carries no parameters, so the statement from
        ' _selectUpDateCheckSumDeTabelaPAFSQL runs without any key from the caller.
        Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Sub

    ''' <summary>
    ''' Verifica check de tabela da PAF 
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRegistroE3DAL._validarCheckSumDeTabelaPAF
        Dim strSql As String = RegistroE3DALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim DbCom As New SqlClient.SqlCommand(strSql, BDados.Conexao)
        Dim Retorno As Boolean = True

        Try
            Return Retorno
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Function

    ''' <summary>
    ''' Verifica check de registro da PAF 
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO) As Boolean Implements IRegistroE3DAL._validarCheckSumDeRegistroPAF
        Dim strSql As String = RegistroE3DALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim DbCom As New SqlClient.SqlCommand(strSql, BDados.Conexao)
        Dim Retorno As Boolean = True

        Try
            Return Retorno
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCom, sqlE), sqlE)
        Catch E As Exception
            Throw E
        End Try
    End Function

    ''' <summary>
    ''' Declares the nine insert parameters with types and sizes but no values. A parameter whose
    ''' Value stays Nothing is reported by SQL Server as not supplied, so _incluir assigns every one
    ''' of them.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strInsertSQL As String = RegistroE3DALSQL._consultarSQLInsert()
        Dim DBCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strInsertSQL, conexao)

        With DBCom
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' For VarChar, the Size limits what is sent. A 10-character Ds_TipoECF reaches the
            ' server as its first 7 characters, and Ds_MFAdicional keeps only 1 character. The
            ' source column names matter only if a data adapter uses the command.
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 20, "Ds_MarcaECF")
            .Parameters.Add("@Ds_MFAdicional", SqlDbType.VarChar, 1, "Ds_MFAdicional")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
            ' The size given for the Int, DateTime and Bit parameters has no effect on these
            ' fixed-length types.
            .Parameters.Add("@Dt_AtualizacaoEstoque", SqlDbType.DateTime, 10, "Dt_AtualizacaoEstoque")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 20, "No_Serie")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        End With

        Return DBCom
    End Function

    ''' <summary>
    ''' Uses the same names, types and sizes as the insert factory. _alterar assigns values by these
    ''' nine names, so the update text has to use exactly these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strUpdateSQL As String = RegistroE3DALSQL._consultarSQLUpdate()
        Dim DBCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strUpdateSQL, conexao)

        With DBCom
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 20, "Ds_MarcaECF")
            .Parameters.Add("@Ds_MFAdicional", SqlDbType.VarChar, 1, "Ds_MFAdicional")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
            .Parameters.Add("@Dt_AtualizacaoEstoque", SqlDbType.DateTime, 10, "Dt_AtualizacaoEstoque")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 20, "No_Serie")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        End With

        Return DBCom
    End Function

    ''' <summary>
    ''' Declares only the two key parameters. Their values are assigned afterwards by _excluir
    ''' rather than from the arguments received here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As [String]) As DbCommand
        Dim strDeleteSQL As String = RegistroE3DALSQL._consultarSQLDelete()
        Dim DBCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strDeleteSQL, conexao)

        With DBCom
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 20, "No_Serie")
        End With

        Return DBCom
    End Function


    ''' <summary>
    ''' Declares the two key parameters that _atualizarCheckSumDeRegistroPAF fills from
    ''' RegistroE3BO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strFuncaoSQL = RegistroE3DALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim DBCom As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(strFuncaoSQL, conexao)


        With DBCom
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 20, "No_Serie")

        End With

        Return DBCom
    End Function

    ''' <summary>
    ''' Returns the checksum-table command with no parameters declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strFuncaoSQL = RegistroE3DALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New System.Data.SqlClient.SqlCommand(strFuncaoSQL, conexao)
    End Function

End Class
