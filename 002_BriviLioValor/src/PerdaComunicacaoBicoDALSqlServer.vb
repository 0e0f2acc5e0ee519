' Reads and writes rows of the PerdaComunicacaoBico table in SQL Server behind the
' IPerdaComunicacaoBicoDAL interface. SQL text comes from PerdaComunicacaoBicoDALSQL, and the
' connection comes from the BancoDeDados passed to each call. Lookups bind only the non-zero key
' values (bico, loss code, user) as @CdBico-style parameters and hand back an open data reader or
' a scalar. Writes build a command with every @Cd_-style parameter declared, copy a
' PerdaComunicacaoBicoBO into it field by field (sending zero codes and unset dates as NULL), and
' run it with ExecuteNonQuery. The class keeps no state, so BDados.Conexao must already be open,
' and any reader handed back must be closed before the next command on that connection; each
' method that executes SQL turns a SqlException into an ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every interface member is Private and reached only through its Implements clause, so callers
''' must hold an IPerdaComunicacaoBicoDAL reference; the class has no fields, so one instance can
''' serve any BancoDeDados passed in.
''' </summary>
Public Class PerdaComunicacaoBicoDALSqlServer
    Implements IPerdaComunicacaoBicoDAL

    Sub New()
    End Sub

#Region "Métodos da Interface IPerdaComunicacaoBico"

#Region "Métodos para Consultas à Tabela ""PerdaComunicacaoBico"""

    ''' <summary>
    ''' Método Privado para consulta ao Banco de Dados
    ''' </summary>
    ''' <param name="CdPerdaComunicacaoBico">Inteiro</param>
    ''' <returns>Collection</returns>
    ''' <remarks>30/04/2008</remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = 0,
                                Optional ByVal CdPerdaComunicacaoBico As Integer = 0,
                                Optional ByVal CdPessoaUsuaria As Integer = 0 _
                               ) As System.Data.Common.DbDataReader _
            Implements IPerdaComunicacaoBicoDAL._consultar

        ' The SQL text is built from the same three arguments; because a zero argument adds no
        ' parameter below, the text produced for that case must not reference the matching
        ' placeholder, or execution fails with a SqlException.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarSQLSelect(CdBico,
                                                                     CdPerdaComunicacaoBico,
                                                                     CdPessoaUsuaria
                                                                    )
        ' The command is attached to BDados.Conexao but its Transaction is never set, so if a
        ' local transaction has been begun on that connection SqlClient refuses to execute it with
        ' an InvalidOperationException.
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        ' Zero is the no-filter value for each key, and only non-zero arguments get a parameter:
        ' CdBico = 3, CdPerdaComunicacaoBico = 0, CdPessoaUsuaria = 7 binds @CdBico = 3 and
        ' @CdPessoaUsuaria = 7 and nothing for the loss code. CdBico is a Byte sent as Int, so 1
        ' to 255 are widened without loss.
        If CdBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdPerdaComunicacaoBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdPerdaComunicacaoBico", SqlDbType.Int)
                .Parameters("@CdPerdaComunicacaoBico").Value = CdPerdaComunicacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With myCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The caller owns the open reader and must close it; SqlClient allows one open reader per
        ' connection unless multiple active result sets are enabled, so a reader left open makes
        ' the next command on BDados.Conexao fail.
        Try
            Return myCommand.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            ' SQL Server errors are rethrown as ExecuteSqlException with a message built by
            ' ParaString.MergeSqlEParametro from the command and the error, keeping the
            ' SqlException as the inner exception for callers that need its number or state.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            ' Any other exception, such as an InvalidOperationException from a closed connection,
            ' reaches the caller as the same exception object.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Obtém os dados do "PerdaComunicacaoBico" de acordo com o parâmetros passados.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPerdaComunicacaoBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IPerdaComunicacaoBicoDAL._obter

        ' Same binding rules as _consultar, but the text comes from _obterSQLSelect and the three
        ' keys are required arguments; a zero key still adds no parameter, so the text must not
        ' expect it in that case.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._obterSQLSelect(CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        If CdBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdPerdaComunicacaoBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdPerdaComunicacaoBico", SqlDbType.Int)
                .Parameters("@CdPerdaComunicacaoBico").Value = CdPerdaComunicacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With myCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The reader is returned open under the same ownership rule as _consultar: the caller
            ' closes it before reusing the connection.
            Return myCommand.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos para Inclusões, Alterações e Exclusões na Tabela ""PerdaComunicacaoBico"" "

    ''' <summary>
    ''' Inclui um registro na tabela "PerdaComunicacaoBico"
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <remarks>30/04/2008</remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO) _
            Implements IPerdaComunicacaoBicoDAL._incluir
        'Montando o Comando
        With BDados.Conexao
            ' _consultarComandoIncluir returns a command with all sixteen parameters declared and
            ' no values; each block below only sets a Value by name, so a name used here that is
            ' missing from that list makes the parameter collection throw
            ' IndexOutOfRangeException.
            Dim objCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
            With PerdaComunicacaoBicoBO
                ' For a numeric code, comparing with Nothing is the same as comparing with zero,
                ' so both tests agree: a code of 0 is sent as NULL and any other value, e.g. 12,
                ' is sent as 12.
                If .CdBico <> Nothing And .CdBico <> 0 Then
                    objCommand.Parameters("@Cd_Bico").Value = .CdBico
                Else
                    objCommand.Parameters("@Cd_Bico").Value = DBNull.Value
                End If
                If .CdPerdaComunicacaoBico <> Nothing And .CdPerdaComunicacaoBico <> 0 Then
                    objCommand.Parameters("@Cd_PerdaComunicacaoBico").Value = .CdPerdaComunicacaoBico
                Else
                    objCommand.Parameters("@Cd_PerdaComunicacaoBico").Value = DBNull.Value
                End If
                If .CdPessoaUsuaria <> Nothing And .CdPessoaUsuaria <> 0 Then
                    objCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    objCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                ' DateTime.Compare returns 0 when the date equals the default DateTime, which is
                ' what Nothing means here, so a date never assigned on the object is sent as NULL
                ' while any real date is sent unchanged.
                If DateTime.Compare(.DtInicioPerda, Nothing) <> Nothing And .DtInicioPerda <> Nothing Then
                    objCommand.Parameters("@Dt_InicioPerda").Value = .DtInicioPerda
                Else
                    objCommand.Parameters("@Dt_InicioPerda").Value = DBNull.Value
                End If
                ' The return date uses the same test, so an object whose return date was never set
                ' is saved with NULL for it.
                If DateTime.Compare(.DtRetornoComunicacao, Nothing) <> Nothing And .DtRetornoComunicacao <> Nothing Then
                    objCommand.Parameters("@Dt_RetornoComunicacao").Value = .DtRetornoComunicacao
                Else
                    objCommand.Parameters("@Dt_RetornoComunicacao").Value = DBNull.Value
                End If
                ' These fields become NULL only when the property itself holds DBNull.Value; a
                ' zero is sent as zero, unlike the code, date and printer fields whose zero or
                ' default value is turned into NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    objCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    objCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoAndamentoImpressao) Then
                    objCommand.Parameters("@No_AndamentoImpressao").Value = .NoAndamentoImpressao
                Else
                    objCommand.Parameters("@No_AndamentoImpressao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoAndamentoRegistro) Then
                    objCommand.Parameters("@No_AndamentoRegistro").Value = .NoAndamentoRegistro
                Else
                    objCommand.Parameters("@No_AndamentoRegistro").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelAlertaComunicacao) Then
                    objCommand.Parameters("@No_CooRelAlertaComunicacao").Value = .NoCooRelAlertaComunicacao
                Else
                    objCommand.Parameters("@No_CooRelAlertaComunicacao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelPerdaComunicacao) Then
                    objCommand.Parameters("@No_CooRelPerdaComunicacao").Value = .NoCooRelPerdaComunicacao
                Else
                    objCommand.Parameters("@No_CooRelPerdaComunicacao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelRetornoComunicacao) Then
                    objCommand.Parameters("@No_CooRelRetornoComunicacao").Value = .NoCooRelRetornoComunicacao
                Else
                    objCommand.Parameters("@No_CooRelRetornoComunicacao").Value = DBNull.Value
                End If
                ' The two Encerrante values follow the same DBNull-only rule, so a value of 0.0 is
                ' stored as 0, not NULL; they are declared as Float, a double-precision type.
                If Not IsDBNull(.NoEncerrantePerda) Then
                    objCommand.Parameters("@No_EncerrantePerda").Value = .NoEncerrantePerda
                Else
                    objCommand.Parameters("@No_EncerrantePerda").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoEncerranteRetono) Then
                    objCommand.Parameters("@No_EncerranteRetono").Value = .NoEncerranteRetono
                Else
                    objCommand.Parameters("@No_EncerranteRetono").Value = DBNull.Value
                End If
                ' Printer numbers use the code rule again: 0 means absent and is sent as NULL.
                If .NoImpressoraRelAlertaComunicacao <> Nothing And .NoImpressoraRelAlertaComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelAlertaComunicacao").Value = .NoImpressoraRelAlertaComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelAlertaComunicacao").Value = DBNull.Value
                End If
                If .NoImpressoraRelPerdaComunicacao <> Nothing And .NoImpressoraRelPerdaComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelPerdaComunicacao").Value = .NoImpressoraRelPerdaComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelPerdaComunicacao").Value = DBNull.Value
                End If
                If .NoImpressoraRelRetornoComunicacao <> Nothing And .NoImpressoraRelRetornoComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelRetornoComunicacao").Value = .NoImpressoraRelRetornoComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelRetornoComunicacao").Value = DBNull.Value
                End If
            End With
            Try
                ' The affected-row count from ExecuteNonQuery is discarded, so an INSERT that adds
                ' no row is not reported by this method.
                objCommand.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Atualiza um registro na tabela "PerdaComunicacaoBico"
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <remarks>30/04/2008</remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO) Implements IPerdaComunicacaoBicoDAL._alterar
        'Montando o Comando
        With BDados.Conexao
            ' Same field-by-field mapping as _incluir but on the UPDATE text; the three code
            ' fields keep the zero-to-NULL rule, so an object with a zero code sends NULL for that
            ' code.
            Dim objCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
            With PerdaComunicacaoBicoBO
                If .CdBico <> Nothing And .CdBico <> 0 Then
                    objCommand.Parameters("@Cd_Bico").Value = .CdBico
                Else
                    objCommand.Parameters("@Cd_Bico").Value = DBNull.Value
                End If
                If .CdPerdaComunicacaoBico <> Nothing And .CdPerdaComunicacaoBico <> 0 Then
                    objCommand.Parameters("@Cd_PerdaComunicacaoBico").Value = .CdPerdaComunicacaoBico
                Else
                    objCommand.Parameters("@Cd_PerdaComunicacaoBico").Value = DBNull.Value
                End If
                If .CdPessoaUsuaria <> Nothing And .CdPessoaUsuaria <> 0 Then
                    objCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    objCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                ' As in _incluir, a default DateTime is sent as NULL, so clearing a date on the
                ' object and saving sends NULL for it.
                If DateTime.Compare(.DtInicioPerda, Nothing) <> Nothing And .DtInicioPerda <> Nothing Then
                    objCommand.Parameters("@Dt_InicioPerda").Value = .DtInicioPerda
                Else
                    objCommand.Parameters("@Dt_InicioPerda").Value = DBNull.Value
                End If
                If DateTime.Compare(.DtRetornoComunicacao, Nothing) <> Nothing And .DtRetornoComunicacao <> Nothing Then
                    objCommand.Parameters("@Dt_RetornoComunicacao").Value = .DtRetornoComunicacao
                Else
                    objCommand.Parameters("@Dt_RetornoComunicacao").Value = DBNull.Value
                End If
                ' The same DBNull-only rule as in _incluir applies to these fields, so a zero here
                ' is sent as zero.
                If Not IsDBNull(.IcSincronizado) Then
                    objCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    objCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoAndamentoImpressao) Then
                    objCommand.Parameters("@No_AndamentoImpressao").Value = .NoAndamentoImpressao
                Else
                    objCommand.Parameters("@No_AndamentoImpressao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoAndamentoRegistro) Then
                    objCommand.Parameters("@No_AndamentoRegistro").Value = .NoAndamentoRegistro
                Else
                    objCommand.Parameters("@No_AndamentoRegistro").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelAlertaComunicacao) Then
                    objCommand.Parameters("@No_CooRelAlertaComunicacao").Value = .NoCooRelAlertaComunicacao
                Else
                    objCommand.Parameters("@No_CooRelAlertaComunicacao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelPerdaComunicacao) Then
                    objCommand.Parameters("@No_CooRelPerdaComunicacao").Value = .NoCooRelPerdaComunicacao
                Else
                    objCommand.Parameters("@No_CooRelPerdaComunicacao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCooRelRetornoComunicacao) Then
                    objCommand.Parameters("@No_CooRelRetornoComunicacao").Value = .NoCooRelRetornoComunicacao
                Else
                    objCommand.Parameters("@No_CooRelRetornoComunicacao").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoEncerrantePerda) Then
                    objCommand.Parameters("@No_EncerrantePerda").Value = .NoEncerrantePerda
                Else
                    objCommand.Parameters("@No_EncerrantePerda").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoEncerranteRetono) Then
                    objCommand.Parameters("@No_EncerranteRetono").Value = .NoEncerranteRetono
                Else
                    objCommand.Parameters("@No_EncerranteRetono").Value = DBNull.Value
                End If
                If .NoImpressoraRelAlertaComunicacao <> Nothing And .NoImpressoraRelAlertaComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelAlertaComunicacao").Value = .NoImpressoraRelAlertaComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelAlertaComunicacao").Value = DBNull.Value
                End If
                If .NoImpressoraRelPerdaComunicacao <> Nothing And .NoImpressoraRelPerdaComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelPerdaComunicacao").Value = .NoImpressoraRelPerdaComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelPerdaComunicacao").Value = DBNull.Value
                End If
                If .NoImpressoraRelRetornoComunicacao <> Nothing And .NoImpressoraRelRetornoComunicacao <> 0 Then
                    objCommand.Parameters("@No_ImpressoraRelRetornoComunicacao").Value = .NoImpressoraRelRetornoComunicacao
                Else
                    objCommand.Parameters("@No_ImpressoraRelRetornoComunicacao").Value = DBNull.Value
                End If
            End With
            Try
                ' Rows affected are ignored, so an UPDATE whose criteria match no row completes
                ' without error.
                objCommand.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Método que exclui um registro da Tabela ""PerdaComunicacaoBico""
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <param name="CdPerdaComunicacaoBico">Inteiro</param>
    ''' <remarks>30/04/2008</remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) _
    Implements IPerdaComunicacaoBicoDAL._excluir
        'Montando o Comando
        With BDados.Conexao
            ' Builds the DELETE command with only its three key parameters declared and no values
            ' set.
            Dim objCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(
                                                                BDados.Conexao, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria
                                                               )
            ' Unlike the insert and update, the keys are bound exactly as given with no
            ' zero-to-NULL step: CdBico = 0 is sent as 0, not NULL.
            objCommand.Parameters("@Cd_Bico").Value = CdBico
            objCommand.Parameters("@Cd_PerdaComunicacaoBico").Value = CdPerdaComunicacaoBico
            objCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Try
                ' Rows affected are not checked, so deleting a key that does not exist raises no
                ' error here.
                objCommand.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

