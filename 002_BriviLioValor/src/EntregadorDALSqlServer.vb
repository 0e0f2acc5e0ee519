' Reads and writes deliverer records, and the person records tied to them, in SQL Server for the
' IEntregadorDAL contract, always through the connection held by the BancoDeDados passed in. SQL
' text comes from EntregadorDALSQL, and from PessoaDALSQL for the person-existence check; this
' class only attaches parameters and executes. Lookups add a parameter only for a nonzero or
' nonempty filter. Writes take a command from a private factory that already declares every
' parameter, then fill each one by name, usually sending DBNull for zero or missing values. Person
' writes first copy the deliverer business object into a PessoaBO, using the deliverer code as the
' person code, and bind from that copy.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no fields, so every method builds a fresh SqlCommand on BDados.Conexao. That connection
''' must be a SqlConnection, because each method casts it. It must also already be open, because
''' nothing here opens or closes it.
''' </summary>
Public Class EntregadorDALSqlServer
    Implements IEntregadorDAL

#Region "Consultar"

    Public Function _Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdEntregador As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmEntregador As String = "") As DbDataReader Implements IEntregadorDAL._Consultar
        Dim sSql As String

        ' The same four values drive both the SQL text and the parameter tests below, so the two
        ' must agree. Each placeholder the builder writes needs its parameter, and a parameter is
        ' added only for a nonzero number or a nonempty string. A placeholder without its
        ' parameter makes SQL Server reject the batch.
        sSql = EntregadorDALSQL._consultarSQLSelect(CdEntregador, CdPessoaUsuaria, CdCgcCpf, NmEntregador)

        'Criando o comando da consulta "Select"
        Dim Consultas As SqlCommand = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdEntregador <> 0 Then
            With Consultas
                .Parameters.Add("@CdEntregador", SqlDbType.Int)
                .Parameters("@CdEntregador").Value = CdEntregador
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Consultas
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' In Visual Basic a string that is Nothing also compares equal to String.Empty, so a
        ' CdCgcCpf of Nothing adds no parameter, just like "". A VarChar parameter with no size
        ' takes its size from the length of the value.
        If CdCgcCpf <> String.Empty Then
            With Consultas
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        ' This is the same emptiness test written with a literal. Nothing here trims the value, so
        ' a name of only spaces, such as " ", still adds the parameter and filters on those
        ' spaces.
        If NmEntregador <> "" Then
            With Consultas
                .Parameters.Add("@NmEntregador", SqlDbType.VarChar)
                .Parameters("@NmEntregador").Value = NmEntregador
            End With
        End If

        Try
            'Criando o Recordset que receberá o retorno da consulta
            ' The reader is returned open on the caller's connection, and the caller must close
            ' it. Without MARS the connection accepts no other command while the reader is open.
            Return Consultas.ExecuteReader
        Catch Ex As SqlException
            ' Only SqlException is wrapped. ParaString.MergeSqlEParametro receives the command,
            ' with its text and parameter values, together with the error, and the original
            ' exception is passed along as the second argument. Any other failure, such as running
            ' on a closed connection, leaves through the next handler with its type unchanged.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Fetches by CdEntregador and CdPessoaUsuaria, either of which may be 0 to leave it out of the
    ''' query. The same rule as _Consultar applies: the text from _obterSQLSelect may use a
    ''' placeholder only when its value is nonzero. Both arguments are ByRef but are only read, so
    ''' the caller's variables are never changed.
    ''' </summary>
    Public Function _Obter(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IEntregadorDAL._Obter
        'Criando o comando da consulta "Select"
        Dim Consultas As SqlCommand
        Dim sSql As String

        sSql = EntregadorDALSQL._obterSQLSelect(CdEntregador, CdPessoaUsuaria)

        Consultas = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdEntregador <> 0 Then
            With Consultas
                .Parameters.Add("@CdEntregador", SqlDbType.Int)
                .Parameters("@CdEntregador").Value = CdEntregador
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Consultas
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            'Criando o Recordset que receberá o retorno da consulta
            ' Same ownership as _Consultar: the open reader must be closed by the caller before
            ' the connection runs anything else.
            Return Consultas.ExecuteReader
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts the deliverer row from EntregadorBO. _consultarComandoIncluir returns the command
    ''' with all three parameters declared, so this method only assigns values by name. Each name
    ''' here must match that factory exactly, or the collection lookup throws before anything is
    ''' sent.
    ''' </summary>
    Public Sub _Incluir(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL._Incluir
        '   Instânciando objeto que receberá as informações a serem incluidas
        Dim Incluir As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With EntregadorBO

            ' A zero code is sent as DBNull rather than 0, so a BO with CdEntregador = 0 inserts
            ' NULL into that column. The database's rules for that column then decide whether the
            ' insert succeeds.
            If .CdEntregador <> 0 Then
                Incluir.Parameters("@Cd_Entregador").Value = .CdEntregador
            Else
                Incluir.Parameters("@Cd_Entregador").Value = System.Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                Incluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Incluir.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' IsDBNull is true only for DBNull.Value. Any other value, False included, is sent as
            ' it is.
            If Not IsDBNull(.IcSincronizado) Then
                Incluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Incluir.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

        End With

        Try
            '       Executando comando de inserção
            Incluir.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Incluir, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub
#End Region

#Region "Alterar"
    Public Sub _Alterar(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL._Alterar

        '   Instânciando objeto que receberá as informações a serem atualizadas
        Dim Atualizar As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With EntregadorBO

            If .CdEntregador <> 0 Then
                Atualizar.Parameters("@Cd_Entregador").Value = .CdEntregador
            Else
                Atualizar.Parameters("@Cd_Entregador").Value = System.Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                Atualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Atualizar.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Atualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Atualizar.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded. An update that
            ' matches no row therefore returns normally, and the caller cannot tell it apart from
            ' one that changed a row.
            Atualizar.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Atualizar, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Both codes are assigned exactly as given, 0 included, after the factory returns. This
    ''' differs from _Incluir and _Alterar, which turn a zero code into DBNull. A zero key here is
    ''' therefore compared as the number 0.
    ''' </summary>
    Public Sub _Excluir(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) Implements IEntregadorDAL._Excluir

        '   Instânciando objeto que receberá as informações a serem excluidas
        Dim Excluir As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdEntregador, CdPessoaUsuaria)
        '       Instânciando parametros do objeto Excluir
        Excluir.Parameters("@Cd_Entregador").Value = CdEntregador
        Excluir.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            '       Executando comando de exclusão
            Excluir.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Excluir, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
