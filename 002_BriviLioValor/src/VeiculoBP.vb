' Reads, creates, saves, updates and deletes VeiculoBO records through an IVeiculoDAL obtained
' from FabricaDeDados, all over one BancoDeDados held by the instance. Public methods open that
' connection, check the operation with _acessoPermitido, delegate to the DAL or to the VeiculoBO,
' and close the connection in Finally. The Friend methods prefixed with an underscore do the same
' work without opening or closing, so their caller must already hold an open BDados. Saves and
' deletes of a list, and of a single item, run inside a new TransactionScope so the changes commit
' together only when Complete is reached.
Imports BriviLio.Valor.Comum

Public Class VeiculoBP
#Region "Propriedades"
    ''' <summary>
    ''' Set only by the constructors; every DAL call passes it, and each VeiculoBO receives it
    ''' through its constructor or DefinirBDados, so all work in one instance shares this connection
    ''' object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check, together with BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Construtores"
    ''' <summary>
    ''' Construtor da Classe VeiculoBP.
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built by naming a system module or by
        ' supplying an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe VeiculoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe VeiculoBP.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module value; a value outside
        ' these cases leaves _BDados as Nothing, and the user is still stored below.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, "")
            Case Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF, "")
            Case Enumerador.ModuloSistema.Notas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Notas, "")
            Case Enumerador.ModuloSistema.Risco
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Risco, "")
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.MSSQL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MSSQL, "")
            Case Enumerador.ModuloSistema.SqlServer
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SqlServer, "")
            Case Enumerador.ModuloSistema.PostgreSQL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PostgreSQL, "")
            Case Enumerador.ModuloSistema.FirebirdSQL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FirebirdSQL, "")
            Case Enumerador.ModuloSistema.MYSQL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MYSQL, "")
            Case Enumerador.ModuloSistema.API
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.API, "")
        End Select
        ' Stored as given, with no Nothing check; it is read only when a permission check runs.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor da Classe VeiculoBP.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of building a new one, so this instance opens
        ' and closes the same connection object the caller uses.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Define o método que será responsável por consultar os registros do Sistema.
    ''' </summary>
    ''' <param name="CdCliente">Ex1:Define o Cliente do Veiculo para fazer a pesquisa</param>
    Public Function Consultar(Optional ByVal CdCliente As Integer = Nothing, _
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                              Optional ByVal CdVeiculo As String = "", _
                              Optional ByVal NoSituacaoCredito As Integer = Nothing,
                              Optional ByVal NmCliente As String = "") As List(Of VeiculoBO)

        ' A new DAL is fabricated on each call; no DAL state is kept between calls, only BDados.
        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Dim drLeitor As Data.Common.DbDataReader = Nothing
        Dim colVeiculoBO As New List(Of VeiculoBO)

        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario; the filters left at their defaults reach the DAL as 0 for
            ' the Integer ones and as the empty string for the String ones.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Com CURSOR
            drLeitor = _VeiculoDAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, CdVeiculo, NoSituacaoCredito, NmCliente)
            ' Each row read becomes one VeiculoBO; when the reader yields no rows the loop never
            ' runs and an empty list, not Nothing, is returned.
            While drLeitor.Read()

                ' Built with the same BDados so the object can reach the database later without
                ' DefinirBDados being called.
                Dim Veiculo As New VeiculoBO(Me.BDados)
                With Veiculo
                    ' Every column follows the same rule: a DBNull becomes Nothing, String.Empty
                    ' or 0 depending on the field, so no property receives DBNull.Value.
                    If Not IsDBNull(drLeitor("Cd_Cliente")) Then
                        .CdCliente = drLeitor("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_Veiculo")) Then
                        .CdVeiculo = drLeitor("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_SituacaoCredito")) Then
                        .DsSituacaoCredito = drLeitor("Ds_SituacaoCredito")
                    Else
                        .DsSituacaoCredito = String.Empty
                    End If

                    ' For a DBNull flag, Nothing assigns the default of the property's type, for
                    ' example False if the property is Boolean.
                    If Not IsDBNull(drLeitor("Fl_AbastecerSomento1VezDia")) Then
                        .FlAbastecerSomento1VezDia = drLeitor("Fl_AbastecerSomento1VezDia")
                    Else
                        .FlAbastecerSomento1VezDia = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Ic_Sincronizado")) Then
                        .IcSincronizado = drLeitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cor")) Then
                        .NmCor = drLeitor("Nm_Cor")
                    Else
                        .NmCor = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_IdCliente")) Then
                        .NmIdCliente = drLeitor("Nm_IdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_InfFreAba")) Then
                        .NmInfFreAba = drLeitor("Nm_InfFreAba")
                    Else
                        .NmInfFreAba = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_Marca")) Then
                        .NmMarca = drLeitor("Nm_Marca")
                    Else
                        .NmMarca = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("No_SituacaoCredito")) Then
                        .NoSituacaoCredito = drLeitor("No_SituacaoCredito")
                    Else
                        .NoSituacaoCredito = Nothing
                    End If

                    ' Numeric columns fall back to 0 on DBNull, so a null rate or limit cannot be
                    ' told apart from a stored zero.
                    If Not IsDBNull(drLeitor("Tx_DesPag")) Then
                        .TxDesPag = drLeitor("Tx_DesPag")
                    Else
                        .TxDesPag = 0
                    End If

                    If Not IsDBNull(drLeitor("Vl_Limite")) Then
                        .VlLimite = drLeitor("Vl_Limite")
                    Else
                        .VlLimite = 0
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cliente")) Then
                        .NmCliente = drLeitor("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_Situacao")) Then
                        .DsSituacao = drLeitor("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Cd_CentroDeCustoCliente")) Then
                        .CdCentroDeCustoCliente = drLeitor("Cd_CentroDeCustoCliente")
                    Else
                        .CdCentroDeCustoCliente = Nothing
                    End If


                    ' A null checksum also reads as 0.
                    If Not IsDBNull(drLeitor("No_CheckSum")) Then
                        .NoCheckSum = drLeitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Added only after every column is copied, so a cast failure on any column leaves
                ' the row out and the exception leaves through Catch.
                colVeiculoBO.Add(Veiculo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure: the connection is closed first, then the reader if
            ' the DAL call got far enough to return one.
            Me.BDados.FecharConexao()
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        ' Reached only when no exception was raised, so the caller gets either the full list or an
        ' exception.
        Return colVeiculoBO
    End Function

    ''' <summary>
    ''' Define o método que será responsável por consultar os registros do Sistema.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As VeiculoBO

        ' Rejects the call only when both keys are empty; for example CdPessoaUsuaria = 0 with
        ' CdVeiculo = "ABC" passes, while 0 with "" throws before any connection is opened.
        If CdPessoaUsuaria = Nothing And CdVeiculo = String.Empty Then
            Throw New Exception("Erro na consulta da Veiculo, não foi informado o código para pesquisa")
        End If

        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Dim drLeitor As Data.Common.DbDataReader
        Dim VeiculoBO As VeiculoBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Com CURSOR
            drLeitor = _VeiculoDAL._obter(Me.BDados, CdPessoaUsuaria, CdVeiculo)
            ' Only the first row is read; if the DAL returns no row, VeiculoBO stays Nothing and
            ' Nothing is returned.
            If drLeitor.Read() Then

                Dim Veiculo As New VeiculoBO(Me.BDados)
                With Veiculo
                    If Not IsDBNull(drLeitor("Cd_Cliente")) Then
                        .CdCliente = drLeitor("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_Veiculo")) Then
                        .CdVeiculo = drLeitor("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_SituacaoCredito")) Then
                        .DsSituacaoCredito = drLeitor("Ds_SituacaoCredito")
                    Else
                        .DsSituacaoCredito = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Fl_AbastecerSomento1VezDia")) Then
                        .FlAbastecerSomento1VezDia = drLeitor("Fl_AbastecerSomento1VezDia")
                    Else
                        .FlAbastecerSomento1VezDia = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Ic_Sincronizado")) Then
                        .IcSincronizado = drLeitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cor")) Then
                        .NmCor = drLeitor("Nm_Cor")
                    Else
                        .NmCor = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_IdCliente")) Then
                        .NmIdCliente = drLeitor("Nm_IdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_InfFreAba")) Then
                        .NmInfFreAba = drLeitor("Nm_InfFreAba")
                    Else
                        .NmInfFreAba = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_Marca")) Then
                        .NmMarca = drLeitor("Nm_Marca")
                    Else
                        .NmMarca = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("No_SituacaoCredito")) Then
                        .NoSituacaoCredito = drLeitor("No_SituacaoCredito")
                    Else
                        .NoSituacaoCredito = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Tx_DesPag")) Then
                        .TxDesPag = drLeitor("Tx_DesPag")
                    Else
                        .TxDesPag = 0
                    End If

                    If Not IsDBNull(drLeitor("Vl_Limite")) Then
                        .VlLimite = drLeitor("Vl_Limite")
                    Else
                        .VlLimite = 0
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cliente")) Then
                        .NmCliente = drLeitor("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_Situacao")) Then
                        .DsSituacao = drLeitor("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Cd_CentroDeCustoCliente")) Then
                        .CdCentroDeCustoCliente = drLeitor("Cd_CentroDeCustoCliente")
                    Else
                        .CdCentroDeCustoCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("No_CheckSum")) Then
                        .NoCheckSum = drLeitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Assigned only after all columns are copied, so a failure in the middle returns
                ' no partly filled object.
                VeiculoBO = Veiculo
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        Return VeiculoBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing BDados, so it can run inside a
    ''' caller's open connection or transaction; the caller must have opened the connection first.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = Nothing, _
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                              Optional ByVal CdVeiculo As String = "", _
                              Optional ByVal NoSituacaoCredito As Integer = Nothing,
                              Optional ByVal NmCliente As String = "") As List(Of VeiculoBO)

        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Dim drLeitor As Data.Common.DbDataReader = Nothing
        Dim colVeiculoBO As New List(Of VeiculoBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Com CURSOR
            drLeitor = _VeiculoDAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, CdVeiculo, NoSituacaoCredito, NmCliente)
            ' The column mapping here must stay in step with Consultar and the two Obter methods,
            ' since all four build VeiculoBO from the same columns.
            While drLeitor.Read()

                Dim Veiculo As New VeiculoBO(Me.BDados)
                With Veiculo
                    If Not IsDBNull(drLeitor("Cd_Cliente")) Then
                        .CdCliente = drLeitor("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_Veiculo")) Then
                        .CdVeiculo = drLeitor("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_SituacaoCredito")) Then
                        .DsSituacaoCredito = drLeitor("Ds_SituacaoCredito")
                    Else
                        .DsSituacaoCredito = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Fl_AbastecerSomento1VezDia")) Then
                        .FlAbastecerSomento1VezDia = drLeitor("Fl_AbastecerSomento1VezDia")
                    Else
                        .FlAbastecerSomento1VezDia = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Ic_Sincronizado")) Then
                        .IcSincronizado = drLeitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cor")) Then
                        .NmCor = drLeitor("Nm_Cor")
                    Else
                        .NmCor = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_IdCliente")) Then
                        .NmIdCliente = drLeitor("Nm_IdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_InfFreAba")) Then
                        .NmInfFreAba = drLeitor("Nm_InfFreAba")
                    Else
                        .NmInfFreAba = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_Marca")) Then
                        .NmMarca = drLeitor("Nm_Marca")
                    Else
                        .NmMarca = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("No_SituacaoCredito")) Then
                        .NoSituacaoCredito = drLeitor("No_SituacaoCredito")
                    Else
                        .NoSituacaoCredito = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Tx_DesPag")) Then
                        .TxDesPag = drLeitor("Tx_DesPag")
                    Else
                        .TxDesPag = 0
                    End If

                    If Not IsDBNull(drLeitor("Vl_Limite")) Then
                        .VlLimite = drLeitor("Vl_Limite")
                    Else
                        .VlLimite = 0
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cliente")) Then
                        .NmCliente = drLeitor("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_Situacao")) Then
                        .DsSituacao = drLeitor("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Cd_CentroDeCustoCliente")) Then
                        .CdCentroDeCustoCliente = drLeitor("Cd_CentroDeCustoCliente")
                    Else
                        .CdCentroDeCustoCliente = Nothing
                    End If


                    If Not IsDBNull(drLeitor("No_CheckSum")) Then
                        .NoCheckSum = drLeitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                colVeiculoBO.Add(Veiculo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller that owns
            ' it.
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        Return colVeiculoBO
    End Function

    ''' <summary>
    ''' Same guard and single-row mapping as Obter, but the connection must already be open and is
    ''' left open on return.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As VeiculoBO

        If CdPessoaUsuaria = Nothing And CdVeiculo = String.Empty Then
            Throw New Exception("Erro na consulta da Veiculo, não foi informado o código para pesquisa")
        End If

        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Dim drLeitor As Data.Common.DbDataReader
        Dim VeiculoBO As VeiculoBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Com CURSOR
            drLeitor = _VeiculoDAL._obter(Me.BDados, CdPessoaUsuaria, CdVeiculo)
            ' No matching row yields Nothing, as in Obter.
            If drLeitor.Read() Then

                Dim Veiculo As New VeiculoBO(Me.BDados)
                With Veiculo
                    If Not IsDBNull(drLeitor("Cd_Cliente")) Then
                        .CdCliente = drLeitor("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Cd_Veiculo")) Then
                        .CdVeiculo = drLeitor("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_SituacaoCredito")) Then
                        .DsSituacaoCredito = drLeitor("Ds_SituacaoCredito")
                    Else
                        .DsSituacaoCredito = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Fl_AbastecerSomento1VezDia")) Then
                        .FlAbastecerSomento1VezDia = drLeitor("Fl_AbastecerSomento1VezDia")
                    Else
                        .FlAbastecerSomento1VezDia = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Ic_Sincronizado")) Then
                        .IcSincronizado = drLeitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cor")) Then
                        .NmCor = drLeitor("Nm_Cor")
                    Else
                        .NmCor = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_IdCliente")) Then
                        .NmIdCliente = drLeitor("Nm_IdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_InfFreAba")) Then
                        .NmInfFreAba = drLeitor("Nm_InfFreAba")
                    Else
                        .NmInfFreAba = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Nm_Marca")) Then
                        .NmMarca = drLeitor("Nm_Marca")
                    Else
                        .NmMarca = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("No_SituacaoCredito")) Then
                        .NoSituacaoCredito = drLeitor("No_SituacaoCredito")
                    Else
                        .NoSituacaoCredito = Nothing
                    End If

                    If Not IsDBNull(drLeitor("Tx_DesPag")) Then
                        .TxDesPag = drLeitor("Tx_DesPag")
                    Else
                        .TxDesPag = 0
                    End If

                    If Not IsDBNull(drLeitor("Vl_Limite")) Then
                        .VlLimite = drLeitor("Vl_Limite")
                    Else
                        .VlLimite = 0
                    End If

                    If Not IsDBNull(drLeitor("Nm_Cliente")) Then
                        .NmCliente = drLeitor("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Ds_Situacao")) Then
                        .DsSituacao = drLeitor("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If Not IsDBNull(drLeitor("Cd_CentroDeCustoCliente")) Then
                        .CdCentroDeCustoCliente = drLeitor("Cd_CentroDeCustoCliente")
                    Else
                        .CdCentroDeCustoCliente = Nothing
                    End If

                    If Not IsDBNull(drLeitor("No_CheckSum")) Then
                        .NoCheckSum = drLeitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                VeiculoBO = Veiculo
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes just the reader, leaving BDados as the caller left it.
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        Return VeiculoBO

    End Function

    ''' <summary>
    ''' Define o método que será responsável por salvar os registros do Sistema.
    ''' </summary>
    Public Sub Salvar(ByRef VeiculoBO As List(Of VeiculoBO))
        ' Saves a list in one transaction; only items flagged as updated are written.
        Try
            Me.BDados.AbrirConexao()

            ' Saving is checked against the "Alterar" permission, the same one used by Alterar and
            ' Novo.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the scope is created so that the connection is opened again while the
            ' new transaction is the ambient one.
            Me.BDados.FecharConexao()

            ' RequiresNew starts its own transaction even if the caller is already inside one, so
            ' this batch commits or rolls back independently of it.
            Using Inclusao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                'Se for usar por este estilo não usar o transaction que esta acima. Teremos problema
                For Each VeiculoBO_ As VeiculoBO In VeiculoBO
                    ' Items with FoiAtualizado False are skipped entirely and are not bound to
                    ' BDados.
                    If VeiculoBO_.FoiAtualizado Then
                        ' Binds each item to this instance's BDados before _salvar, so every write
                        ' goes through the connection opened inside the scope.
                        VeiculoBO_.DefinirBDados(Me.BDados)
                        VeiculoBO_._salvar()
                    End If
                Next

                ' Marks the scope for commit; if any _salvar throws, this line is skipped and
                ' disposing the scope rolls back every item already written.
                Inclusao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the batch committed or not; the exception from Catch
            ' still reaches the caller.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save in its own transaction; unlike the list overload it does not check
    ''' FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef VeiculoBO As VeiculoBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using Inclusao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                VeiculoBO.DefinirBDados(Me.BDados)
                VeiculoBO._salvar()

                Inclusao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Faz a criação de um novo objeto do tipo VeiculoBO/>.
    ''' </summary>
    ''' <returns>Retorna um objeto do tipo VeiculoBO/></returns>
    Public Function Novo() As VeiculoBO
        ' Returns an empty VeiculoBO bound to BDados after checking the "Alterar" permission; no
        ' row is written here.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Return inside Try still runs Finally, so the connection is closed before the
            ' caller gets the object.
            Return New VeiculoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#Region "Métodos de negócio"

    ''' <summary>
    ''' Define o método que será responsável por incluir os registros do sistema.
    ''' </summary>
    Public Function Incluir(ByRef Veiculo As VeiculoBO) As Integer
        ' Inserts one record and returns the Integer produced by _incluir; unlike Salvar it opens
        ' no TransactionScope.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Veiculo.DefinirBDados(Me.BDados)
            ' The connection stays open while _incluir runs and is closed by Finally after the
            ' value is returned.
            Return Veiculo._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Define o método que será responsável por alterar os registros do sistema.
    ''' </summary>
    Public Sub Alterar(ByRef Veiculo As VeiculoBO)
        ' Updates one record through _alterar on the connection opened here, without a
        ' TransactionScope.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Veiculo.DefinirBDados(Me.BDados)
            Veiculo._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Define o método que será responsável por excluir os registros do sistema.
    ''' </summary>
    Public Sub Excluir(ByRef VeiculoBO As List(Of VeiculoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list, with no FoiAtualizado filter, inside one new
        ' transaction, so either all deletes commit or none do.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Inclusao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                'Se for usar por este estilo não usar o transaction que esta acima. Teremos problema
                For Each Veiculo As VeiculoBO In VeiculoBO
                    ' Each item is bound to BDados before _excluir so the deletes run on the
                    ' connection opened inside the scope.
                    Veiculo.DefinirBDados(Me.BDados)
                    Veiculo._excluir()
                Next

                ' Skipped if any _excluir throws, and then disposing the scope rolls back the
                ' deletes already made.
                Inclusao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Define o método que será responsável por excluir os registros do sistema.
    ''' </summary>
    Public Sub Excluir(ByRef VeiculoBO As VeiculoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete using the same check, close, reopen-in-scope and Complete sequence as
        ' the list overload.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Inclusao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                VeiculoBO.DefinirBDados(Me.BDados)
                VeiculoBO._excluir()

                Inclusao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Grants True for the five operation names listed and throws ErroGenericoException for any
    ''' other name; the callers' own "not permitted" throws run only if this returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Assigning the function name sets the return value; False stays only if no case below
        ' changes it.
        _acessoPermitido = False
        ' Contexto._obterUsuario runs first with the stored user and BDados, so any exception it
        ' raises stops the check before the name is looked at; BDados must already be open.
        With Contexto._obterUsuario(Me.usuarioVO, BDados)
            ' Names are matched exactly and case-sensitively, so "consultar" in lowercase falls
            ' into Case Else and throws.
            Select Case dsMetodo
                Case "Consultar"
                    _acessoPermitido = True
                Case "Incluir"
                    _acessoPermitido = True
                Case "Alterar"
                    _acessoPermitido = True
                Case "Excluir"
                    _acessoPermitido = True
                Case "Impremir"
                    _acessoPermitido = True
                Case Else
                    ' The message joins the name with the support text, so an unknown name such as
                    ' "Listar" appears inside the exception text.
                    Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
            End Select
        End With
    End Function

    ''' <summary>
    ''' Opens BDados around the Friend version and closes it in Finally; the CdPessoa argument is
    ''' passed as the Friend method's CdCliente.
    ''' </summary>
    Public Sub AtualizarClienteNoVeiculo(ByVal CdPessoaUsuaria As Integer, ByVal CdPessoa As Integer, ByVal CdVeiculo As String)
        Try
            Me.BDados.AbrirConexao()
            _atualizarClienteNoVeiculo(CdPessoaUsuaria, CdPessoa, CdVeiculo)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Assumes BDados is open; the three values go straight to the DAL in the order user, client,
    ''' vehicle.
    ''' </summary>
    Friend Sub _atualizarClienteNoVeiculo(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdVeiculo As String)
        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        _VeiculoDAL._atualizarClienteNoVeiculo(Me.BDados, CdPessoaUsuaria, CdCliente, CdVeiculo)
    End Sub

    ''' <summary>
    ''' Passes the query straight to the DAL on the caller's open connection and returns its Boolean
    ''' unchanged.
    ''' </summary>
    Friend Function _existe(ByVal CdPessoaUsuaria As Integer, ByVal CdVeiculo As String) As Boolean
        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Return _VeiculoDAL._existe(Me.BDados, CdPessoaUsuaria, CdVeiculo)
    End Function

    ''' <summary>
    ''' Returns the DAL's Decimal as is, for the given user, client, vehicle and product; the
    ''' connection must already be open.
    ''' </summary>
    Friend Function _consultarQtPermitidaPorCentroDeCusto(ByVal CdPessoaUsuaria As Integer,
                                                          ByVal CdCliente As Integer,
                                                          ByVal CdVeiculo As String,
                                                          ByVal CdProduto As Integer) As Decimal
        Dim _VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Return _VeiculoDAL._consultarQtPermitidaPorCentroDeCusto(Me.BDados, CdPessoaUsuaria, CdCliente, CdVeiculo, CdProduto)
    End Function

#End Region

#Region "Eventos"

#Region "Atualização da caixa de andamento"
    ''' <summary>
    ''' Carries a progress text to subscribers.
    ''' </summary>
    Public Event AndamentoVeiculo(ByVal DsAndamento As String)
#End Region

#End Region
End Class