#End Region

#Region "Métodos para Verificações através de dados e Métodos para retornar identificadores na tabela ""PerdaComunicacaoBico"" "

    ''' <summary>
    ''' Verifica se o Registro tem Algum Registro repetido na tabela "PerdaComunicacaoBico", ou seja
    '''     verifica se já existe um Registro como o que está sendo criado.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <param name="CdPerdaComunicacaoBico">Inteiro</param>
    ''' <returns>Ok = False, Algum Registro repetido = True</returns>
    ''' <remarks>30/04/2008</remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) _
    As Boolean Implements IPerdaComunicacaoBicoDAL._existe

        ' Binds only the non-zero keys, as in _consultar, so the text from _existeSQLSelect must
        ' use exactly that set of placeholders.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._existeSQLSelect(CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        Dim myValor As String
        If CdBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdPerdaComunicacaoBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdPerdaComunicacaoBico", SqlDbType.Int)
                .Parameters("@CdPerdaComunicacaoBico").Value = CdPerdaComunicacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With myCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar gives the first column of the first row, converted to String. With no
            ' row it gives Nothing, which VB string comparison treats as equal to String.Empty, so
            ' the method returns False; a row whose first column converts to a non-empty string
            ' returns True.
            myValor = myCommand.ExecuteScalar
            If myValor <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Consulta o identificador disponível para a tabela ""PerdaComunicacaoBico""
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <returns>Inteiro com o número disponível</returns>
    ''' <remarks>- 01/01/2001</remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
    Implements IPerdaComunicacaoBicoDAL._consultarIdentificador
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarSQLSelectIdentificador()
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        Try
            ' The scalar is converted implicitly to Integer: Nothing (no row) becomes 0, while a
            ' DBNull result cannot be converted and comes out as InvalidCastException through the
            ' general catch.
            Return myCommand.ExecuteScalar
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Obtém o número de CheckSum do registro passado por parâmetro.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPerdaComunicacaoBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IPerdaComunicacaoBicoDAL._obterNoCheckSum

        ' The keys are bound with the same non-zero rule as the lookups, so the checksum text must
        ' match the placeholders actually added.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._obterNoCheckSumSQLSelect(CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        If CdBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdPerdaComunicacaoBico <> 0 Then
            With myCommand
                .Parameters.Add("@CdPerdaComunicacaoBico", SqlDbType.Int)
                .Parameters("@CdPerdaComunicacaoBico").Value = CdPerdaComunicacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With myCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The query runs twice: the first ExecuteScalar only tests for DBNull and yields 0,
            ' and the second supplies the value, so each call costs two round trips. A missing row
            ' gives Nothing, which is not DBNull, so the second run also gives Nothing and the
            ' Integer return converts it to 0.
            If IsDBNull(myCommand.ExecuteScalar) Then
                Return 0
            Else
                Return myCommand.ExecuteScalar
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consulta a instrução SQL de INSERT a realizar
    ''' </summary>
    ''' <returns>DbCommand com o comando SQL</returns>
    ''' <remarks>30/04/2008</remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        ' Declares all sixteen parameters without values for _incluir to fill. In each Add, the
        ' size has no effect on the fixed-length Int, Bit, Float and DateTime types, and the last
        ' argument sets SourceColumn, which matters only when a data adapter uses the command.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarSQLInsert
        Dim myCommand As New SqlCommand(stringSQL, conexao)
        With myCommand
            .Parameters.Add("@Cd_Bico", System.Data.SqlDbType.Int, 10,
                        "Cd_Bico"
                       )
            .Parameters.Add("@Cd_PerdaComunicacaoBico", System.Data.SqlDbType.Int, 10,
                        "Cd_PerdaComunicacaoBico"
                       )
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10,
                        "Cd_PessoaUsuaria"
                       )
            .Parameters.Add("@Dt_InicioPerda", System.Data.SqlDbType.DateTime, 10,
                        "Dt_InicioPerda"
                       )
            .Parameters.Add("@Dt_RetornoComunicacao", System.Data.SqlDbType.DateTime, 10,
                        "Dt_RetornoComunicacao"
                       )
            ' Ic_Sincronizado is declared as Bit, so the value set by _incluir must convert to a
            ' Boolean; the size 6 is ignored for this type.
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6,
                        "Ic_Sincronizado"
                       )
            .Parameters.Add("@No_AndamentoImpressao", System.Data.SqlDbType.Int, 10,
                        "No_AndamentoImpressao"
                       )
            .Parameters.Add("@No_AndamentoRegistro", System.Data.SqlDbType.Int, 10,
                        "No_AndamentoRegistro"
                       )
            .Parameters.Add("@No_CooRelAlertaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelAlertaComunicacao"
                       )
            .Parameters.Add("@No_CooRelPerdaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelPerdaComunicacao"
                       )
            .Parameters.Add("@No_CooRelRetornoComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelRetornoComunicacao"
                       )
            .Parameters.Add("@No_EncerrantePerda", System.Data.SqlDbType.Float, 15,
                        "No_EncerrantePerda"
                       )
            .Parameters.Add("@No_EncerranteRetono", System.Data.SqlDbType.Float, 15,
                        "No_EncerranteRetono"
                       )
            .Parameters.Add("@No_ImpressoraRelAlertaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelAlertaComunicacao"
                       )
            .Parameters.Add("@No_ImpressoraRelPerdaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelPerdaComunicacao"
                       )
            .Parameters.Add("@No_ImpressoraRelRetornoComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelRetornoComunicacao"
                       )
        End With
        Return myCommand
    End Function

    ''' <summary>
    ''' Consulta a instrução SQL de UPDATE a realizar
    ''' </summary>
    ''' <returns>DbCommand com o comando SQL</returns>
    ''' <remarks>30/04/2008</remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        ' Declares the same sixteen parameters as the INSERT builder for _alterar to fill; a
        ' column added to one builder must also be added to the other and to both fill methods, or
        ' the name lookups there throw.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarSQLUpdate
        Dim myCommand As New SqlCommand(stringSQL, conexao)
        With myCommand
            .Parameters.Add("@Cd_Bico", System.Data.SqlDbType.Int, 10,
                        "Cd_Bico"
                       )
            .Parameters.Add("@Cd_PerdaComunicacaoBico", System.Data.SqlDbType.Int, 10,
                        "Cd_PerdaComunicacaoBico"
                       )
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10,
                        "Cd_PessoaUsuaria"
                       )
            .Parameters.Add("@Dt_InicioPerda", System.Data.SqlDbType.DateTime, 10,
                        "Dt_InicioPerda"
                       )
            .Parameters.Add("@Dt_RetornoComunicacao", System.Data.SqlDbType.DateTime, 10,
                        "Dt_RetornoComunicacao"
                       )
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6,
                        "Ic_Sincronizado"
                       )
            .Parameters.Add("@No_AndamentoImpressao", System.Data.SqlDbType.Int, 10,
                        "No_AndamentoImpressao"
                       )
            .Parameters.Add("@No_AndamentoRegistro", System.Data.SqlDbType.Int, 10,
                        "No_AndamentoRegistro"
                       )
            .Parameters.Add("@No_CooRelAlertaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelAlertaComunicacao"
                       )
            .Parameters.Add("@No_CooRelPerdaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelPerdaComunicacao"
                       )
            .Parameters.Add("@No_CooRelRetornoComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_CooRelRetornoComunicacao"
                       )
            .Parameters.Add("@No_EncerrantePerda", System.Data.SqlDbType.Float, 15,
                        "No_EncerrantePerda"
                       )
            .Parameters.Add("@No_EncerranteRetono", System.Data.SqlDbType.Float, 15,
                        "No_EncerranteRetono"
                       )
            .Parameters.Add("@No_ImpressoraRelAlertaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelAlertaComunicacao"
                       )
            .Parameters.Add("@No_ImpressoraRelPerdaComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelPerdaComunicacao"
                       )
            .Parameters.Add("@No_ImpressoraRelRetornoComunicacao", System.Data.SqlDbType.Int, 10,
                        "No_ImpressoraRelRetornoComunicacao"
                       )
        End With
        Return myCommand
    End Function

    ''' <summary>
    ''' Consulta a instrução SQL de DELETE a realizar
    ''' </summary>
    ''' <returns>DbCommand com o comando SQL</returns>
    ''' <remarks>30/04/2008</remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdBico As Byte, ByRef CdPerdaComunicacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        ' Only the three key parameters exist on the DELETE command, and _excluir assigns their
        ' values after this returns.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarSQLDelete()
        Dim myCommand As New SqlCommand(stringSQL, conexao)
        With myCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10,
                           "Cd_Bico"
                          )
            .Parameters.Add("@Cd_PerdaComunicacaoBico", SqlDbType.Int, 10,
                           "Cd_PerdaComunicacaoBico"
                          )
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10,
                           "Cd_PessoaUsuaria"
                          )
        End With
        Return myCommand
    End Function

#Region "Métodos da PAF"

    ''' <summary>
    ''' Método responsável por retornar as linhas que serão 
    ''' processadas para geração dos arquivos do PAF.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns>DataReader com as linhas a processar.</returns>
    ''' <remarks>04/01/2008</remarks>
    Private Function _consultarIncluirPerdaDeComunicacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IPerdaComunicacaoBicoDAL._consultarIncluirPerdaDeComunicacao
        ' Unlike the keyed lookups, @Cd_PessoaUsuaria uses the underscore name and is always
        ' bound, even when it is 0, so the text from _consultarIncluirPerdaDeComunicacaoSQL always
        ' receives a user code.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarIncluirPerdaDeComunicacaoSQL
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        Dim myRet As SqlDataReader
        With myCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            ' myRet is assigned only on success, because both catch blocks rethrow; the reader is
            ' returned open and the caller must close it before reusing the connection.
            myRet = myCommand.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return myRet
    End Function

    ''' <summary>
    ''' Método responsável por retornar as linhas que serão 
    ''' processadas para geração dos arquivos do PAF.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns>DataReader com as linhas a processar.</returns>
    ''' <remarks>04/01/2008</remarks>
    Private Function _consultarFecharPerdaDeComunicacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IPerdaComunicacaoBicoDAL._consultarFecharPerdaDeComunicacao
        ' Same shape as _consultarIncluirPerdaDeComunicacao, with the user code always bound but
        ' with the text of the closing query.
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._consultarFecharPerdaDeComunicacaoSQL
        Dim myCommand As New SqlCommand(stringSQL, BDados.Conexao)
        Dim myRet As SqlDataReader
        With myCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            myRet = myCommand.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returned open like the other readers; closing it is the caller's job.
        Return myRet
    End Function

    ''' <summary>
    ''' Atualiza o CheckSum de um Registro para o 
    ''' PAF.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <param name="PerdaComunicacaoBico"></param>
    ''' <remarks>10/01/2009</remarks>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBico As PerdaComunicacaoBicoBO) Implements IPerdaComunicacaoBicoDAL._atualizarCheckSumDeRegistroPAF
    End Sub

    ''' <summary>
    ''' Consulta o comando
    ''' </summary>
    ''' <param name="conexao"></param>
    ''' <returns>DbCommand</returns>
    ''' <remarks>10/01/2009</remarks>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim stringSQL As String = AdministradoraCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim myCommand As New SqlClient.SqlCommand(stringSQL, conexao)
        'Adicionando Parâmetros
        With myCommand
            .Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10,
                            "Cd_AdministradoraCartao"
                           )
        End With
        ' The command is returned without being executed, and the @Cd_AdministradoraCartao value
        ' is left for the caller to set.
        Return myCommand
    End Function

    ''' <summary>
    ''' Atualiza o CheckSum de um Registro para o 
    ''' PAF.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <remarks>10/01/2009</remarks>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPerdaComunicacaoBicoDAL._atualizarCheckSumDeTabelaPAF
    End Sub

    ''' <summary>
    ''' Consulta o comando
    ''' </summary>
    ''' <param name="conexao"></param>
    ''' <returns>DbCommand</returns>
    ''' <remarks>10/01/2009</remarks>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim stringSQL As String = AdministradoraCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim myCommand As New SqlClient.SqlCommand(stringSQL, conexao)
        ' The command carries no parameters and is returned unexecuted, so its text must need
        ' none.
        Return myCommand
    End Function

    ''' <summary>
    ''' Valida o CheckSum de uma Tabela para o 
    ''' PAF.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>    
    ''' <returns>True se o CheckSum da Tabela estiver válido, False 
    ''' se o CheckSum da Tabela estiver Divergente. </returns>
    ''' <remarks>10/01/2009</remarks>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPerdaComunicacaoBicoDAL._validarCheckSumDeTabelaPAF
        'Criando objetos que serão usados na rotina
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim myCommand As New SqlClient.SqlCommand(stringSQL, BDados.Conexao)
        ' Starts as False; only a scalar equal to 0 changes it to True.
        Dim myResultado As Boolean = False
        Try
            ' The scalar is compared with 0 through late binding: exactly 0 makes the table valid,
            ' and any other count, e.g. 2, keeps the result False.
            If myCommand.ExecuteScalar = 0 Then
                myResultado = True
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return myResultado
    End Function

    ''' <summary>
    ''' Valida o CheckSum de um Registro para o 
    ''' PAF.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados</param>
    ''' <remarks>10/01/2009</remarks>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBico As PerdaComunicacaoBicoBO) As Boolean Implements IPerdaComunicacaoBicoDAL._validarCheckSumDeRegistroPAF
        'Criando objetos que serão usados na rotina
        Dim stringSQL As String = PerdaComunicacaoBicoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim myCommand As New SqlClient.SqlCommand(stringSQL, BDados.Conexao)
        Try
            ' No parameters are added, so the text must need none. A scalar of 0 returns True; for
            ' any other value control leaves the Try and reaches End Function, so the Boolean
            ' default, False, is returned.
            If myCommand.ExecuteScalar = 0 Then
                Return True
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region

#End Region

End Class
