' Provides the SQL Server data access for CorrecaoCte records: querying, fetching, inserting,
' updating, deleting, existence checks and a few scalar lookups. Every method gets its SQL text
' from CorrecaoCteDALSQL, builds a SqlCommand on the connection held by BancoDeDados, binds
' parameters, and runs it. The insert, update and delete paths use private factory methods at the
' bottom of the class that declare the parameter set; the caller then fills in the values. Every
' SqlException is wrapped in ExecuteSqlException, whose message is built by
' Conversor.ParaString.MergeSqlEParametro from the command and the error, and the original
' exception is kept as the inner one. The connection in BDados.Conexao must already be open,
' because SqlClient's Execute methods require an open connection.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Implements ICorrecaoCteDAL through private members bound with Implements, so callers reach most
''' methods only through the interface; _obterUltimaCartaCorrecao is the one public member.
''' </summary>
Public Class CorrecaoCteDALSqlServer
    Implements ICorrecaoCteDAL

#Region "Métodos dos registros"

    ''' <summary>
    ''' Método para consultar um ou mais registros no banco de dados. Serve 
    ''' para apoio o método pública consultar.  Sempre que encontrar pelo menos 
    ''' um registro no banco de dados, este será retornado.
    ''' </summary>
    Private Function ICorrecaoCteDAL_Consultar(ByRef BDados As BancoDeDados,
                                               Optional ByVal CdCorrecaoCte As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal DtEnvioInicial As Date = Nothing,
                                               Optional ByVal DtEnvioFinal As Date = Nothing,
                                               Optional ByVal NoCTe As Integer = 0) As Data.Common.DbDataReader _
    Implements ICorrecaoCteDAL._consultar

        ' The same filter arguments go to the SQL builder, so the placeholders it writes must
        ' agree with the conditions below that decide which parameters get bound.
        Dim SQL As String = CorrecaoCteDALSQL._consultarSQLSelect(CdCorrecaoCte, CdPessoaUsuaria, DtEnvioInicial, DtEnvioFinal, NoCTe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' Comparing an Integer with Nothing compares it with 0, so 0 means "no filter". For
        ' example, CdCorrecaoCte = 0 and CdPessoaUsuaria = 7 binds only @CdPessoaUsuaria.
        If CdCorrecaoCte <> Nothing Then
            With Comando
                .Parameters.Add("@CdCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCorrecaoCte").Value = CdCorrecaoCte
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A Date equal to Nothing is Date.MinValue, and the range is bound only when both ends are
        ' set. If only DtEnvioInicial is given, neither date parameter is added and the date
        ' filter is dropped.
        If DtEnvioInicial <> Nothing _
        And DtEnvioFinal <> Nothing Then
            With Comando
                .Parameters.Add("@DtEnvioInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEnvioFinal", SqlDbType.DateTime)
                .Parameters("@DtEnvioInicial").Value = DtEnvioInicial
                .Parameters("@DtEnvioFinal").Value = DtEnvioFinal
            End With
        End If

        ' NoCTe uses an explicit 0 test, but the effect is the same as the Nothing tests above: 0
        ' leaves @NoCTe unbound.
        If NoCTe <> 0 Then
            With Comando
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        Try
            ' The reader is returned open and the caller owns it; it must be closed before this
            ' connection runs another command, unless the connection allows multiple active result
            ' sets.
            Return Comando.ExecuteReader()
        Catch e As SqlException
            ' Only SqlException is wrapped. Any other exception is rethrown as it is.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método para obter um registro no banco de dados. 
    ''' Serve de apoio para o método público obter
    ''' </summary>
    Private Function ICorrecaoCteDAL_Obter(ByRef BDados As BancoDeDados,
                                           ByRef CdCorrecaoCte As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader _
    Implements ICorrecaoCteDAL._obter

        ' Keys left at 0 are passed to the SQL builder as well, so the query it returns must match
        ' the parameters bound below.
        Dim SQL As String = CorrecaoCteDALSQL._obterSQLSelect(CdCorrecaoCte, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' A key of 0 is not bound. With both keys at 0, the command runs with no parameters at
        ' all.
        If Not CdCorrecaoCte = Nothing Then
            With Comando
                .Parameters.Add("@CdCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCorrecaoCte").Value = CdCorrecaoCte
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método para incluir um registro no banco de dados. Serve de apoio para
    ''' o método público incluir
    ''' </summary>
    Private Sub ICorrecaoCteDAL_Incluir(ByRef BDados As BancoDeDados,
                             ByRef CorrecaoCteBO As CorrecaoCteBO) Implements ICorrecaoCteDAL._incluir
        ' The command comes back with all seventeen parameters declared but without values; each
        ' is set by name below, and a name missing from the factory would make the indexer throw.
        Dim Comando = _consultarComandoIncluir(BDados.Conexao)

        With CorrecaoCteBO
            ' For value-type and string properties, "<> Nothing" is false for 0, Date.MinValue,
            ' Nothing and "" (VB treats Nothing and "" as equal). Each of these is written as
            ' DBNull, so a key of 0 or an empty text becomes NULL in the row.
            If (.CdCondecaoDeUsoCorrecaoCte <> Nothing) Then
                Comando.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = .CdCondecaoDeUsoCorrecaoCte
            Else
                Comando.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = DBNull.Value
            End If
            If (.CdCorrecaoCte <> Nothing) Then
                Comando.Parameters("@Cd_CorrecaoCte").Value = .CdCorrecaoCte
            Else
                Comando.Parameters("@Cd_CorrecaoCte").Value = DBNull.Value
            End If
            If (.CdPessoaEmitente <> Nothing) Then
                Comando.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                Comando.Parameters("@Cd_PessoaEmitente").Value = DBNull.Value
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If (.CdTipoCTe <> Nothing) Then
                Comando.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                Comando.Parameters("@Cd_TipoCTe").Value = DBNull.Value
            End If
            If (.DsAlteracao <> Nothing) Then
                Comando.Parameters("@Ds_Alteracao").Value = .DsAlteracao
            Else
                Comando.Parameters("@Ds_Alteracao").Value = DBNull.Value
            End If
            If (.DsCorrecao <> Nothing) Then
                Comando.Parameters("@Ds_Correcao").Value = .DsCorrecao
            Else
                Comando.Parameters("@Ds_Correcao").Value = DBNull.Value
            End If
            If (.DsEvento <> Nothing) Then
                Comando.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Comando.Parameters("@Ds_Evento").Value = DBNull.Value
            End If
            If (.DsGrupoAlterado <> Nothing) Then
                Comando.Parameters("@Ds_GrupoAlterado").Value = .DsGrupoAlterado
            Else
                Comando.Parameters("@Ds_GrupoAlterado").Value = DBNull.Value
            End If
            If (.DsMotivoRejeicao <> Nothing) Then
                Comando.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                Comando.Parameters("@Ds_MotivoRejeicao").Value = DBNull.Value
            End If
            If (.DsProtocolo <> Nothing) Then
                Comando.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                Comando.Parameters("@Ds_Protocolo").Value = DBNull.Value
            End If
            If (.DsProtocoloCancelamento <> Nothing) Then
                Comando.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                Comando.Parameters("@Ds_ProtocoloCancelamento").Value = DBNull.Value
            End If
            If (.DtEnvio <> Nothing) Then
                Comando.Parameters("@Dt_Envio").Value = .DtEnvio
            Else
                Comando.Parameters("@Dt_Envio").Value = DBNull.Value
            End If
            ' This flag is tested with IsDBNull instead of "<> Nothing". A False or 0 value is
            ' therefore written as given, and NULL is sent only when the property itself holds
            ' DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If (.NmCampoAlterado <> Nothing) Then
                Comando.Parameters("@Nm_CampoAlterado").Value = .NmCampoAlterado
            Else
                Comando.Parameters("@Nm_CampoAlterado").Value = DBNull.Value
            End If
            If (.NoCTe <> Nothing) Then
                Comando.Parameters("@No_CTe").Value = .NoCTe
            Else
                Comando.Parameters("@No_CTe").Value = DBNull.Value
            End If
            ' Same IsDBNull rule as the flag above: a sequence number of 0 is stored as 0, not as
            ' NULL.
            If Not IsDBNull(.NoSequencialCorrecao) Then
                Comando.Parameters("@No_SequencialCorrecao").Value = .NoSequencialCorrecao
            Else
                Comando.Parameters("@No_SequencialCorrecao").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count is discarded, so callers learn of a failure only through an
            ' exception.
            Comando.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Método para alterar um registro no banco de dados. Serve de apoio 
    ''' para o método público alterar
    ''' </summary>
    Private Sub ICorrecaoCteDAL_Alterar(ByRef BDados As BancoDeDados,
                             ByRef CorrecaoCteBO As CorrecaoCteBO) Implements ICorrecaoCteDAL._alterar
        ' Uses the same property-to-parameter mapping as the insert path, with the same rules for
        ' turning 0, empty and minimum values into NULL. A change to one mapping usually needs the
        ' same change in the other and in both command factories.
        Dim Comando = _consultarComandoAtualizar(BDados.Conexao)

        With CorrecaoCteBO

            If (.CdCondecaoDeUsoCorrecaoCte <> Nothing) Then
                Comando.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = .CdCondecaoDeUsoCorrecaoCte
            Else
                Comando.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = DBNull.Value
            End If
            If (.CdCorrecaoCte <> Nothing) Then
                Comando.Parameters("@Cd_CorrecaoCte").Value = .CdCorrecaoCte
            Else
                Comando.Parameters("@Cd_CorrecaoCte").Value = DBNull.Value
            End If
            If (.CdPessoaEmitente <> Nothing) Then
                Comando.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                Comando.Parameters("@Cd_PessoaEmitente").Value = DBNull.Value
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If (.CdTipoCTe <> Nothing) Then
                Comando.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                Comando.Parameters("@Cd_TipoCTe").Value = DBNull.Value
            End If
            If (.DsAlteracao <> Nothing) Then
                Comando.Parameters("@Ds_Alteracao").Value = .DsAlteracao
            Else
                Comando.Parameters("@Ds_Alteracao").Value = DBNull.Value
            End If
            If (.DsCorrecao <> Nothing) Then
                Comando.Parameters("@Ds_Correcao").Value = .DsCorrecao
            Else
                Comando.Parameters("@Ds_Correcao").Value = DBNull.Value
            End If
            If (.DsEvento <> Nothing) Then
                Comando.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Comando.Parameters("@Ds_Evento").Value = DBNull.Value
            End If
            If (.DsGrupoAlterado <> Nothing) Then
                Comando.Parameters("@Ds_GrupoAlterado").Value = .DsGrupoAlterado
            Else
                Comando.Parameters("@Ds_GrupoAlterado").Value = DBNull.Value
            End If
            If (.DsMotivoRejeicao <> Nothing) Then
                Comando.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                Comando.Parameters("@Ds_MotivoRejeicao").Value = DBNull.Value
            End If
            If (.DsProtocolo <> Nothing) Then
                Comando.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                Comando.Parameters("@Ds_Protocolo").Value = DBNull.Value
            End If
            If (.DsProtocoloCancelamento <> Nothing) Then
                Comando.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                Comando.Parameters("@Ds_ProtocoloCancelamento").Value = DBNull.Value
            End If
            If (.DtEnvio <> Nothing) Then
                Comando.Parameters("@Dt_Envio").Value = .DtEnvio
            Else
                Comando.Parameters("@Dt_Envio").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If (.NmCampoAlterado <> Nothing) Then
                Comando.Parameters("@Nm_CampoAlterado").Value = .NmCampoAlterado
            Else
                Comando.Parameters("@Nm_CampoAlterado").Value = DBNull.Value
            End If
            If (.NoCTe <> Nothing) Then
                Comando.Parameters("@No_CTe").Value = .NoCTe
            Else
                Comando.Parameters("@No_CTe").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoSequencialCorrecao) Then
                Comando.Parameters("@No_SequencialCorrecao").Value = .NoSequencialCorrecao
            Else
                Comando.Parameters("@No_SequencialCorrecao").Value = DBNull.Value
            End If

        End With

        Try
            Comando.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Método para excluir um registro no banco de dados. Serve de apoio 
    ''' para o método público excluir
    ''' </summary>
    Private Sub ICorrecaoCteDAL_Excluir(ByRef BDados As BancoDeDados,
                             ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) Implements ICorrecaoCteDAL._excluir
        ' The factory receives the keys but only declares the two parameters; the values are
        ' assigned here.
        Dim Comando = _consultarComandoExcluir(BDados.Conexao, CdCorrecaoCte, CdPessoaUsuaria)

        ' Unlike the query paths, both keys are always bound, so a key of 0 is sent as 0 rather
        ' than left out or turned into NULL.
        Comando.Parameters("@Cd_CorrecaoCte").Value = CdCorrecaoCte
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            Comando.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o registro já está cadastrado. Este método serve de apoio
    ''' para o método público existe.
    ''' </summary>
    Private Function ICorrecaoCteDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer,
                                       ByRef CdPessoaUsuaria As Integer) As Boolean Implements ICorrecaoCteDAL._existe

        ' Binding follows the same zero-means-unbound rule as the fetch path.
        Dim SQL As String = CorrecaoCteDALSQL._existeSQLSelect(CdCorrecaoCte, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If Not CdCorrecaoCte = Nothing Then
            With Comando
                .Parameters.Add("@CdCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCorrecaoCte").Value = CdCorrecaoCte
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar yields Nothing when the query returns no row. Assigned to a String,
            ' Nothing compares equal to String.Empty in VB, so the method returns False. Any
            ' first-column value whose text is non-empty gives True, and a value whose text is
            ' empty also gives False.
            Dim Resultado As String = Comando.ExecuteScalar()
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Metódo interno para consultar qual é o último identificador cadastrado.
    ''' </summary>
    Private Function ICorrecaoCteDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICorrecaoCteDAL._consultarIdentificador
        ' Runs a parameterless query and converts the first column of the first row to Integer on
        ' return. If the query returns no row, the Nothing result converts to 0.
        Dim SQL As String = CorrecaoCteDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar()
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a check-sum number for the record identified by the two keys, binding only the keys
    ''' that are non-zero. A DBNull result comes back as 0. Otherwise the query is run again and its
    ''' scalar is converted to Integer; a Nothing from an empty result also converts to 0.
    ''' </summary>
    Private Function ICorrecaoCteDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCorrecaoCte As Integer,
                                       ByRef CdPessoaUsuaria As Integer) As Integer Implements ICorrecaoCteDAL._obterNoCheckSum
        Dim SQL As String = CorrecaoCteDALSQL._obterNoCheckSumSQLSelect(CdCorrecaoCte, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If Not CdCorrecaoCte = Nothing Then
            With Comando
                .Parameters.Add("@CdCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCorrecaoCte").Value = CdCorrecaoCte
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' IsDBNull is true only for a database NULL in the first column. An empty result set
            ' yields Nothing, which reaches the second Return and converts to 0.
            If IsDBNull(Comando.ExecuteScalar()) Then
                Return 0
            End If
            Return Comando.ExecuteScalar()
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up a correction sequence number for a given CdPessoaUsuaria and NoCTe and returns the
    ''' scalar converted to Integer. CdPessoaUsuaria is taken ByVal here, while NoCTE is ByRef.
    ''' </summary>
    Private Function ICorrecaoCteDAL_ObterNoSequencialCartaCorrecaoCTe(ByRef BDados As BancoDeDados,
                                                                       CdPessoaUsuaria As Integer,
                                                                       ByRef NoCTE As Integer) As Integer _
    Implements ICorrecaoCteDAL._obterNoSequencialCartaCorrecaoCTe

        Dim SQL As String = CorrecaoCteDALSQL.ObterNoSequencialCartaCorrecaoCTeSQL(CdPessoaUsuaria, NoCTE)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' Both parameters are always bound, even when 0, unlike the optional filters elsewhere in
        ' this class.
        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With Comando
            .Parameters.Add("@NoCTe", SqlDbType.Int)
            .Parameters("@NoCTe").Value = NoCTE
        End With

        Try
            Return Comando.ExecuteScalar()

        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the query as a String. CdPessoaUsuaria is always bound, and
    ''' NoCTe only when it is non-zero.
    ''' </summary>
    Public Function _obterUltimaCartaCorrecao(ByRef BDados As BancoDeDados,
                                              ByVal CdPessoaUsuaria As Integer,
                                              ByVal NoCTe As Integer) As String _
    Implements ICorrecaoCteDAL._obterUltimaCartaCorrecao
        Dim SQL As String = CorrecaoCteDALSQL._obterUltimaCartaCorrecaoSQL(CdPessoaUsuaria, NoCTe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        With Comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        If Not NoCTe = Nothing Then
            With Comando
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        Try
            ' SqlClient refuses to run a command on a connection with a pending local transaction
            ' unless the command's Transaction is set to it. The command is therefore enlisted in
            ' BDados.transacao whenever one exists.
            If Not BDados.transacao Is Nothing Then
                Comando.Transaction = BDados.transacao
            End If
            Return Comando.ExecuteScalar()
        Catch e As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Parâmetros dos comandos"
#Region "Métodos internos para retornar os comandos já com parâmetros"

    ''' <summary>
    ''' Declares the insert parameters with their SQL types and sizes and leaves every value unset.
    ''' The names must match exactly those assigned in the insert method and those used in the SQL
    ''' from CorrecaoCteDALSQL._consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = CorrecaoCteDALSQL._consultarSQLInsert()
        Dim _comando As New SqlCommand(SQL, conexao)

        ' The fourth argument names a source column, which only a data adapter would use; nothing
        ' here uses one. Size matters for the VarChar parameters (for example 1000 for
        ' Ds_Correcao), while fixed-size types such as Int and Bit do not depend on it.
        _comando.Parameters.Add("@Cd_CondecaoDeUsoCorrecaoCte", SqlDbType.Int, 10, "Cd_CondecaoDeUsoCorrecaoCte")
        _comando.Parameters.Add("@Cd_CorrecaoCte", SqlDbType.Int, 10, "Cd_CorrecaoCte")
        _comando.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        _comando.Parameters.Add("@Ds_Alteracao", SqlDbType.VarChar, 500, "Ds_Alteracao")
        _comando.Parameters.Add("@Ds_Correcao", SqlDbType.VarChar, 1000, "Ds_Correcao")
        _comando.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 60, "Ds_Evento")
        _comando.Parameters.Add("@Ds_GrupoAlterado", SqlDbType.VarChar, 20, "Ds_GrupoAlterado")
        _comando.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        _comando.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 40, "Ds_Protocolo")
        _comando.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 40, "Ds_ProtocoloCancelamento")
        _comando.Parameters.Add("@Dt_Envio", SqlDbType.DateTime, 10, "Dt_Envio")
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@Nm_CampoAlterado", SqlDbType.VarChar, 20, "Nm_CampoAlterado")
        _comando.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        _comando.Parameters.Add("@No_SequencialCorrecao", SqlDbType.Int, 10, "No_SequencialCorrecao")

        Return _comando
    End Function

    ''' <summary>
    ''' Declares the same seventeen parameters as the insert factory, over the SQL from
    ''' _consultarSQLUpdate. The two lists are kept identical because the update method assigns the
    ''' same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = CorrecaoCteDALSQL._consultarSQLUpdate()
        Dim _comando As New SqlCommand(SQL, conexao)

        _comando.Parameters.Add("@Cd_CondecaoDeUsoCorrecaoCte", SqlDbType.Int, 10, "Cd_CondecaoDeUsoCorrecaoCte")
        _comando.Parameters.Add("@Cd_CorrecaoCte", SqlDbType.Int, 10, "Cd_CorrecaoCte")
        _comando.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        _comando.Parameters.Add("@Ds_Alteracao", SqlDbType.VarChar, 500, "Ds_Alteracao")
        _comando.Parameters.Add("@Ds_Correcao", SqlDbType.VarChar, 1000, "Ds_Correcao")
        _comando.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 60, "Ds_Evento")
        _comando.Parameters.Add("@Ds_GrupoAlterado", SqlDbType.VarChar, 20, "Ds_GrupoAlterado")
        _comando.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        _comando.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 40, "Ds_Protocolo")
        _comando.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 40, "Ds_ProtocoloCancelamento")
        _comando.Parameters.Add("@Dt_Envio", SqlDbType.DateTime, 10, "Dt_Envio")
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@Nm_CampoAlterado", SqlDbType.VarChar, 20, "Nm_CampoAlterado")
        _comando.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        _comando.Parameters.Add("@No_SequencialCorrecao", SqlDbType.Int, 10, "No_SequencialCorrecao")

        Return _comando
    End Function

    ''' <summary>
    ''' Only the two key parameters are declared here. The key arguments are not used in this
    ''' method; the caller assigns the values after it returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection,
                                              ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand
        Dim SQL As String = CorrecaoCteDALSQL._consultarSQLDelete()
        Dim _comando As New SqlCommand(SQL, conexao)

        _comando.Parameters.Add("@Cd_CorrecaoCte", SqlDbType.Int, 10, "Cd_CorrecaoCte")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return _comando
    End Function
#End Region
#End Region

End Class
