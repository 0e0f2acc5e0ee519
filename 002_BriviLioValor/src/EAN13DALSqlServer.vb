''' <summary>
''' Data access for EAN13BO rows on SQL Server. Each method runs one command on the connection held
''' by the BancoDeDados it is given, and never opens or closes that connection itself.
''' </summary>
Public Class EAN13DALSqlServer
    Implements IEAN13DAL

    '************************************(+)************************************
    'Nome.........: _consultar
    '               Consulta  EAN13BO  através  da chave primária  do  mesmo  .
    'Propriedades.:
    '               Param   1: CdCodBarras
    '               Param   2: CdPessoaUsuaria
    '               Param   3: CdProduto
    'Retorno......: DbDataReader
    '           RN.: _consultar005
    '           PR.: _consultar006
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCodBarras As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As Data.Common.DbDataReader Implements IEAN13DAL._consultar

        '   Inicializando a String de C.....: 
        Dim _consultarSQL As String = EAN13DALSQL._consultarSQLSelect(CdCodBarras, CdPessoaUsuaria, CdProduto)

        '   Criando o Comando..................(+)_consultar004
        Dim _Cmd As New SqlClient.SqlCommand(_consultarSQL, BDados.Conexao) '_consultar004

        '   Criando o(s) Parâmetro(s)........: [_consultar006]
        If CdCodBarras <> "" Then
            ' A parameter is added only for a filter that is set. An empty barcode or a zero user
            ' or product means "no filter", so a zero key can never be searched for. The select
            ' text comes from EAN13DALSQL with the same three arguments, and it must name exactly
            ' the parameters added here. A placeholder without a matching parameter fails when the
            ' command runs.
            With _Cmd

                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)

                .Parameters("@CdCodBarras").Value = CdCodBarras

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_consultar006]
        If CdPessoaUsuaria <> 0 Then
            With _Cmd

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)

                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_consultar006]
        If CdProduto <> 0 Then
            With _Cmd

                .Parameters.Add("@CdProduto", SqlDbType.Int)

                .Parameters("@CdProduto").Value = CdProduto

            End With
        End If
        '   Execução do(s) Comando(s)........:
        Try

            '   SQL-Command......................:
            ' The reader is handed back still open and still holding the connection. The caller
            ' owns it and must close it before running another command on that connection.
            Return _Cmd.ExecuteReader

        Catch sqlEx As SqlClient.SqlException
            ' An SQL error is rethrown as ExecuteSqlException, built from the command and the
            ' original SqlException. Any other error goes up unchanged.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    '************************************(+)************************************
    'Nome.........: _obter
    '               Consulta  EAN13BO  através  da chave primária  do  mesmo  e
    '               passado  como parâmetro.
    'Propriedades.:
    '               Param   1: CdCodBarras
    '               Param   2: CdPessoaUsuaria
    '               Param   3: CdProduto
    'Retorno......: DbDataReader
    '           RN.: _obter005
    '           PR.: _obter006
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbDataReader Implements IEAN13DAL._obter

        '   Inicializando a String de C.....:
        Dim _obterSQL As String = EAN13DALSQL._obterSQLSelect(CdCodBarras, CdPessoaUsuaria, CdProduto)

        '   Criando o Comando..................(+)_obter004
        Dim _Cmd As New SqlClient.SqlCommand(_obterSQL, BDados.Conexao) '_obter004

        '   Criando o(s) Parâmetro(s)........: [_obter006]
        If CdCodBarras.Trim <> "" Then
            ' Unlike _consultar, this check calls Trim. A barcode of Nothing throws here, so
            ' callers must pass a string. A blank or spaces-only barcode is not used as a filter.
            With _Cmd

                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)

                .Parameters("@CdCodBarras").Value = CdCodBarras

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_obter006]
        If CdPessoaUsuaria <> 0 Then
            With _Cmd

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)

                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_obter006]
        If CdProduto <> 0 Then
            With _Cmd

                .Parameters.Add("@CdProduto", SqlDbType.Int)

                .Parameters("@CdProduto").Value = CdProduto

            End With
        End If
        '   Execução do(s) Comando(s)........:
        Try

            '   SQL-Command......................:
            Return _Cmd.ExecuteReader

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    '************************************(+)************************************
    'Nome.........: _incluir
    '               Este método é responsável pela  inclusão do  registro  que
    '               descreve a entidade EAN13BO  na tabela correta do Banco de
    '               Dados.
    'Propriedades.:
    '               Param   1: EAN13BO
    'Retorno......: N/A
    'RN...........: _incluir036
    'PR...........: _incluir007
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EAN13BO As EAN13BO) Implements IEAN13DAL._incluir
        '   Declarando e Criando o Comando a ser processado.....:
        With BDados

            Dim _Cmd As Data.Common.DbCommand = _consultarComandoIncluir(.Conexao) '_incluir004

            '   Declarando e Criando o Comando a ser processado.....:
            With _Cmd '_incluir005

                With EAN13BO

                    ' An empty barcode and a zero user or product are stored as NULL, not as "" or
                    ' 0. Whether such a row is accepted depends on the table.
                    If .CdCodBarras <> String.Empty Then
                        _Cmd.Parameters("@Cd_CodBarras").Value = .CdCodBarras
                    Else
                        _Cmd.Parameters("@Cd_CodBarras").Value = Convert.DBNull
                    End If

                    If .CdPessoaUsuaria <> 0 Then
                        _Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        _Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If

                    If .CdProduto <> 0 Then
                        _Cmd.Parameters("@Cd_Produto").Value = .CdProduto
                    Else
                        _Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
                    End If

                    ' Only a flag that is DBNull is sent as NULL. Any other value is passed
                    ' through as it is.
                    If Not IsDBNull(.IcSincronizado) Then
                        _Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        _Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                End With

            End With
            Try
                ' A duplicate key or a constraint violation raises an SqlException, which reaches
                ' the caller as ExecuteSqlException. Nothing here checks whether the row already
                ' exists.
                _Cmd.ExecuteNonQuery()
            Catch sqlEx As SqlClient.SqlException
                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub


    '************************************(+)************************************
    'Nome.........: _alterar
    '               Método responsável  pela alteração  do  registro  no Banco
    '               de Dados. A alteração é feita na tabela mais básica  da  e-
    '               ntidade  EAN13BO  e de  
    '               acordo com  o  mapeamento  sejam  as tabelas  que      
    '               contemplem os atributos herdados.
    'Propriedades.:
    '               Param   1: EAN13BO
    'Retorno......: N/A
    'RN...........: _alterar030
    'PR...........: _alterar006
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EAN13BO As EAN13BO) Implements IEAN13DAL._alterar

        '   Declarando e Criando o Comando a ser processado.....:
        With BDados

            Dim _Cmd As Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao) '_alterar004

            '   Declarando e Criando o Comando a ser processado.....:
            With _Cmd '_alterar005

                With EAN13BO

                    ' The same empty/zero-to-NULL mapping as _incluir. The parameter names must
                    ' match the placeholders in the update text from EAN13DALSQL.
                    If .CdCodBarras <> String.Empty Then
                        _Cmd.Parameters("@Cd_CodBarras").Value = .CdCodBarras
                    Else
                        _Cmd.Parameters("@Cd_CodBarras").Value = Convert.DBNull
                    End If

                    If .CdPessoaUsuaria <> 0 Then
                        _Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        _Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If

                    If .CdProduto <> 0 Then
                        _Cmd.Parameters("@Cd_Produto").Value = .CdProduto
                    Else
                        _Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.IcSincronizado) Then
                        _Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        _Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                End With

            End With
            '   Execução do(s) Comando(s)...........:
            Try

                _Cmd.ExecuteNonQuery()

                '       Tratamento do Campo................:
            Catch sqlEx As SqlClient.SqlException

                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

            Catch ex As Exception

                Throw ex

            End Try

        End With

    End Sub

    '************************************(+)************************************
    'Nome.........: _excluir
    '               Executar  a  exclusão  do  registro  do  Banco  de Dados.
    'Propriedades.:
    '               Param   1: CdCodBarras
    'Retorno......: N/A
    'RN...........: _excluir010
    'PR...........: _excluir004
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IEAN13DAL._excluir

        '   Declarando e Criando o Comando a ser processado.....:
        With BDados

            Dim _Cmd As Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdCodBarras, CdPessoaUsuaria, CdProduto) '_excluir008

            '   Declarando e Criando o Comando a ser processado.....:
            With _Cmd

                ' The key values are sent exactly as given, with no mapping to NULL. An empty
                ' barcode or a zero key only matches rows that really hold "" or 0.
                .Parameters("@Cd_CodBarras").Value = CdCodBarras
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Cd_Produto").Value = CdProduto

            End With

            '   Execução do(s) Comando(s)...........:
            Try

                _Cmd.ExecuteNonQuery()

                '       Tratamento do Campo................:
            Catch sqlEx As SqlClient.SqlException

                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

            Catch ex As Exception

                Throw ex

            End Try

        End With

    End Sub

    '************************************(+)************************************
    'Nome.........: _existe
    '               Verificar  se  já  existe  uma  EAN13BO com a chave  primária
    '               igual  a que  está  sendo  inserida ou alterada.
    'RN...........: _existe003
    'Propriedades.:
    '               Param   1: CdCodBarras
    'Retorno......: Boolean
    'PR...........: _existe004
    'Data.........: 2011/04/21
    '************************************(-)************************************
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IEAN13DAL._existe

        '   Inicializando a String de C.....: _existe007
        Dim _existeSQL As String = EAN13DALSQL._existeSQLSelect(CdCodBarras, CdPessoaUsuaria, CdProduto)

        '   Criando o Comando..................(+)_existe004
        Dim _Cmd As New SqlClient.SqlCommand(_existeSQL, BDados.Conexao) '_existe004

        '   Criando o(s) Parâmetro(s)........: [_existe005]
        If CdCodBarras.Trim <> "" Then
            ' The same conditional parameters as _obter. A barcode of Nothing throws at Trim
            ' above.
            With _Cmd

                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)

                .Parameters("@CdCodBarras").Value = CdCodBarras

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_existe005]
        If CdPessoaUsuaria <> 0 Then
            With _Cmd

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)

                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        '   Criando o(s) Parâmetro(s)........: [_existe005]
        If CdProduto <> 0 Then
            With _Cmd

                .Parameters.Add("@CdProduto", SqlDbType.Int)

                .Parameters("@CdProduto").Value = CdProduto

            End With
        End If
        '   Execução do(s) Comando(s)........:
        Try

            '       SQL-Command..................:
            Dim _existeRetorno As String = _Cmd.ExecuteScalar

            ' ExecuteScalar returns Nothing when no row comes back. VB compares Nothing as equal
            ' to String.Empty, so "no row" gives False. Any non-empty first column gives True.
            If _existeRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    '************************************(+)************************************
    'Nome.........: _consultarIdentificador
    '               Consulta o Banco  de Dados pegando o último atributo utili-
    '               zado na construção da chave primária.
    'Propriedades.:
    '               Param   1: N/A
    'Retorno......: Integer - Identificador
    '           RN.: _consultarIdentificador..(+)vide RN
    '           PR.: _consultarIdentificador005
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEAN13DAL._consultarIdentificador

        '   Inicializando a String de C.....:
        Dim _consultarIdentificadorSQL As String = EAN13DALSQL._consultarSQLSelectIdentificador()

        '   Criando o Comando..................(+)_consultarIdentificador004
        Dim _Cmd As New SqlClient.SqlCommand(_consultarIdentificadorSQL, BDados.Conexao) '_consultarIdentificador004

        '   Execução do(s) Comando(s)..........:
        Try

            '   SQL-Command.........................:
            Return CInt(_Cmd.ExecuteScalar())

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Same filters as _obter, but the result is a single integer read from the first column of the
    ''' first row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IEAN13DAL._obterNoCheckSum

        Dim _obterNoCheckSumSQL As String = EAN13DALSQL._obterNoCheckSumSQLSelect(CdCodBarras, CdPessoaUsuaria, CdProduto)

        Dim _Cmd As New SqlClient.SqlCommand(_obterNoCheckSumSQL, BDados.Conexao)

        If CdCodBarras.Trim <> "" Then
            With _Cmd

                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)
                .Parameters("@CdCodBarras").Value = CdCodBarras

            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _Cmd

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        If CdProduto <> 0 Then
            With _Cmd

                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto

            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and once more to read the value. A
            ' NULL result gives 0. No row at all also gives 0, because CInt(Nothing) is 0 in VB.
            If IsDBNull(_Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(_Cmd.ExecuteScalar())
            End If
        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The arguments come in the order user, then barcode, unlike the other lookups. The result is
    ''' the integer the check query returns. No row gives 0, because CInt(Nothing) is 0.
    ''' </summary>
    Private Function _verificarSeCodBarrasJaEstaCadastrado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCodBarras As String) As Integer Implements IEAN13DAL._verificarSeCodBarrasJaEstaCadastrado

        Dim _verificarSeCodBarrasJaEstaCadastradoSQL As String = EAN13DALSQL._verificarSeCodBarrasJaEstaCadastradoSQL(CdPessoaUsuaria, CdCodBarras)

        Dim _Cmd As New SqlClient.SqlCommand(_verificarSeCodBarrasJaEstaCadastradoSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With _Cmd

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)

                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        ' This compares with String.Empty and does not Trim. Nothing counts as empty in VB, so no
        ' parameter is added for it, but a barcode of spaces is still sent as a filter.
        If CdCodBarras <> String.Empty Then
            With _Cmd

                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)

                .Parameters("@CdCodBarras").Value = CdCodBarras

            End With
        End If
        Try

            Return CInt(_Cmd.ExecuteScalar)

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Removes every barcode of one product for one user in a single delete. Both values are sent
    ''' as given, so a zero user or product is matched literally and not treated as "all".
    ''' </summary>
    Private Sub _excluirTodosCodBarrasDoProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IEAN13DAL._excluirTodosCodBarrasDoProduto
        With BDados

            Dim _Cmd As Data.Common.DbCommand = _consultarComandoExcluirTodosCodBarrasDoProduto(.Conexao, CdPessoaUsuaria, CdProduto)

            '   Declarando e Criando o Comando a ser processado.....:
            With _Cmd

                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Cd_Produto").Value = CdProduto

            End With

            '   Execução do(s) Comando(s)...........:
            Try

                _Cmd.ExecuteNonQuery()

                '       Tratamento do Campo................:
            Catch sqlEx As SqlClient.SqlException

                Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

            Catch ex As Exception

                Throw ex

            End Try

        End With
    End Sub

    ' Obter gtin final 
    Private Function _obterGTIN(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer) As String Implements IEAN13DAL._obterGTIN
        '   Inicializando a String de C.....: 
        Dim _obterGTINSQL As String = EAN13DALSQL._obterGTINSQL()

        '   Criando o Comando ................
        Dim _Cmd As New SqlClient.SqlCommand(_obterGTINSQL, BDados.Conexao)

        ' Both parameters are always added, even when zero, because the GTIN select text takes no
        ' arguments and must expect both.
        With _Cmd

            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

        End With

        With _Cmd

            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto

        End With

        ' No row gives Nothing. A NULL column raises InvalidCastException, since VB cannot convert
        ' DBNull to String.
        Try
            '   SQL-Command...................
            Return CType(_Cmd.ExecuteScalar(), String)

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ' Metodo para obter identificador de produto
    Private Function _obterProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCodBarras As String) As Integer Implements IEAN13DAL._obterProduto

        '   Inicializando a String de C.....: 
        Dim _obterProdutoSQL As String = EAN13DALSQL._obterProdutoSQL()

        '   Criando o Comando ................
        Dim _Cmd As New SqlClient.SqlCommand(_obterProdutoSQL, BDados.Conexao)

        ' User and barcode are always sent, even when empty or zero. A barcode of Nothing goes out
        ' without a value.
        With _Cmd

            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

        End With

        With _Cmd

            .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)
            .Parameters("@CdCodBarras").Value = CdCodBarras

        End With


        ' An unknown barcode gives 0, because CType(Nothing, Integer) is 0 in VB. A NULL product
        ' column raises InvalidCastException.
        Try
            '   SQL-Command...................
            Return CType(_Cmd.ExecuteScalar(), Integer)

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(_Cmd, sqlEx), sqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    '************************************(+)************************************
    'Nome.........: _consultarComandoIncluir
    '               Recuperar o comando de inclusão da tabela mais básica o e-
    '               ntidade EAN13BO e de acordo com o mapeamento sejam  as tabe-
    '               las que contemplem os  atributos herdados.
    'RN...........:
    'PR...........:
    'Propriedades.: Conexao
    'Retorno......: Data.SqlClient.SqlCommand
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        '   Inicializando a String de C.....:
        Dim insert As String = EAN13DALSQL._consultarSQLInsert()

        '   Criando o Comando..................(+)_consultarComandoIncluir008
        Dim cmd As New SqlClient.SqlCommand(insert, conexao) '_consultarComandoIncluir004

        ' A size of 14 holds a 13-digit EAN-13 as well as a 14-digit GTIN. SqlClient sends at most
        ' Size characters for a VarChar parameter. The sizes given for Int and Bit are ignored
        ' because those types have a fixed length. The fourth argument only names a source column,
        ' which matters only when a DataAdapter uses the command.
        cmd.Parameters.Add("@Cd_CodBarras", SqlDbType.VarChar, 14, "Cd_CodBarras")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd

    End Function

    '************************************(+)************************************
    'Nome.........: _consultarComandoAtualizar
    '               Recuperar o comando de update da tabela mais básica o en-
    '               tidade EAN13BO  e  de  acordo  com  o  mapeamento  sejam  as
    '               tabelas que contemplem os atributos herdados.
    'RN...........:
    'PR...........:
    'Propriedades.: Conexao
    'Retorno......: Data.SqlClient.SqlCommand
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        '   Inicializando a String de C.....: _consultarComandoAtualizar002
        Dim update As String = EAN13DALSQL._consultarSQLUpdate()

        '   Criando o Comando..................(+)_consultarComandoAtualizar005
        Dim cmd As New SqlClient.SqlCommand(update, conexao) '_consultarComandoAtualizar004

        '   Criando o(s) Parâmetro(s)........:
        cmd.Parameters.Add("@Cd_CodBarras", SqlDbType.VarChar, 14, "Cd_CodBarras")
        ' The names and types must stay the same as in _consultarComandoIncluir, because _alterar
        ' fills this command through the same parameter names.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd

    End Function

    '************************************(+)************************************
    'Nome.........: _consultarComandoExcluir
    '               Recuperar o comando de delete  da tabela mais básica  o en-
    '               tidade EAN13BO e de acordo com o mapeamento sejam  as tabe-
    '               las que contemplem os atributos herdados.
    'RN...........:
    'PR...........:
    'Propriedades.: Conexao
    'Retorno......: Data.SqlClient.SqlCommand
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbCommand

        '   Inicializando a String de Exclusão.....:
        Dim delete As String = EAN13DALSQL._consultarSQLDelete()

        '   Criando o Comando..........................(+)_consultarComandoExcluir021
        Dim cmd As New SqlClient.SqlCommand(delete, conexao) '_consultarComandoExcluir020

        '   Criando o(s) Parâmetro(s)....:
        cmd.Parameters.Add("@Cd_CodBarras", SqlDbType.VarChar, 14, "Cd_CodBarras")
        ' The barcode, user and product passed to this function are not used. The values are set
        ' by _excluir after it gets the command back.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return cmd

    End Function

    '************************************(+)************************************
    'Nome.........: _consultarComandoExcluirTodosCodBarrasDoProduto
    '               Recuperar o comando de delete  da tabela mais básica  o en-
    '               tidade EAN13BO e de acordo com o mapeamento sejam  as tabe-
    '               las que contemplem os atributos herdados.
    'RN...........:
    'PR...........:
    'Propriedades.: Conexao
    'Retorno......: Data.SqlClient.SqlCommand
    'Data.........: 2008/12/29
    '************************************(-)************************************
    Private Function _consultarComandoExcluirTodosCodBarrasDoProduto(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbCommand

        '   Inicializando a String de Exclusão.....:
        Dim delete As String = EAN13DALSQL._excluirTodosCodBarrasDoProdutoSQL()

        '   Criando o Comando..........................(+)_consultarComandoExcluir021
        Dim cmd As New SqlClient.SqlCommand(delete, conexao) '_consultarComandoExcluir020

        '   Criando o(s) Parâmetro(s)....:
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The names "@Cd_PessoaUsuaria" and "@Cd_Produto" must match the placeholders in the
        ' delete text and the names _excluirTodosCodBarrasDoProduto sets.
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Return cmd

    End Function

End Class