#End Region

#Region "Existe"

    ''' <summary>
    ''' Answers whether the scalar query from _existeSQLSelect returns anything. ExecuteScalar
    ''' yields the first column of the first row, or Nothing when there is no row. CStr(Nothing) is
    ''' Nothing, which Visual Basic treats as equal to String.Empty, so no row gives False. A first
    ''' value such as 1 gives True.
    ''' </summary>
    Public Function _Existe(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IEntregadorDAL._Existe

        'Criando o comando da consulta "Select"
        Dim Existe As SqlCommand
        Dim sSql As String
        'Variável de recebimento do retorno
        Dim NumeroValidacao As String

        sSql = EntregadorDALSQL._existeSQLSelect(CdEntregador, CdPessoaUsuaria)

        Existe = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        ' A code of 0 adds no parameter, so the existence text must not reference @CdEntregador in
        ' that case, matching the rule used by the lookups above.
        If CdEntregador <> 0 Then
            With Existe
                .Parameters.Add("@CdEntregador", SqlDbType.Int)
                .Parameters("@CdEntregador").Value = CdEntregador
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Existe
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            NumeroValidacao = CStr(Existe.ExecuteScalar)
            'Se retornar informação, true, se não retornar informação, false
            If NumeroValidacao <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Existe, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Runs the parameterless text from _consultarSQLSelectIdentificador and converts its scalar
    ''' with CInt. With no row, ExecuteScalar returns Nothing and CInt(Nothing) is 0, so an empty
    ''' result gives 0. A value outside the Integer range raises OverflowException, which leaves
    ''' through the general handler.
    ''' </summary>
    Public Function _ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEntregadorDAL._ConsultarIdentificador

        Dim sSql As String
        sSql = EntregadorDALSQL._consultarSQLSelectIdentificador()

        Dim Consultas As SqlCommand = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CInt(Consultas.ExecuteScalar)

        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Returns the integer scalar from _obterNoCheckSumSQLSelect, or 0 when the query yields a
    ''' database NULL. Either code may be 0 to omit its parameter, under the same placeholder rule
    ''' as _Obter.
    ''' </summary>
    Public Function _ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IEntregadorDAL._ObterNoCheckSum
        'Criando o comando da consulta "Select"
        Dim Consultas As SqlCommand
        Dim sSql As String

        sSql = EntregadorDALSQL._obterNoCheckSumSQLSelect(CdEntregador, CdPessoaUsuaria)

        Consultas = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdEntregador <> 0 Then
            With Consultas
                .Parameters.Add("@CdEntregador", SqlDbType.Int)
                .Parameters("@CdEntregador").Value = CdEntregador
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Consultas
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The statement is executed twice here. The first result is only tested for DBNull,
            ' and the returned value comes from the second run. With no row, ExecuteScalar gives
            ' Nothing: IsDBNull(Nothing) is False and CInt(Nothing) is 0. Both the no-row case and
            ' the NULL case therefore end as 0.
            If IsDBNull(Consultas.ExecuteScalar) Then
                Return 0
            End If

            Return CInt(Consultas.ExecuteScalar)
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
#End Region

#Region "ObterPessoaPeloCdCgcCpf"
    Public Function ObterEntregadorPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByRef CdCgcCpf As String) As DbDataReader Implements IEntregadorDAL.ObterEntregadorPeloCdCgcCpf
        'Criando o comando da consulta "Select"
        Dim Consultas As SqlCommand
        Dim sSql As String

        sSql = EntregadorDALSQL._obterEntregadorPeloCdCgcCpf(CdCgcCpf)

        Consultas = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdCgcCpf <> String.Empty Then
            With Consultas
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        Try
            'Criando o Recordset que receberá o retorno da consulta
            Return Consultas.ExecuteReader
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
#End Region

#Region "ObterPessoa"
    ''' <summary>
    ''' Reads the person record for CdPessoa using _obterPessoaSQL from the deliverer SQL class, not
    ''' from PessoaDALSQL. A CdPessoa of 0 adds no parameter. The returned reader occupies the
    ''' connection in the same way as the other lookups.
    ''' </summary>
    Public Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As DbDataReader Implements IEntregadorDAL._obterPessoa
        'Criando o comando da consulta "Select"
        Dim Consultas As SqlCommand
        Dim sSql As String

        sSql = EntregadorDALSQL._obterPessoaSQL(CdPessoa)

        Consultas = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdPessoa <> 0 Then
            With Consultas
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            'Criando o Recordset que receberá o retorno da consulta
            Return Consultas.ExecuteReader
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consultas, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

#End Region

#Region "IncluirPessoa"

    ''' <summary>
    ''' Inserts the person row tied to a deliverer in two phases. First, the EntregadorBO fields are
    ''' normalized into a new PessoaBO bound to the same BancoDeDados. Then every parameter of the
    ''' person insert command is filled from that PessoaBO. Any conversion failure in the first
    ''' phase throws before a command exists, so nothing is sent.
    ''' </summary>
    Public Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL._incluirPessoa
        Dim PessoaBO As PessoaBO = New PessoaBO(BDados)

        '-->inclusão_pessoa
        '   Instânciando classe que receberá as informações que serão incluidas
        With EntregadorBO
            ' The person key is CdEntregador itself, so the deliverer row and the person row share
            ' one code. The code fields on this and the next few lines are copied as they are,
            ' without trimming or checks. The name and complement texts further down are trimmed.
            PessoaBO.CdPessoa = .CdEntregador
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEpCob = .CdEpCob
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            ' CByte throws for a value outside 0–255 or one that cannot be converted. A bad
            ' NoTipoPessoa therefore stops the method here.
            PessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
            ' A value equal to Nothing, the default, is not copied, so PessoaBO keeps its own
            ' initial date. The binding phase below then sends DBNull only if that date still
            ' equals Nothing.
            If .DtFundNasc <> Nothing Then PessoaBO.DtFundNasc = CDate(.DtFundNasc)

            ' The <> String.Empty test is False for Nothing as well as for "", so Trim is never
            ' called on a null reference. In both cases PessoaBO keeps its initial value, and the
            ' binding below sends DBNull only when that value is Nothing.
            If .NmEntregador <> String.Empty Then PessoaBO.NmPessoa = .NmEntregador.Trim

            If .NmFantasia <> String.Empty Then PessoaBO.NmFantasia = .NmFantasia.Trim

            If .NmFiliacao <> String.Empty Then PessoaBO.NmFiliacao = .NmFiliacao.Trim

            ' A value equal to Nothing is not copied. CBool converts every other value, so a
            ' nonzero number, for example, becomes True.
            If .FlIssRetido <> Nothing Then PessoaBO.FlIssRetido = CBool(.FlIssRetido)

            ' NoImovel and the numeric codes on the following lines are always assigned through
            ' CInt, so each one must be convertible. CInt rounds halves to the even neighbour, so
            ' 2.5 becomes 2 and 3.5 becomes 4.
            PessoaBO.NoImovel = CInt(.NoImovel)

            If .DsComplementoCob <> String.Empty Then PessoaBO.DsComplementoCob = .DsComplementoCob.Trim

            PessoaBO.NoImovelCob = CInt(.NoImovelCob)
            PessoaBO.CdBairro = CInt(.CdBairro)
            PessoaBO.CdTipoLogradouroCob = CInt(.CdTipoLogradouroCob)
            PessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
            PessoaBO.CdBairroCob = CInt(.CdBairroCob)
            PessoaBO.CdCidadeCob = CInt(.CdCidadeCob)
            PessoaBO.CdUfCob = CInt(.CdUfCob)
            PessoaBO.CdUF = CInt(.CdUF)
            PessoaBO.CdCidade = CInt(.CdCidade)
            If .DtInclusao <> Nothing Then PessoaBO.DtInclusao = CDate(.DtInclusao)

            PessoaBO.CdIMunicipal = .CdIMunicipal

            If .DsComplemento <> String.Empty Then PessoaBO.DsComplemento = .DsComplemento.Trim

            ' NoChecksumPAF is text on the deliverer and is converted here, so "123" becomes 123.
            ' Non-numeric text throws InvalidCastException, and an empty string skips the copy.
            If .NoChecksumPAF <> String.Empty Then PessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)

            If .NmLogradouro <> String.Empty Then PessoaBO.NmLogradouro = .NmLogradouro.Trim

            If .NmLogradouroCob <> String.Empty Then PessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim

        End With

        ' _consultarPessoaComandoIncluir declares 30 parameters, and every one is assigned below.
        ' No parameter is left without a value when the statement runs.
        Dim Incluir As DbCommand = _consultarPessoaComandoIncluir(BDados.Conexao)

        With PessoaBO

            ' Numeric codes follow a zero-means-absent rule: 0 is sent as DBNull, and any other
            ' value is sent as it is. For example, CdBairro = 0 inserts NULL, while CdBairro = 15
            ' inserts 15.
            If .CdPessoa <> 0 Then
                Incluir.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                Incluir.Parameters("@Cd_Pessoa").Value = System.Convert.DBNull
            End If

            If .CdBairro <> 0 Then
                Incluir.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                Incluir.Parameters("@Cd_Bairro").Value = System.Convert.DBNull
            End If

            If .CdBairroCob <> 0 Then
                Incluir.Parameters("@Cd_BairroCob").Value = .CdBairroCob
            Else
                Incluir.Parameters("@Cd_BairroCob").Value = System.Convert.DBNull
            End If

            ' Text fields use a null test instead. Nothing becomes DBNull, but an empty string is
            ' sent as an empty string, which is a different value from NULL in the table.
            If .CdCgcCpf IsNot Nothing Then
                Incluir.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                Incluir.Parameters("@Cd_CgcCpf").Value = System.Convert.DBNull
            End If

            If .CdCidade <> 0 Then
                Incluir.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                Incluir.Parameters("@Cd_Cidade").Value = System.Convert.DBNull
            End If

            If .CdCidadeCob <> 0 Then
                Incluir.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                Incluir.Parameters("@Cd_CidadeCob").Value = System.Convert.DBNull
            End If

            If .CdEp IsNot Nothing Then
                Incluir.Parameters("@Cd_Ep").Value = .CdEp
            Else
                Incluir.Parameters("@Cd_Ep").Value = System.Convert.DBNull
            End If

            If .CdEpCob IsNot Nothing Then
                Incluir.Parameters("@Cd_EpCob").Value = .CdEpCob
            Else
                Incluir.Parameters("@Cd_EpCob").Value = System.Convert.DBNull
            End If

            If .CdIEstRg IsNot Nothing Then
                Incluir.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                Incluir.Parameters("@Cd_IEstRg").Value = System.Convert.DBNull
            End If

            If .CdIMunicipal IsNot Nothing Then
                Incluir.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                Incluir.Parameters("@Cd_IMunicipal").Value = System.Convert.DBNull
            End If

            If .CdTipoLogradouro <> 0 Then
                Incluir.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                Incluir.Parameters("@Cd_TipoLogradouro").Value = System.Convert.DBNull
            End If

            If .CdTipoLogradouroCob <> 0 Then
                Incluir.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                Incluir.Parameters("@Cd_TipoLogradouroCob").Value = System.Convert.DBNull
            End If

            If .CdTelefone IsNot Nothing Then
                Incluir.Parameters("@Cd_Telefone").Value = .CdTelefone
            Else
                Incluir.Parameters("@Cd_Telefone").Value = System.Convert.DBNull
            End If

            If .CdUF <> 0 Then
                Incluir.Parameters("@Cd_UF").Value = .CdUF
            Else
                Incluir.Parameters("@Cd_UF").Value = System.Convert.DBNull
            End If

            If .CdUfCob <> 0 Then
                Incluir.Parameters("@Cd_UfCob").Value = .CdUfCob
            Else
                Incluir.Parameters("@Cd_UfCob").Value = System.Convert.DBNull
            End If

            If .DsComplemento IsNot Nothing Then
                Incluir.Parameters("@Ds_Complemento").Value = .DsComplemento
            Else
                Incluir.Parameters("@Ds_Complemento").Value = System.Convert.DBNull
            End If

            If .DsComplementoCob IsNot Nothing Then
                Incluir.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                Incluir.Parameters("@Ds_ComplementoCob").Value = System.Convert.DBNull
            End If

            ' A date equal to Nothing, the default value, is sent as DBNull. Any other date is
            ' passed to the DateTime parameter unchanged.
            If .DtFundNasc <> Nothing Then
                Incluir.Parameters("@Dt_FundNasc").Value = .DtFundNasc
            Else
                Incluir.Parameters("@Dt_FundNasc").Value = System.Convert.DBNull
            End If

            If .DtInclusao <> Nothing Then
                Incluir.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                Incluir.Parameters("@Dt_Inclusao").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.FlIssRetido) Then
                Incluir.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                Incluir.Parameters("@Fl_IssRetido").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Incluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Incluir.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If .NmFantasia IsNot Nothing Then
                Incluir.Parameters("@Nm_Fantasia").Value = .NmFantasia
            Else
                Incluir.Parameters("@Nm_Fantasia").Value = System.Convert.DBNull
            End If

            If .NmFiliacao IsNot Nothing Then
                Incluir.Parameters("@Nm_Filiacao").Value = .NmFiliacao
            Else
                Incluir.Parameters("@Nm_Filiacao").Value = System.Convert.DBNull
            End If

            If .NmPessoa IsNot Nothing Then
                Incluir.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                Incluir.Parameters("@Nm_Pessoa").Value = System.Convert.DBNull
            End If

            ' IsDBNull is true only for DBNull.Value, so 0 in these numeric fields is sent as 0.
            ' This is unlike the codes above, where 0 becomes DBNull. For example, NoImovel = 0
            ' stores 0, not NULL.
            If Not IsDBNull(.NoChecksumPAF) Then
                Incluir.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                Incluir.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoImovel) Then
                Incluir.Parameters("@No_Imovel").Value = .NoImovel
            Else
                Incluir.Parameters("@No_Imovel").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoImovelCob) Then
                Incluir.Parameters("@No_ImovelCob").Value = .NoImovelCob
            Else
                Incluir.Parameters("@No_ImovelCob").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoPessoa) Then
                Incluir.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                Incluir.Parameters("@No_TipoPessoa").Value = System.Convert.DBNull
            End If

            If .NmLogradouro IsNot Nothing Then
                Incluir.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                Incluir.Parameters("@Nm_Logradouro").Value = System.Convert.DBNull
            End If

            If .NmLogradouroCob IsNot Nothing Then
                Incluir.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                Incluir.Parameters("@Nm_LogradouroCob").Value = System.Convert.DBNull
            End If

        End With

        Try
            '       Executando comando de inserção
            Incluir.ExecuteNonQuery()
        Catch Ex As SqlException
            ' Wraps the failure as the other writes do. The merged message carries all 30 bound
            ' values, which shows what was actually sent for the failing row.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Incluir, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub
