' Data access for RecebimentoPeloECF rows on SQL Server: reads with optional filters, insert,
' update, delete, an existence test, the last identifier, and checksum upkeep and checks for
' single rows and for the whole table. Every method takes the SQL text from
' RecebimentoPeloECFDALSQL, builds a SqlCommand on the connection held by BancoDeDados, fills in
' the parameters and runs it. Write commands get their parameter set from the private builders in
' the region at the end; the methods then fill only the values. Each method turns a SqlException
' into an ExecuteSqlException that carries the command and its parameters.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
''' <summary>
''' Implements IRecebimentoPeloECFDAL with private members, so callers reach it only through the
''' interface. It holds no state between calls: the connection comes in each time through
''' BDados.Conexao, which must be a SqlConnection because every command casts it to one.
''' </summary>
Public Class RecebimentoPeloECFDALSqlServer
    Implements IRecebimentoPeloECFDAL
    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _consultar
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Consulta uma lista de objetos de RecebimentoPeloECF
    ''' </summary>
    ''' <returns>Lista com objetos de RecebimentoPeloECF</returns>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''------------------------------------------------------------------------------------
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As DateTime = Nothing, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoRecebimentoPeloECF As Integer = 0) As DbDataReader Implements IRecebimentoPeloECFDAL._consultar
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
        '--
        If CdPessoaUsuaria <> 0 Then
            ' A filter parameter is added only when its value is not 0. The same values go to
            ' _consultarSQLSelect, so the SQL text and the set of parameters added here must
            ' agree. For example, CdPessoaUsuaria = 0 with NoCOO = 15 adds only @NoCOO. A caller
            ' therefore cannot filter on the value 0 itself.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '--
        If DtEmissao <> Nothing Then
            ' For a DateTime, Nothing is the type's default value. An emission date left at that
            ' default counts as "no filter" and adds no @DtEmissao.
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissao").Value = DtEmissao
            End With
        End If
        '--
        If NoCOO <> 0 Then
            With cmd
                .Parameters.Add("@NoCOO", SqlDbType.Int)
                .Parameters.Item("@NoCOO").Value = NoCOO
            End With
        End If
        '--
        If NoImpressora <> 0 Then
            ' NoImpressora is a Byte, but it is sent as SqlDbType.Int. The widening is implicit,
            ' so printer numbers 1 to 255 act as filters and 0 means no filter.
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        '--
        If NoRecebimentoPeloECF <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimentoPeloECF", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoPeloECF").Value = NoRecebimentoPeloECF
            End With
        End If
        '-- Executar instrução SQL
        Try
            ' Returns an open DbDataReader on the shared connection and does not close it. The
            ' caller must read and close it before running another command on the same connection.
            Return cmd.ExecuteReader()
        Catch exp As SqlException
            ' The SqlException is kept as the inner exception. The message is built by
            ' Conversor.ParaString.MergeSqlEParametro from the command and the error, so the
            ' failing statement can be traced with its values.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            ' Exceptions that are not SqlException, such as an invalid connection cast or state,
            ' pass through without wrapping.
            Throw ex
        End Try
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _obter
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Obtem um objeto de RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As DbDataReader Implements IRecebimentoPeloECFDAL._obter
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        ' Same filter rules as _consultar, but the text comes from _obterSQLSelect. The keys are
        ' ByRef, yet this method only reads them and never assigns them.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' An emission date equal to the DateTime default adds no parameter, like the zero checks
        ' on the integer keys.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissao").Value = DtEmissao
            End With
        End If

        If NoCOO <> 0 Then
            With cmd
                .Parameters.Add("@NoCOO", SqlDbType.Int)
                .Parameters.Item("@NoCOO").Value = NoCOO
            End With
        End If

        ' The Byte printer number is widened to an Int parameter, as in _consultar.
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        If NoRecebimentoPeloECF <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimentoPeloECF", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoPeloECF").Value = NoRecebimentoPeloECF
            End With
        End If

        '-- Executar instrução SQL
        Try
            ' The caller receives an open reader and is responsible for closing it.
            Return cmd.ExecuteReader()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _incluir
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Inclui um registro de RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO) Implements IRecebimentoPeloECFDAL._incluir
        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As DbCommand

        '-- 
        cmd = _consultarComandoIncluir(BDados.Conexao)
        ' Each field in the business object is copied into the prebuilt parameter of the same
        ' name. An integer field equal to 0 becomes DBNull, so the row stores NULL rather than 0.
        ' For example, CdTipoDocumentoECF = 0 inserts NULL in Cd_TipoDocumentoECF.
        With RecebimentoPeloECFBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoDocumentoECF <> 0 Then
                cmd.Parameters.Item("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
            Else
                cmd.Parameters.Item("@Cd_TipoDocumentoECF").Value = Convert.DBNull
            End If
            If .CdTipoRecebimentoECF <> 0 Then
                cmd.Parameters.Item("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                cmd.Parameters.Item("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            ' Dates left at the DateTime default are stored as NULL, not as that date.
            If .DtEmissao <> Nothing Then
                cmd.Parameters.Item("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters.Item("@Dt_Emissao").Value = Convert.DBNull
            End If
            If .DtMovimento <> Nothing Then
                cmd.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters.Item("@Dt_Movimento").Value = Convert.DBNull
            End If
            ' This field is sent as is unless it holds DBNull itself. Unlike the zero checks
            ' around it, a checksum of 0 is stored as 0.
            If IsDBNull(.NoChecksumPAF) = False Then
                cmd.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters.Item("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If .NoCOO <> 0 Then
                cmd.Parameters.Item("@No_COO").Value = .NoCOO
            Else
                cmd.Parameters.Item("@No_COO").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters.Item("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters.Item("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters.Item("@No_Recebimento").Value = Convert.DBNull
            End If
            If .NoRecebimentoPeloECF <> 0 Then
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = .NoRecebimentoPeloECF
            Else
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = Convert.DBNull
            End If
            ' The amount uses the same DBNull test as the checksum, so an amount of 0 is inserted
            ' as 0, not as NULL.
            If IsDBNull(.VlRecebimento) = False Then
                cmd.Parameters.Item("@Vl_Recebimento").Value = .VlRecebimento
            Else
                cmd.Parameters.Item("@Vl_Recebimento").Value = Convert.DBNull
            End If
            ' The flag goes through CInt before the comparison. A value that converts to 0, as
            ' False does, is stored as NULL. Any other value, such as True (CInt gives -1), is
            ' sent as the flag itself.
            If CInt(.IcSincronizado) <> 0 Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        '-- Executar instrução SQL
        Try
            ' The number of affected rows is not checked. An insert that writes nothing, for
            ' example one blocked by a trigger, returns without error, while a key conflict comes
            ' back as ExecuteSqlException.
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _alterar
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Altera um registro de RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO) Implements IRecebimentoPeloECFDAL._alterar
        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As DbCommand

        '-- Instrução SQL para atualização
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        ' Same mapping as _incluir, on the command from _consultarComandoAtualizar. Parameters are
        ' looked up by name, so the order of these blocks does not matter. Zero integers and
        ' default dates become NULL in the updated row.
        With RecebimentoPeloECFBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoDocumentoECF <> 0 Then
                cmd.Parameters.Item("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
            Else
                cmd.Parameters.Item("@Cd_TipoDocumentoECF").Value = Convert.DBNull
            End If
            If .CdTipoRecebimentoECF <> 0 Then
                cmd.Parameters.Item("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                cmd.Parameters.Item("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            If .DtEmissao <> Nothing Then
                cmd.Parameters.Item("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters.Item("@Dt_Emissao").Value = Convert.DBNull
            End If
            If .DtMovimento <> Nothing Then
                cmd.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters.Item("@Dt_Movimento").Value = Convert.DBNull
            End If
            ' As in _incluir, the checksum is written even when it is 0. Only a DBNull value
            ' produces NULL.
            If IsDBNull(.NoChecksumPAF) = False Then
                cmd.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters.Item("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If .NoCOO <> 0 Then
                cmd.Parameters.Item("@No_COO").Value = .NoCOO
            Else
                cmd.Parameters.Item("@No_COO").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters.Item("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters.Item("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters.Item("@No_Recebimento").Value = Convert.DBNull
            End If
            ' The key fields are filled in too, because the update text uses the same named
            ' parameters, whether as new values or to locate the row. A zero key is sent as NULL
            ' here as well.
            If .NoRecebimentoPeloECF <> 0 Then
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = .NoRecebimentoPeloECF
            Else
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = Convert.DBNull
            End If
            ' A flag that converts to 0 (False) is written as NULL, the same rule as on insert.
            If CInt(.IcSincronizado) <> 0 Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If IsDBNull(.VlRecebimento) = False Then
                cmd.Parameters.Item("@Vl_Recebimento").Value = .VlRecebimento
            Else
                cmd.Parameters.Item("@Vl_Recebimento").Value = Convert.DBNull
            End If
        End With

        '-- Executar instrução SQL
        Try
            ' The row count is discarded, so an update that matches no row returns without error.
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _excluir
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Exclui um registro de RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) Implements IRecebimentoPeloECFDAL._excluir
        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As DbCommand

        '-- Instrução SQL
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)
        ' Unlike insert and update, the key values are assigned directly with no zero or default
        ' checks. A 0 key or a default date is sent as that value, not as NULL, so the delete only
        ' matches rows holding exactly those values.
        cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Item("@Dt_Emissao").Value = DtEmissao
        cmd.Parameters.Item("@No_COO").Value = NoCOO
        cmd.Parameters.Item("@No_Impressora").Value = NoImpressora
        cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = NoRecebimentoPeloECF

        '-- Executar instrução SQL
        Try
            ' Deleting a row that does not exist affects zero rows and raises no error.
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _existe
    '''------------------------------------------------------------------------------------
    ''' <summary>
    ''' Verifica se existe RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    ''' <returns>Verdadeiro ou Falso</returns>
    '''-----------------------------------------------------------------------------------
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As Boolean Implements IRecebimentoPeloECFDAL._existe
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        '-- Crindo objeto de comando com a instrução SQL
        Dim existe As String
        ' Same optional-filter rule as _consultar: only nonzero keys and a non-default date become
        ' parameters of the text from _existeSQLSelect.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' --
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissao").Value = DtEmissao
            End With
        End If
        ' --
        If NoCOO <> 0 Then
            With cmd
                .Parameters.Add("@NoCOO", SqlDbType.Int)
                .Parameters.Item("@NoCOO").Value = NoCOO
            End With
        End If
        ' --
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' --
        If NoRecebimentoPeloECF <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimentoPeloECF", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoPeloECF").Value = NoRecebimentoPeloECF
            End With
        End If
        '-- Executar instrução SQL
        Try
            ' The first column of the first row is converted to String. When no row comes back,
            ' ExecuteScalar returns Nothing and CType gives Nothing.
            existe = CType(cmd.ExecuteScalar(), String)
            ' In Visual Basic, a Nothing string compares equal to String.Empty, so "no row" and
            ' "empty text" both give False. Any non-empty text gives True.
            If existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _consultarIdentificador
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Consulta último idenficador de RecebimentoPeloECF
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoPeloECFDAL._consultarIdentificador
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._consultarSQLSelectIdentificador()

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        '-- Executar instrução SQL
        Dim Identificador As Integer
        Try
            ' CInt converts the scalar result of _consultarSQLSelectIdentificador. The value is
            ' returned as read, with nothing added to it, so any "next identifier" arithmetic is
            ' left to the caller.
            Identificador = CInt(cmd.ExecuteScalar())
            Return Identificador
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _obterNoCheckSum
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Consulta o valor da coluna de NoChecksumPAF de um recebimento pelo ecf.
    ''' </summary>
    ''' <param name="BDados">Classe de conexão e transação do banco de dados</param>
    '''-----------------------------------------------------------------------------------
    Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As Integer Implements IRecebimentoPeloECFDAL._obterNoCheckSum
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))

        '-- Crindo objeto de comando com a instrução SQL
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '--
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissao").Value = DtEmissao
            End With
        End If
        '--
        If NoCOO <> 0 Then
            With cmd
                .Parameters.Add("@NoCOO", SqlDbType.Int)
                .Parameters.Item("@NoCOO").Value = NoCOO
            End With
        End If
        '--
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        '--
        If NoRecebimentoPeloECF <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimentoPeloECF", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoPeloECF").Value = NoRecebimentoPeloECF
            End With
        End If

        '-- Executar instrução SQL
        Try
            ' The scalar query runs once here only to test for DBNull. When the stored checksum is
            ' NULL, 0 is returned, so callers cannot tell a NULL checksum from a stored 0.
            If IsDBNull(cmd.ExecuteScalar) Then ' necessita verificar essa situação( CODIGO QUANDO É INDEFINIDO). pode ser que o recebimento não tem efito e dá outros.
                'certamente o registro vem de meio de pagamentoo que é diferente, por isso, é metodo é utilizado pela recebimento da ecf e dá o vlue de NULL
                Return 0
            End If
            ' The scalar query runs a second time to read the value. Both runs must return the
            ' same row, which holds inside one transaction or when nothing writes in between.
            Return CType(cmd.ExecuteScalar, Integer)

        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Recomputes or writes the PAF checksum of one row, with the keys taken from the business
    ''' object. A zero key or a default date becomes NULL, the same mapping as _incluir, and the
    ''' other fields of the object are not used.
    ''' </summary>
    Private Overloads Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO) Implements IRecebimentoPeloECFDAL._atualizarCheckSumDeRegistroPAF
        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As DbCommand

        '-- Instrução SQL para atualização
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RecebimentoPeloECFBO
            ' The parameters here use the underscore names prebuilt by
            ' _obterComandoCheckSumDeRegistroPAF, not the @CdPessoaUsuaria style of the select
            ' methods.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtEmissao <> Nothing Then
                cmd.Parameters.Item("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters.Item("@Dt_Emissao").Value = Convert.DBNull
            End If

            If .NoCOO <> 0 Then
                cmd.Parameters.Item("@No_COO").Value = .NoCOO
            Else
                cmd.Parameters.Item("@No_COO").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters.Item("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimentoPeloECF <> 0 Then
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = .NoRecebimentoPeloECF
            Else
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = Convert.DBNull
            End If
        End With

        '-- Executar instrução SQL
        Try
            ' The number of affected rows is not checked, so unknown keys end without error.
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update from _selectUpDateCheckSumDeTabelaPAFSQL. It takes no
    ''' parameters, and its scope is defined only by that SQL text.
    ''' </summary>
    Private Overloads Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoPeloECFDAL._atualizarCheckSumDeTabelaPAF
        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        '-- Executar instrução SQL
        Try
            ' Nothing is returned. The result can be checked afterwards with
            ' _validarCheckSumDeTabelaPAF.
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validates the checksum of the whole table with a parameterless scalar query. By the code
    ''' below, the query is expected to return a count or difference where 0 means the table is
    ''' valid.
    ''' </summary>
    Private Overloads Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoPeloECFDAL._validarCheckSumDeTabelaPAF
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
        'VALIDADO: true, INVALIDADO: false
        Dim icValidacao As Boolean = False
        '-- Executar instrução SQL
        Try
            ' The Object result is compared with 0 through late binding. Only a result equal to 0
            ' sets the flag to True; any other value returns the initial False.
            If cmd.ExecuteScalar() = 0 Then
                icValidacao = True
            End If
            Return icValidacao
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one row's checksum. Unlike the update counterpart, a parameter is added only for
    ''' each nonzero key and non-default date, so the text from
    ''' _selectValidarCheckSumDeRegistroPAFSQL must work with any subset of these underscore-named
    ''' parameters.
    ''' </summary>
    Private Overloads Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO) As Boolean Implements IRecebimentoPeloECFDAL._validarCheckSumDeRegistroPAF
        ' -- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        '-- Crindo objeto de comando de SQL Server
        Dim cmd As New SqlCommand(comandoSQL, CType(BDados.Conexao, SqlConnection))
        'VALIDADO: true, INVALIDADO: false
        Dim icValidacao As Boolean

        '--
        With RecebimentoPeloECFBO
            ' These parameter names use the underscore form (@Cd_PessoaUsuaria), unlike the other
            ' select methods, and must match the placeholders in this method's SQL text.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

            '--
            If .DtEmissao <> Nothing Then
                cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime)
                cmd.Parameters.Item("@Dt_Emissao").Value = .DtEmissao
            End If


            '--
            If .NoCOO <> 0 Then
                ' NoCOO, NoImpressora and NoRecebimentoPeloECF are sent as BigInt here, while
                ' every other command in this class uses Int. The values are widened, so the
                ' result of the comparison does not change.
                cmd.Parameters.Add("@No_COO", SqlDbType.BigInt)
                cmd.Parameters.Item("@No_COO").Value = .NoCOO
            End If

            '--
            If .NoImpressora <> 0 Then
                cmd.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                cmd.Parameters.Item("@No_Impressora").Value = .NoImpressora
            End If

            '--
            If .NoRecebimentoPeloECF <> 0 Then
                cmd.Parameters.Add("@No_RecebimentoPeloECF", SqlDbType.BigInt)
                cmd.Parameters.Item("@No_RecebimentoPeloECF").Value = .NoRecebimentoPeloECF
            End If

        End With
        '-- Executar instrução SQL
        Try
            ' 0 from the scalar result means the row is valid (True). Any other result leaves
            ' icValidacao at its default of False, which is what gets returned.
            If cmd.ExecuteScalar() = 0 Then
                icValidacao = True
            End If
            Return icValidacao
        Catch exp As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Métodos utilizados em RecebimentoPeloECF"

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _consultarComandoIncluir
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Retorna comando com a instrução SQL para incluir o registro na entidade RecebimentoPeloECF
    ''' </summary>
    ''' <values>DbCommand com a instrução SQL para incluir o registro na entidade RecebimentoPeloECF</values>
    '''-----------------------------------------------------------------------------------
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._consultarSQLInsert()

        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As New SqlCommand(comandoSQL, CType(conexao, SqlConnection))

        '-- Parâmetros do comando com a instrução SQL
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Add(name, type, size, sourceColumn) only declares the parameters; the values are set
        ' later by _incluir. The last argument is the DataAdapter source column, and the calls in
        ' this class fill values by hand, not through an adapter. The size does not limit
        ' fixed-size types such as Int.
        cmd.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")
        cmd.Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
        ' The size 10 has no effect on DateTime parameters. The value set later by _incluir is
        ' either a date or DBNull.
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        ' The checksum parameter is an Int, so a checksum value must fit in 32 bits.
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        cmd.Parameters.Add("@No_RecebimentoPeloECF", SqlDbType.Int, 10, "No_RecebimentoPeloECF")
        ' Bit parameter: True is stored as 1. The NULL case comes from the zero check in _incluir.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 5, "Ic_Sincronizado")
        ' Declared as Decimal without Precision or Scale, so SqlClient infers them from the value
        ' assigned in _incluir.
        cmd.Parameters.Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")
        '--
        Return cmd
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _consultarComandoAtualizar
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Retorna comando com a instrução SQL para atualizar o registro na entidade RecebimentoPeloECF
    ''' </summary>
    ''' <values>DbCommand com a instrução SQL para atualizar o registro na entidade RecebimentoPeloECF</values>
    '''-----------------------------------------------------------------------------------
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._consultarSQLUpdate()

        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As New SqlCommand(comandoSQL, CType(conexao, SqlConnection))

        '-- Parâmetros do comando com a instrução SQL
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The same twelve parameters as _consultarComandoIncluir. _alterar sets every one of them
        ' by name, so a parameter added here without a value assigned in _alterar would be sent
        ' with no value.
        cmd.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")
        cmd.Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        '-- Solução: Manutenção de dados 19 de Novembro do 2010.
        cmd.Parameters.Add("@No_RecebimentoPeloECF", SqlDbType.Int, 10, "No_RecebimentoPeloECF")
        ' Bit parameter for the synchronized flag; _alterar sends NULL when the flag converts to
        ' 0.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 5, "Ic_Sincronizado")
        cmd.Parameters.Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")

        '--
        Return cmd
    End Function

    '''------------------------------------------------------------------------------------
    ''' MÉTODO: _consultarComandoExcluir
    '''------------------------------------------------------------------------------------
    ''' <summary>
    '''     Retorna comando com a instrução SQL para excluir o registro na entidade RecebimentoPeloECF
    ''' </summary>
    ''' <values>DbCommand com a instrução SQL para excluir o registro na entidade RecebimentoPeloECF</values>
    '''-----------------------------------------------------------------------------------
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As DbCommand
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._consultarSQLDelete()

        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As New SqlCommand(comandoSQL, CType(conexao, SqlConnection))

        '-- Parâmetros do comando com a instrução SQL
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Only the five key parameters are declared. _excluir assigns each of them directly before
        ' running the command.
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_RecebimentoPeloECF", SqlDbType.Int, 10, "No_RecebimentoPeloECF")

        '--
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the command for the single-row checksum update. It declares the five key parameters
    ''' with Int types, which _atualizarCheckSumDeRegistroPAF fills with a value or DBNull.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As New SqlCommand(comandoSQL, CType(conexao, SqlConnection))

        '-- Parâmetros do comando com a instrução SQL
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' A DateTime parameter that holds the emission date, or DBNull when the business object
        ' has the default date.
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@No_COO", SqlDbType.Int, 10, "No_COO")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_RecebimentoPeloECF", SqlDbType.Int, 10, "No_RecebimentoPeloECF")
        '--
        Return cmd
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update text in a SqlCommand with no parameters, on the
    ''' connection passed in. It is used only by _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        '-- Definindo comando SQL a ser executado
        Dim comandoSQL As String = RecebimentoPeloECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        '-- Crindo objeto de comando com a instrução SQL
        Dim cmd As New SqlCommand(comandoSQL, CType(conexao, SqlConnection))

        '--
        Return cmd
    End Function

#End Region

End Class