#End Region

#Region "AlterarPessoa"

    ''' <summary>
    ''' Mirrors _incluirPessoa step for step: it copies the same fields with the same trimming and
    ''' conversions. It differs only in taking its command from _consultarPessoaComandoAtualizar.
    ''' Any change to the copy rules or the binding rules has to be made in both methods, or an
    ''' insert and a later update of the same deliverer will store different values.
    ''' </summary>
    Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO) Implements IEntregadorDAL._alterarPessoa

        '-->alteração_pessoa
        '   Instânciando classe que receberá as informações que serão atualizadas
        Dim PessoaBO As PessoaBO = New PessoaBO(BDados)
        With EntregadorBO
            PessoaBO.CdPessoa = .CdEntregador
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEpCob = .CdEpCob
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            ' As in the insert path, CByte stops the update before any command is built when
            ' NoTipoPessoa is outside 0–255 or cannot be converted.
            PessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
            If .DtFundNasc <> Nothing Then PessoaBO.DtFundNasc = CDate(.DtFundNasc)

            If .NmEntregador <> String.Empty Then PessoaBO.NmPessoa = .NmEntregador.Trim

            If .NmFantasia <> String.Empty Then PessoaBO.NmFantasia = .NmFantasia.Trim

            If .NmFiliacao <> String.Empty Then PessoaBO.NmFiliacao = .NmFiliacao.Trim

            If .FlIssRetido <> Nothing Then PessoaBO.FlIssRetido = CBool(.FlIssRetido)

            PessoaBO.NoImovel = CInt(.NoImovel)

            If .DsComplementoCob <> String.Empty Then PessoaBO.DsComplementoCob = .DsComplementoCob.Trim

            PessoaBO.NoImovelCob = CInt(.NoImovelCob)
            PessoaBO.CdBairro = CInt(.CdBairro)
            PessoaBO.CdTipoLogradouroCob = CInt(.CdTipoLogradouroCob)
            PessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
            PessoaBO.CdBairroCob = CInt(.CdBairroCob)
            PessoaBO.CdCidadeCob = CInt(.CdCidadeCob)
            PessoaBO.CdUfCob = CInt(.CdUfCob)
            PessoaBO.CdUF = CInt(.CdUF)
            PessoaBO.CdCidade = CInt(.CdCidade)
            If .DtInclusao <> Nothing Then PessoaBO.DtInclusao = CDate(.DtInclusao)

            PessoaBO.CdIMunicipal = .CdIMunicipal

            If .DsComplemento <> String.Empty Then PessoaBO.DsComplemento = .DsComplemento.Trim

            If .NoChecksumPAF <> String.Empty Then PessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)

            If .NmLogradouro <> String.Empty Then PessoaBO.NmLogradouro = .NmLogradouro.Trim

            If .NmLogradouroCob <> String.Empty Then PessoaBO.NmLogradouroCob = .NmLogradouroCob.Trim

        End With

        ' All 30 parameters are assigned from PessoaBO exactly as in the insert. A CdEntregador of
        ' 0 therefore sends @Cd_Pessoa as DBNull, and the update text decides what that matches.
        Dim Atualizar As DbCommand = _consultarPessoaComandoAtualizar(BDados.Conexao)

        With PessoaBO

            If .CdPessoa <> 0 Then
                Atualizar.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                Atualizar.Parameters("@Cd_Pessoa").Value = System.Convert.DBNull
            End If

            If .CdBairro <> 0 Then
                Atualizar.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                Atualizar.Parameters("@Cd_Bairro").Value = System.Convert.DBNull
            End If

            If .CdBairroCob <> 0 Then
                Atualizar.Parameters("@Cd_BairroCob").Value = .CdBairroCob
            Else
                Atualizar.Parameters("@Cd_BairroCob").Value = System.Convert.DBNull
            End If

            If .CdCgcCpf IsNot Nothing Then
                Atualizar.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                Atualizar.Parameters("@Cd_CgcCpf").Value = System.Convert.DBNull
            End If

            If .CdCidade <> 0 Then
                Atualizar.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                Atualizar.Parameters("@Cd_Cidade").Value = System.Convert.DBNull
            End If

            If .CdCidadeCob <> 0 Then
                Atualizar.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                Atualizar.Parameters("@Cd_CidadeCob").Value = System.Convert.DBNull
            End If

            If .CdEp IsNot Nothing Then
                Atualizar.Parameters("@Cd_Ep").Value = .CdEp
            Else
                Atualizar.Parameters("@Cd_Ep").Value = System.Convert.DBNull
            End If

            If .CdEpCob IsNot Nothing Then
                Atualizar.Parameters("@Cd_EpCob").Value = .CdEpCob
            Else
                Atualizar.Parameters("@Cd_EpCob").Value = System.Convert.DBNull
            End If

            If .CdIEstRg IsNot Nothing Then
                Atualizar.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                Atualizar.Parameters("@Cd_IEstRg").Value = System.Convert.DBNull
            End If

            If .CdIMunicipal IsNot Nothing Then
                Atualizar.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                Atualizar.Parameters("@Cd_IMunicipal").Value = System.Convert.DBNull
            End If

            If .CdTipoLogradouro <> 0 Then
                Atualizar.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                Atualizar.Parameters("@Cd_TipoLogradouro").Value = System.Convert.DBNull
            End If

            If .CdTipoLogradouroCob <> 0 Then
                Atualizar.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                Atualizar.Parameters("@Cd_TipoLogradouroCob").Value = System.Convert.DBNull
            End If

            If .CdTelefone IsNot Nothing Then
                Atualizar.Parameters("@Cd_Telefone").Value = .CdTelefone
            Else
                Atualizar.Parameters("@Cd_Telefone").Value = System.Convert.DBNull
            End If

            If .CdUF <> 0 Then
                Atualizar.Parameters("@Cd_UF").Value = .CdUF
            Else
                Atualizar.Parameters("@Cd_UF").Value = System.Convert.DBNull
            End If

            If .CdUfCob <> 0 Then
                Atualizar.Parameters("@Cd_UfCob").Value = .CdUfCob
            Else
                Atualizar.Parameters("@Cd_UfCob").Value = System.Convert.DBNull
            End If

            If .DsComplemento IsNot Nothing Then
                Atualizar.Parameters("@Ds_Complemento").Value = .DsComplemento
            Else
                Atualizar.Parameters("@Ds_Complemento").Value = System.Convert.DBNull
            End If

            If .DsComplementoCob IsNot Nothing Then
                Atualizar.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                Atualizar.Parameters("@Ds_ComplementoCob").Value = System.Convert.DBNull
            End If

            If .DtFundNasc <> Nothing Then
                Atualizar.Parameters("@Dt_FundNasc").Value = .DtFundNasc
            Else
                Atualizar.Parameters("@Dt_FundNasc").Value = System.Convert.DBNull
            End If

            If .DtInclusao <> Nothing Then
                Atualizar.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                Atualizar.Parameters("@Dt_Inclusao").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.FlIssRetido) Then
                Atualizar.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                Atualizar.Parameters("@Fl_IssRetido").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Atualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Atualizar.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If .NmFantasia IsNot Nothing Then
                Atualizar.Parameters("@Nm_Fantasia").Value = .NmFantasia
            Else
                Atualizar.Parameters("@Nm_Fantasia").Value = System.Convert.DBNull
            End If

            If .NmFiliacao IsNot Nothing Then
                Atualizar.Parameters("@Nm_Filiacao").Value = .NmFiliacao
            Else
                Atualizar.Parameters("@Nm_Filiacao").Value = System.Convert.DBNull
            End If

            If .NmPessoa IsNot Nothing Then
                Atualizar.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                Atualizar.Parameters("@Nm_Pessoa").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoChecksumPAF) Then
                Atualizar.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                Atualizar.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoImovel) Then
                Atualizar.Parameters("@No_Imovel").Value = .NoImovel
            Else
                Atualizar.Parameters("@No_Imovel").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoImovelCob) Then
                Atualizar.Parameters("@No_ImovelCob").Value = .NoImovelCob
            Else
                Atualizar.Parameters("@No_ImovelCob").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoPessoa) Then
                Atualizar.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                Atualizar.Parameters("@No_TipoPessoa").Value = System.Convert.DBNull
            End If

            If .NmLogradouro IsNot Nothing Then
                Atualizar.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                Atualizar.Parameters("@Nm_Logradouro").Value = System.Convert.DBNull
            End If

            If .NmLogradouroCob IsNot Nothing Then
                Atualizar.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                Atualizar.Parameters("@Nm_LogradouroCob").Value = System.Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded here too, so updating a person code with no row
            ' returns normally.
            Atualizar.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Atualizar, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

#End Region

#Region "ExcluirPessoa"
    ''' <summary>
    ''' Deletes by CdPessoa, sent exactly as given, 0 included. _incluirPessoa stores the person
    ''' under the deliverer code, so removing both rows for one deliverer means passing that same
    ''' code here and to _Excluir.
    ''' </summary>
    Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IEntregadorDAL._excluirPessoa
        '-->exclusão_pessoa

        Dim ExcluirPessoa As DbCommand = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

        '       Instânciando parametros do objeto Excluir
        ExcluirPessoa.Parameters("@Cd_Pessoa").Value = CdPessoa

        Try
            '       Executando comando de exclusão
            ExcluirPessoa.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ExcluirPessoa, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub
#End Region

#Region "ExistePessoa"

    ''' <summary>
    ''' Applies the same existence test as _Existe, but the text comes from
    ''' PessoaDALSQL._existeSQLSelect rather than from the deliverer SQL class. A CdPessoa of 0 adds
    ''' no parameter. No row yields Nothing, which equals String.Empty in Visual Basic, so the
    ''' result is False.
    ''' </summary>
    Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IEntregadorDAL._existePessoa
        Dim Existe As SqlCommand
        Dim sSql As String
        'Variável de recebimento do retorno
        Dim NumeroValidacao As String

        sSql = PessoaDALSQL._existeSQLSelect(CdPessoa)

        Existe = New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))

        If CdPessoa <> 0 Then
            With Existe
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            NumeroValidacao = CStr(Existe.ExecuteScalar)
            'Se retornar informação, true, se não retornar informação, false
            If NumeroValidacao <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Existe, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
#End Region

#Region "Métodos Relacionados a Classe de acesso a dados - Entregador"
#Region "Comandos"
    ''' <summary>
    ''' Builds the deliverer insert command with its three parameters declared but holding no
    ''' values; the public methods fill them by these exact names. The size argument has no effect
    ''' on fixed-size types such as Int and Bit. The source-column names matter only if the command
    ''' is used with a DataAdapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarSQLInsert()

        Dim Incluir As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Incluir

            .Parameters.Add("@Cd_Entregador", SqlDbType.Int, 10, "Cd_Entregador")

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        End With
        Return Incluir
    End Function
    ''' <summary>
    ''' Declares the same three parameters as _consultarComandoIncluir over the update text, so
    ''' _Alterar binds values exactly as _Incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarSQLUpdate()

        Dim Atualizar As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Atualizar

            .Parameters.Add("@Cd_Entregador", SqlDbType.Int, 10, "Cd_Entregador")

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        End With
        Return Atualizar
    End Function
    ''' <summary>
    ''' Declares only the two key parameters, with no values. _Excluir assigns both values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarSQLDelete()

        Dim Excluir As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Excluir

            .Parameters.Add("@Cd_Entregador", SqlDbType.Int, 10, "Cd_Entregador")

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        End With
        Return Excluir
    End Function
#End Region

#End Region

#Region "Métodos Relacionados a Classe de acesso a dados - Pessoa"
#Region "Comandos"
    ''' <summary>
    ''' Declares the 30 person parameters for the insert text. For VarChar parameters the size caps
    ''' what the provider sends, so a Cd_CgcCpf longer than 18 characters reaches the server as its
    ''' first 18. The VarChar parameters declared with size 0 take their size from each value
    ''' instead.
    ''' </summary>
    Private Function _consultarPessoaComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarPessoaSQLInsert()

        Dim Incluir As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Incluir

            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

            .Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

            .Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")

            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")

            .Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

            .Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")

            .Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")

            .Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")

            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")

            .Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")

            .Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

            .Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")

            .Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")

            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

            .Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")

            .Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")

            .Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")

            .Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")

            .Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")

            .Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")

            .Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")

            .Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")

            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")

            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")

            .Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")

            .Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")

            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")

            .Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")

            .Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")

        End With
        Return Incluir
    End Function
    ''' <summary>
    ''' Holds the same 30 declarations as _consultarPessoaComandoIncluir, and _alterarPessoa assigns
    ''' every one of them. A new column therefore has to be added here, in the insert factory, and
    ''' in both binding blocks.
    ''' </summary>
    Private Function _consultarPessoaComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarPessoaSQLUpdate()

        Dim Atualizar As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Atualizar

            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

            .Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

            .Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")

            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")

            .Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

            .Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")

            .Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")

            .Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")

            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")

            .Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")

            .Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

            .Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")

            .Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")

            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

            .Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")

            .Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")

            .Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")

            .Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")

            .Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")

            .Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")

            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")

            .Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")

            .Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")

            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")

            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")

            .Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")

            .Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")

            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")

            .Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")

            .Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")

        End With
        Return Atualizar
    End Function
    Private Function _consultarPessoaComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoa As Integer) As DbCommand
        Dim sSql As String = EntregadorDALSQL._consultarPessoaSQLDelete()

        Dim Excluir As New SqlCommand(sSql, CType(conexao, SqlConnection))
        With Excluir

            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        End With
        Return Excluir
    End Function
#End Region
#End Region

End Class
