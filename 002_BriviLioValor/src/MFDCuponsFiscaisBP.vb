' Moves fiscal-printer data through three stages: an Access file read with OleDb, the MFD staging
' records reached through the DAL factory, and the store's receipts, items, payments and daily
' closings saved through their own BOs. ImportacaoDeMFD fills the staging records and
' ProcessarImportacaoMFD reads them back. Processing never opens the Access file; it reads only
' through the MFD DALs on BDados, so it works on whatever the last import left stored. One
' BancoDeDados, held in _BDados, is shared by every DAL call, every BO built here and every
' related BP. Progress reaches listeners only through DsAndamentoImpotacao ticks.
Imports BriviLio.Valor.Comum
Imports System.Data.OleDb
Imports System.Transactions
''' <summary>
''' Business process for the receipts read from a fiscal printer's memory (MFD). It queries and
''' edits the stored receipts, imports the memory tables from an Access file, and turns the imported
''' rows into the store's receipts, items, payments and daily closings. Public methods open and
''' close BDados themselves, while the Friend and processing methods work on a connection the caller
''' already opened.
''' </summary>
Public Class MFDCuponsFiscaisBP

    ''' <summary>
    ''' Assigned only by the constructors and never replaced afterwards. The same instance reaches
    ''' every DAL call, every BO built here and every related BP, so a single AbrirConexao serves
    ''' all of them until the matching FecharConexao.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Kept only to be handed on. The permission check passes it to Contexto._obterUsuario, and
    ''' each related BP helper passes it to the BP it builds.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Construtores"

    Public Sub New()
        ' The parameterless constructor always throws, so every instance has to be built with a
        ' system module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDCuponsFiscaisBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Both parameters are ByRef, but neither is reassigned, so the caller's variables come back
    ''' unchanged. The module value only chooses which BancoDeDados is built, and nothing else in
    ''' the class reads it later.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument. For any module not listed here, _BDados stays Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CRM
                ' Each branch passes its own module constant with the same empty second argument.
                ' For a listed module, the object built is therefore the same one a single call
                ' with NoModuloSistema would give.
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")
            Case Enumerador.ModuloSistema.FinanceiroDeCustoFixo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FinanceiroDeCustoFixo, "")
            Case Enumerador.ModuloSistema.FinanceiroDeCustoVariavel01
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FinanceiroDeCustoVariavel01, "")
            Case Enumerador.ModuloSistema.FinanceiroDeCustoVariavel02
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FinanceiroDeCustoVariavel02, "")
            Case Enumerador.ModuloSistema.FinanceiroDeCustoVariavel03
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FinanceiroDeCustoVariavel03, "")
            Case Enumerador.ModuloSistema.RHPonto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RHPonto, "")
            Case Enumerador.ModuloSistema.TransporteDeCarga
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TransporteDeCarga, "")
            Case Enumerador.ModuloSistema.TransporteDePassageiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TransporteDePassageiro, "")
            Case Enumerador.ModuloSistema.RHFolhaDePagamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RHFolhaDePagamento, "")
            Case Enumerador.ModuloSistema.FSIContabilidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FSIContabilidade, "")
        End Select
        ' The user is stored whether or not a BancoDeDados was built. With an unlisted module, the
        ' first method that touches BDados meets Nothing and throws a NullReferenceException.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares an existing BancoDeDados instead of creating one, so both objects work on the same
    ''' connection. The related-BP helpers below build their BPs in this same way.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Nothing is opened here. The object starts in whatever connection state the caller's
        ' BancoDeDados is in, and the Friend and processing methods depend on that state being
        ' open.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every member reads the connection through this property rather than the field, so all of
    ''' them see whichever BancoDeDados the constructor chose. It has no setter, so that binding
    ''' can't change after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido and by the related BP helpers. Like BDados, it can't be reassigned
    ''' from outside the class.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos Públicos"

    Public Event AndamentoMFDCuponsFiscais(ByVal DsAndamento As String)

#End Region

#Region "Métodos CRUD"

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns the stored MFD receipts for contCOO and opens and closes BDados itself. An empty
    ''' list, not Nothing, comes back when no row matches. 0 is the default and is passed to the DAL
    ''' like any other value.
    ''' </summary>
    Public Function Consultar(Optional ByVal contCOO As Integer = 0) As List(Of MFDCuponsFiscaisBO)
        ' A new DAL object comes from the factory on each call. None is cached in a field, so the
        ' public, Friend and processing methods never share DAL state.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        ' Starts as Nothing so the Finally can tell whether the DAL call was reached. A failure in
        ' AbrirConexao or in the permission check leaves it Nothing, and then only the connection
        ' is closed.
        Dim RD As Data.Common.DbDataReader = Nothing
        Dim MFDCuponsFiscais As New List(Of MFDCuponsFiscaisBO)

        Try
            ' Opened before the permission check, because _acessoPermitido looks the user up
            ' through BDados.
            BDados.AbrirConexao()

            'Verificando se o Usuario tem direito de Consultar
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The value reaches the DAL as given. Any filtering by contCOO, including what 0
            ' selects, happens there and not in this class.
            RD = IMFDCuponsFiscaisDAL._consultar(BDados, contCOO)

            ' Rows are mapped in the order the DAL returns them, and Add keeps that order in the
            ' returned list.
            Do While RD.Read()

                Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)

                With MFDCuponsFiscaisBO

                    ' Null columns become Nothing for value fields and String.Empty for text
                    ' fields. Every copy loop in this class follows the same rule.
                    If RD.Item("Cancelado") IsNot DBNull.Value Then
                        ' RD.Item gives an Object that is converted to the property type on
                        ' assignment. A value of an incompatible type throws InvalidCastException.
                        ' That stops the loop, skips the remaining rows and leaves through the
                        ' Catch, so no partial list is returned.
                        .Cancelado = RD.Item("Cancelado")
                    Else
                        .Cancelado = Nothing
                    End If


                    If RD.Item("CNPJ_CPFConsumidor") IsNot DBNull.Value Then
                        .CNPJCPFConsumidor = RD.Item("CNPJ_CPFConsumidor")
                    Else
                        .CNPJCPFConsumidor = String.Empty
                    End If


                    If RD.Item("contCCF") IsNot DBNull.Value Then
                        .contCCF = RD.Item("contCCF")
                    Else
                        .contCCF = Nothing
                    End If


                    ' The key read back here is the stored contCOO. If the property is numeric, a
                    ' null column gives 0, the same value that Obter and _obter refuse as not
                    ' informed.
                    If RD.Item("contCOO") IsNot DBNull.Value Then
                        .contCOO = RD.Item("contCOO")
                    Else
                        .contCOO = Nothing
                    End If


                    If RD.Item("contCRZ") IsNot DBNull.Value Then
                        .contCRZ = RD.Item("contCRZ")
                    Else
                        .contCRZ = Nothing
                    End If


                    If RD.Item("CupomAdicional") IsNot DBNull.Value Then
                        .CupomAdicional = RD.Item("CupomAdicional")
                    Else
                        .CupomAdicional = Nothing
                    End If


                    If RD.Item("DescontoISSDesabilitado") IsNot DBNull.Value Then
                        .DescontoISSDesabilitado = RD.Item("DescontoISSDesabilitado")
                    Else
                        .DescontoISSDesabilitado = Nothing
                    End If


                    If RD.Item("Endereco") IsNot DBNull.Value Then
                        .Endereco = RD.Item("Endereco")
                    Else
                        .Endereco = String.Empty
                    End If


                    ' Time values are copied exactly as the DAL returns them. Nothing is truncated
                    ' or reformatted on the way out.
                    If RD.Item("HoraInicio") IsNot DBNull.Value Then
                        .HoraInicio = RD.Item("HoraInicio")
                    Else
                        .HoraInicio = Nothing
                    End If


                    If RD.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = RD.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If RD.Item("Nome") IsNot DBNull.Value Then
                        .Nome = RD.Item("Nome")
                    Else
                        .Nome = String.Empty
                    End If


                    ' SomaPgto, SubTotal, Total, Troco and the two adjustment values are copied
                    ' one by one. No total is recomputed here or checked against the others.
                    If RD.Item("SomaPgto") IsNot DBNull.Value Then
                        .SomaPgto = RD.Item("SomaPgto")
                    Else
                        .SomaPgto = Nothing
                    End If


                    If RD.Item("SubTotal") IsNot DBNull.Value Then
                        .SubTotal = RD.Item("SubTotal")
                    Else
                        .SubTotal = Nothing
                    End If


                    If RD.Item("TextoSuplementar") IsNot DBNull.Value Then
                        .TextoSuplementar = RD.Item("TextoSuplementar")
                    Else
                        .TextoSuplementar = String.Empty
                    End If


                    If RD.Item("Total") IsNot DBNull.Value Then
                        .Total = RD.Item("Total")
                    Else
                        .Total = Nothing
                    End If


                    If RD.Item("Troco") IsNot DBNull.Value Then
                        .Troco = RD.Item("Troco")
                    Else
                        .Troco = Nothing
                    End If


                    If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                        .ValorAcrescimo = RD.Item("ValorAcrescimo")
                    Else
                        .ValorAcrescimo = Nothing
                    End If


                    If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                        .ValorDesconto = RD.Item("ValorDesconto")
                    Else
                        .ValorDesconto = Nothing
                    End If


                    If RD.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = RD.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' Each row gets its own BO bound to BDados, and the BOs keep that reference after
                ' the connection is closed in Finally.
                MFDCuponsFiscais.Add(MFDCuponsFiscaisBO)

            Loop

        Catch ex As Exception
            ' The Catch only passes the exception on, but the Finally below still runs first. The
            ' connection and the reader are therefore closed before the caller sees the error.
            Throw ex
        Finally
            ' Runs on every exit, including a failed permission check, so the connection opened
            ' above is closed either way.
            BDados.FecharConexao()
            ' The connection is closed before the reader. RD is still Nothing when the failure
            ' came before the DAL call, and then only FecharConexao runs.
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' Reached only when nothing escaped the Try, so a partly filled list is never returned.
        Return MFDCuponsFiscais
    End Function

    ''' <summary>
    ''' Returns the single receipt for contCOO, or Nothing when the DAL returns no row. contCOO is
    ''' ByRef but is not changed here.
    ''' </summary>
    Public Function Obter(ByRef contCOO As Integer) As MFDCuponsFiscaisBO

        'Validando o parametro obrigatório CONTCOO
        If contCOO = Nothing Then
            ' For an Integer, Nothing equals 0, so contCOO 0 is rejected as "not informed" before
            ' any connection is opened.
            Throw New Exception("Erro na consulta da MFDCuponsFiscais, não foi informado o código para pesquisa")
        End If


        ' The DAL is fetched only after the contCOO check has passed. A rejected call never
        ' reaches the factory or the connection.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        Dim RD As Data.Common.DbDataReader
        ' Stays Nothing unless the first Read succeeds. That Nothing is how a caller learns that
        ' no receipt matched.
        Dim MFDCuponsFiscais As MFDCuponsFiscaisBO = Nothing

        Try
            BDados.AbrirConexao()

            'Verificando se o Usuario tem direito de Consultar
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The DAL's _obter is asked for the row, not its _consultar. Choosing the single row
            ' is the DAL's query; this code just takes the first row it gets.
            RD = IMFDCuponsFiscaisDAL._obter(BDados, contCOO)

            ' A single Read, not a loop, so any further rows from the DAL are ignored.
            If RD.Read Then

                ' Built on BDados like the Consultar rows. The returned BO therefore refers to a
                ' connection that this method has already closed by the time the caller receives
                ' it.
                Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)

                With MFDCuponsFiscaisBO

                    If RD.Item("Cancelado") IsNot DBNull.Value Then
                        .Cancelado = RD.Item("Cancelado")
                    Else
                        .Cancelado = Nothing
                    End If


                    If RD.Item("CNPJ_CPFConsumidor") IsNot DBNull.Value Then
                        .CNPJCPFConsumidor = RD.Item("CNPJ_CPFConsumidor")
                    Else
                        .CNPJCPFConsumidor = String.Empty
                    End If


                    If RD.Item("contCCF") IsNot DBNull.Value Then
                        .contCCF = RD.Item("contCCF")
                    Else
                        .contCCF = Nothing
                    End If


                    If RD.Item("contCOO") IsNot DBNull.Value Then
                        .contCOO = RD.Item("contCOO")
                    Else
                        .contCOO = Nothing
                    End If


                    If RD.Item("contCRZ") IsNot DBNull.Value Then
                        .contCRZ = RD.Item("contCRZ")
                    Else
                        .contCRZ = Nothing
                    End If


                    If RD.Item("CupomAdicional") IsNot DBNull.Value Then
                        .CupomAdicional = RD.Item("CupomAdicional")
                    Else
                        .CupomAdicional = Nothing
                    End If


                    If RD.Item("DescontoISSDesabilitado") IsNot DBNull.Value Then
                        .DescontoISSDesabilitado = RD.Item("DescontoISSDesabilitado")
                    Else
                        .DescontoISSDesabilitado = Nothing
                    End If


                    If RD.Item("Endereco") IsNot DBNull.Value Then
                        .Endereco = RD.Item("Endereco")
                    Else
                        .Endereco = String.Empty
                    End If


                    If RD.Item("HoraInicio") IsNot DBNull.Value Then
                        .HoraInicio = RD.Item("HoraInicio")
                    Else
                        .HoraInicio = Nothing
                    End If


                    If RD.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = RD.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If RD.Item("Nome") IsNot DBNull.Value Then
                        .Nome = RD.Item("Nome")
                    Else
                        .Nome = String.Empty
                    End If


                    If RD.Item("SomaPgto") IsNot DBNull.Value Then
                        .SomaPgto = RD.Item("SomaPgto")
                    Else
                        .SomaPgto = Nothing
                    End If


                    If RD.Item("SubTotal") IsNot DBNull.Value Then
                        .SubTotal = RD.Item("SubTotal")
                    Else
                        .SubTotal = Nothing
                    End If


                    If RD.Item("TextoSuplementar") IsNot DBNull.Value Then
                        .TextoSuplementar = RD.Item("TextoSuplementar")
                    Else
                        .TextoSuplementar = String.Empty
                    End If


                    If RD.Item("Total") IsNot DBNull.Value Then
                        .Total = RD.Item("Total")
                    Else
                        .Total = Nothing
                    End If


                    If RD.Item("Troco") IsNot DBNull.Value Then
                        .Troco = RD.Item("Troco")
                    Else
                        .Troco = Nothing
                    End If


                    If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                        .ValorAcrescimo = RD.Item("ValorAcrescimo")
                    Else
                        .ValorAcrescimo = Nothing
                    End If


                    If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                        .ValorDesconto = RD.Item("ValorDesconto")
                    Else
                        .ValorDesconto = Nothing
                    End If


                    If RD.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = RD.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' The result variable is set only here, after every field has been copied. A
                ' conversion failure part way through therefore never yields a half-filled BO.
                MFDCuponsFiscais = MFDCuponsFiscaisBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Same close order as Consultar: the connection first, then the reader.
            BDados.FecharConexao()
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' Gives the BO or Nothing. A DAL failure or a failed conversion comes out as an exception
        ' instead.
        Return MFDCuponsFiscais

    End Function

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Same mapping as Consultar, but BDados is left as it was found: the caller has to have it
    ''' open already, and it is not closed here. The permission check still runs.
    ''' </summary>
    Friend Function _consultar(Optional ByVal contCOO As Integer = 0) As List(Of MFDCuponsFiscaisBO)
        ' Same factory call as Consultar; only the connection handling differs.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        Dim RD As Data.Common.DbDataReader = Nothing
        Dim MFDCuponsFiscais As New List(Of MFDCuponsFiscaisBO)

        ' There is no AbrirConexao here, so this must be called between the caller's AbrirConexao
        ' and FecharConexao. The permission check also looks the user up through that same open
        ' connection.
        Try
            'Verificando se o Usuario tem direito de Consultar
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Passing 0, the default, reaches the DAL in the same way as in Consultar.
            RD = IMFDCuponsFiscaisDAL._consultar(BDados, contCOO)

            Do While RD.Read()

                Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)

                With MFDCuponsFiscaisBO

                    If RD.Item("Cancelado") IsNot DBNull.Value Then
                        .Cancelado = RD.Item("Cancelado")
                    Else
                        .Cancelado = Nothing
                    End If


                    If RD.Item("CNPJ_CPFConsumidor") IsNot DBNull.Value Then
                        .CNPJCPFConsumidor = RD.Item("CNPJ_CPFConsumidor")
                    Else
                        .CNPJCPFConsumidor = String.Empty
                    End If


                    If RD.Item("contCCF") IsNot DBNull.Value Then
                        .contCCF = RD.Item("contCCF")
                    Else
                        .contCCF = Nothing
                    End If


                    If RD.Item("contCOO") IsNot DBNull.Value Then
                        .contCOO = RD.Item("contCOO")
                    Else
                        .contCOO = Nothing
                    End If


                    If RD.Item("contCRZ") IsNot DBNull.Value Then
                        .contCRZ = RD.Item("contCRZ")
                    Else
                        .contCRZ = Nothing
                    End If


                    If RD.Item("CupomAdicional") IsNot DBNull.Value Then
                        .CupomAdicional = RD.Item("CupomAdicional")
                    Else
                        .CupomAdicional = Nothing
                    End If


                    If RD.Item("DescontoISSDesabilitado") IsNot DBNull.Value Then
                        .DescontoISSDesabilitado = RD.Item("DescontoISSDesabilitado")
                    Else
                        .DescontoISSDesabilitado = Nothing
                    End If


                    If RD.Item("Endereco") IsNot DBNull.Value Then
                        .Endereco = RD.Item("Endereco")
                    Else
                        .Endereco = String.Empty
                    End If


                    If RD.Item("HoraInicio") IsNot DBNull.Value Then
                        .HoraInicio = RD.Item("HoraInicio")
                    Else
                        .HoraInicio = Nothing
                    End If


                    If RD.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = RD.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If RD.Item("Nome") IsNot DBNull.Value Then
                        .Nome = RD.Item("Nome")
                    Else
                        .Nome = String.Empty
                    End If


                    If RD.Item("SomaPgto") IsNot DBNull.Value Then
                        .SomaPgto = RD.Item("SomaPgto")
                    Else
                        .SomaPgto = Nothing
                    End If


                    If RD.Item("SubTotal") IsNot DBNull.Value Then
                        .SubTotal = RD.Item("SubTotal")
                    Else
                        .SubTotal = Nothing
                    End If


                    If RD.Item("TextoSuplementar") IsNot DBNull.Value Then
                        .TextoSuplementar = RD.Item("TextoSuplementar")
                    Else
                        .TextoSuplementar = String.Empty
                    End If


                    If RD.Item("Total") IsNot DBNull.Value Then
                        .Total = RD.Item("Total")
                    Else
                        .Total = Nothing
                    End If


                    If RD.Item("Troco") IsNot DBNull.Value Then
                        .Troco = RD.Item("Troco")
                    Else
                        .Troco = Nothing
                    End If


                    If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                        .ValorAcrescimo = RD.Item("ValorAcrescimo")
                    Else
                        .ValorAcrescimo = Nothing
                    End If


                    If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                        .ValorDesconto = RD.Item("ValorDesconto")
                    Else
                        .ValorDesconto = Nothing
                    End If


                    If RD.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = RD.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' These BOs keep the caller's BDados, which is still open when this method
                ' returns.
                MFDCuponsFiscais.Add(MFDCuponsFiscaisBO)

            Loop

        Catch ex As Exception
            ' The exception propagates after the Finally has closed only the reader. The caller's
            ' connection stays open for the caller to close.
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays with the caller.
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' Empty when no row matched, as in Consultar.
        Return MFDCuponsFiscais
    End Function

    ''' <summary>
    ''' Same as Obter but on the caller's open BDados. contCOO 0 is rejected the same way, and
    ''' Nothing is returned when no row comes back.
    ''' </summary>
    Friend Function _obter(ByRef contCOO As Integer) As MFDCuponsFiscaisBO

        'Validando o parametro obrigatório CONTCOO
        If contCOO = Nothing Then
            Throw New Exception("Erro na consulta da MFDCuponsFiscais, não foi informado o código para pesquisa")
        End If


        ' Reached only when contCOO is not 0; the rejection above happens before any DAL exists.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        Dim RD As Data.Common.DbDataReader
        Dim MFDCuponsFiscais As MFDCuponsFiscaisBO = Nothing

        Try
            'Verificando se o Usuario tem direito de Consultar
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Runs on the caller's open connection, with the same single-row handling as Obter.
            RD = IMFDCuponsFiscaisDAL._obter(BDados, contCOO)

            ' There is only one Read, so any further rows from the DAL are left unread and dropped
            ' when the reader closes.
            If RD.Read Then

                Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)

                With MFDCuponsFiscaisBO

                    If RD.Item("Cancelado") IsNot DBNull.Value Then
                        .Cancelado = RD.Item("Cancelado")
                    Else
                        .Cancelado = Nothing
                    End If


                    If RD.Item("CNPJ_CPFConsumidor") IsNot DBNull.Value Then
                        .CNPJCPFConsumidor = RD.Item("CNPJ_CPFConsumidor")
                    Else
                        .CNPJCPFConsumidor = String.Empty
                    End If


                    If RD.Item("contCCF") IsNot DBNull.Value Then
                        .contCCF = RD.Item("contCCF")
                    Else
                        .contCCF = Nothing
                    End If


                    If RD.Item("contCOO") IsNot DBNull.Value Then
                        .contCOO = RD.Item("contCOO")
                    Else
                        .contCOO = Nothing
                    End If


                    If RD.Item("contCRZ") IsNot DBNull.Value Then
                        .contCRZ = RD.Item("contCRZ")
                    Else
                        .contCRZ = Nothing
                    End If


                    If RD.Item("CupomAdicional") IsNot DBNull.Value Then
                        .CupomAdicional = RD.Item("CupomAdicional")
                    Else
                        .CupomAdicional = Nothing
                    End If


                    If RD.Item("DescontoISSDesabilitado") IsNot DBNull.Value Then
                        .DescontoISSDesabilitado = RD.Item("DescontoISSDesabilitado")
                    Else
                        .DescontoISSDesabilitado = Nothing
                    End If


                    If RD.Item("Endereco") IsNot DBNull.Value Then
                        .Endereco = RD.Item("Endereco")
                    Else
                        .Endereco = String.Empty
                    End If


                    If RD.Item("HoraInicio") IsNot DBNull.Value Then
                        .HoraInicio = RD.Item("HoraInicio")
                    Else
                        .HoraInicio = Nothing
                    End If


                    If RD.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = RD.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If RD.Item("Nome") IsNot DBNull.Value Then
                        .Nome = RD.Item("Nome")
                    Else
                        .Nome = String.Empty
                    End If


                    If RD.Item("SomaPgto") IsNot DBNull.Value Then
                        .SomaPgto = RD.Item("SomaPgto")
                    Else
                        .SomaPgto = Nothing
                    End If


                    If RD.Item("SubTotal") IsNot DBNull.Value Then
                        .SubTotal = RD.Item("SubTotal")
                    Else
                        .SubTotal = Nothing
                    End If


                    If RD.Item("TextoSuplementar") IsNot DBNull.Value Then
                        .TextoSuplementar = RD.Item("TextoSuplementar")
                    Else
                        .TextoSuplementar = String.Empty
                    End If


                    If RD.Item("Total") IsNot DBNull.Value Then
                        .Total = RD.Item("Total")
                    Else
                        .Total = Nothing
                    End If


                    If RD.Item("Troco") IsNot DBNull.Value Then
                        .Troco = RD.Item("Troco")
                    Else
                        .Troco = Nothing
                    End If


                    If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                        .ValorAcrescimo = RD.Item("ValorAcrescimo")
                    Else
                        .ValorAcrescimo = Nothing
                    End If


                    If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                        .ValorDesconto = RD.Item("ValorDesconto")
                    Else
                        .ValorDesconto = Nothing
                    End If


                    If RD.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = RD.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' Assigned only after the last field has copied without error.
                MFDCuponsFiscais = MFDCuponsFiscaisBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, and the caller's connection is left open.
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' Nothing when the DAL gave no row.
        Return MFDCuponsFiscais

    End Function

#End Region

#End Region

#Region "Métodos Operacionais"

    ''' <summary>
    ''' Saves only the receipts whose FoiAtualizado() is true, all inside one new transaction. If
    ''' one _salvar throws, Complete is never called and none of the saves in the scope commit. An
    ''' empty list just completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef MFDCuponsFiscaisBO As List(Of MFDCuponsFiscaisBO))
        ' The permission check sits inside this Try. A refused or failed check therefore still
        ' reaches the Finally that closes BDados.
        Try
            'Verificando se o usuário possui direitos de Salvar
            BDados.AbrirConexao()
            ' A refusal throws before the scope is created, so nothing in the list is saved.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The permission check uses its own short open and close, so it runs before and
            ' outside the transaction scope below.
            BDados.FecharConexao()

            ' RequiresNew gives this save its own transaction, independent of one the caller may
            ' hold. A rollback by the caller does not undo it, and its own rollback does not touch
            ' the caller's work.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened after the scope exists, so the connection is opened while the new
                ' transaction is ambient.
                BDados.AbrirConexao()

                ' The list itself is only read. It is not replaced, reordered or emptied, even
                ' though it is passed ByRef.
                For Each MFDCuponsFiscais As MFDCuponsFiscaisBO In MFDCuponsFiscaisBO
                    ' A BO whose FoiAtualizado() is false is neither rebound nor saved, and it
                    ' keeps the BancoDeDados it had. If no BO reports a change, tx.Complete
                    ' commits a scope that holds no writes.
                    If MFDCuponsFiscais.FoiAtualizado() Then
                        ' Each BO is rebound to the connection opened inside this scope before it
                        ' saves.
                        MFDCuponsFiscais.DefinirBDados(BDados)
                        ' If this _salvar throws, the loop stops at that BO. Later BOs are not
                        ' touched, and earlier saves are discarded along with the uncompleted
                        ' scope.
                        MFDCuponsFiscais._salvar()
                    End If
                Next
                'Confirma as alterações no banco de dados
                tx.Complete()
            End Using
        Catch ex As Exception
            ' The exception is passed on as caught. When it was thrown inside the scope, the scope
            ' has already been disposed without Complete by the time execution gets here.
            Throw ex
        Finally
            ' Runs after End Using, so the connection is closed after the scope is disposed. It
            ' also covers a throw from the permission check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the receipt whether or not FoiAtualizado() is true, unlike the list overload, and does
    ''' so in its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO)
        ' Same three phases as the list overload: a short open for the permission check, a close,
        ' and then a new open inside a RequiresNew scope.
        Try
            'Verificando se o usuário possui direitos de Salvar
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closing here lets the reopen below happen inside the new scope, so the save's
            ' connection belongs to that transaction and not to the one used for the check.
            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Rebinding makes the BO write through the connection opened inside the scope,
                ' whatever BancoDeDados it was built with. That covers a BO from Novo, whose
                ' connection was closed before it was returned.
                MFDCuponsFiscaisBO.DefinirBDados(BDados)
                ' If _salvar throws, Complete below is skipped, and End Using disposes the scope
                ' so the write does not commit.
                MFDCuponsFiscaisBO._salvar()

                'Confirma as alterações no banco de dados
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, or the one from the permission check
            ' when that check threw first.
            BDados.FecharConexao()
        End Try
    End Sub

#Region "Métodos CRUD"

    ''' <summary>
    ''' Returns a new receipt BO bound to BDados after checking "Alterar". The connection is closed
    ''' before the caller gets the BO. Salvar, Incluir and Alterar rebind it with DefinirBDados on a
    ''' connection they open.
    ''' </summary>
    Public Function Novo() As MFDCuponsFiscaisBO
        Try
            ' The connection is open only for the permission check. The BO that is returned is
            ' bound to BDados but receives it already closed.
            BDados.AbrirConexao()

            'Verificando se o Usuario tem direito de Alterar
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The Finally below still closes the connection after this value is produced.
            Return New MFDCuponsFiscaisBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one receipt under the "Incluir" permission and returns the Integer from _incluir. No
    ''' TransactionScope is used, so the insert stands or fails on its own.
    ''' </summary>
    Public Function Incluir(ByRef MFDCuponsFiscais As MFDCuponsFiscaisBO) As Integer

        Try
            ' Opened before the permission check, because the check looks the user up through
            ' BDados.
            BDados.AbrirConexao()

            'Verificando se o Usuario tem direito de Incluir
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            'Define o Banco para os objetos BO, para a próxima operação
            Dim Retorno As Integer
            MFDCuponsFiscais.DefinirBDados(BDados)

            ' The Integer comes from the BO's own _incluir. This method passes it back unchanged,
            ' whatever it means there.
            Retorno = MFDCuponsFiscais._incluir()

            ' Returning inside the Try still runs the Finally, so the connection is closed after
            ' the value has been captured.
            Return Retorno

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one receipt under the "Alterar" permission, on a freshly opened connection and with
    ''' no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef MFDCuponsFiscais As MFDCuponsFiscaisBO)

        Try
            ' Opened for both the check and the update, which run on this one connection with no
            ' scope created here. When the caller already holds an ambient transaction, whether
            ' the update joins it depends on how BancoDeDados opens the connection.
            BDados.AbrirConexao()

            'Verificando se o Usuario tem direito de Alterar
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            'Define o Banco para os objetos BO, para a próxima operação
            MFDCuponsFiscais.DefinirBDados(BDados)

            ' A failure here leaves through the Catch, and the Finally still closes the
            ' connection.
            MFDCuponsFiscais._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes all the given receipts in one new transaction under the "Excluir" permission. A
    ''' failure on any one leaves Complete uncalled, so none of the deletes in the scope commit.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef MFDCuponsFiscaisBO As List(Of MFDCuponsFiscaisBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            'Verificando se o Usuario tem direito de Excluir
            BDados.AbrirConexao()
            ' A refusal throws before the scope exists, so no receipt is deleted.
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' With RequiresNew, the deletes commit or roll back on their own, apart from any
            ' transaction the caller holds.
            Using Tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' BOs are deleted in list order. An empty list just completes a scope with no
                ' deletes.
                For Each MFDCuponsFiscais As MFDCuponsFiscaisBO In MFDCuponsFiscaisBO
                    'Define o Banco para os objetos BO, para a próxima operação
                    MFDCuponsFiscais.DefinirBDados(BDados)
                    ' Each BO is rebound to the connection opened inside the scope before its
                    ' delete.
                    MFDCuponsFiscais._excluir()
                Next

                ' Reached only after the last _excluir has returned without throwing.
                Tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, after End Using has disposed it.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one receipt in its own new transaction under the "Excluir" permission. The
    ''' permission check runs on a separate open and close before the scope.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef MFDCuponsFiscaisBO As MFDCuponsFiscaisBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            'Verificando se o Usuario tem direito de Excluir
            BDados.AbrirConexao()
            ' A refusal throws here, before the scope is created, so the receipt is left
            ' untouched.
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that the delete runs on a connection opened under
                ' the new transaction.
                BDados.AbrirConexao()

                'Define o Banco para os objetos BO, para a próxima operação
                MFDCuponsFiscaisBO.DefinirBDados(BDados)
                ' If the delete throws, Tx.Complete is skipped, and disposing the scope at End
                ' Using discards it.
                MFDCuponsFiscaisBO._excluir()

                Tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including a refused permission check.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region


#End Region

#Region "Métodos de Importação/Exportação"

#Region "Propriedades e Variáveis Privadas"

    ''' <summary>
    ''' Every call in this class passes "1" or "0". "1" marks a step or a row, and "0" is raised
    ''' once, when ImportacaoDeMFD completes.
    ''' </summary>
    Public Event DsAndamentoImpotacao(ByVal DsNomeTabela As String)

#Region "BP Relacionadas"
    ''' <summary>
    ''' Each related BP is built on this class's BDados and user, so its work runs on the connection
    ''' this class opened. A new BP is created on every call.
    ''' </summary>
    Private Function _MFDContribuintesPorLeitMFBP() As MFDContribuintesPorLeitMFBP
        Return New MFDContribuintesPorLeitMFBP(BDados, usuarioVO)
    End Function

    Private Function _MFDIdentidadeECFBP() As MFDIdentidadeECFBP
        Return New MFDIdentidadeECFBP(BDados, usuarioVO)
    End Function

    Private Function _MFDItensCadastradosBP() As MFDItensCadastradosBP
        Return New MFDItensCadastradosBP(BDados, usuarioVO)
    End Function

    Private Function _MFDItensPorCupomBP() As MFDItensPorCupomBP
        Return New MFDItensPorCupomBP(BDados, usuarioVO)
    End Function

    Private Function _MFDLeiturasX_ReducoesZBP() As MFDLeiturasX_ReducoesZBP
        Return New MFDLeiturasX_ReducoesZBP(BDados, usuarioVO)
    End Function

    Private Function _MFDAliquotasBP() As MFDAliquotasBP
        Return New MFDAliquotasBP(BDados, usuarioVO)
    End Function

    Private Function _ECFBP() As ECFBP
        Return New ECFBP(BDados, usuarioVO)
    End Function

#End Region

#End Region
#Region "Métodos Privados"
    'Método responsável pela verificação da permissão de acesso das consultas do usuário. 
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        'Negado permitido padrão apenas sobe for definido como Permitido
        Dim Permitido As Boolean = False

        'Procura a permissão do usuário na coleção de permissões do Contexto.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Only these five method names are known, and each one sets Permitido to True. Any other
        ' name throws ErroGenericoException instead of returning False. The user lookup above goes
        ' through BDados, which is why callers open the connection before they call this.
        Select Case dsMetodo

            Case "Consultar"
                Permitido = True

            Case "Incluir"
                Permitido = True

            Case "Alterar"
                Permitido = True

            Case "Excluir"
                Permitido = True

            Case "Imprimir"
                Permitido = True

            Case Else
                ' The message carries the rejected name, so a caller that passes an unknown method
                ' name can see which one was refused.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido
    End Function
#End Region

#Region " Métodos Públicos "

#Region "Métodos Operacionais"

    ''' <summary>
    ''' Replaces the imported copy of the fiscal memory with the contents of the Access file at
    ''' DsCaminhoDaMFD. Every table's _excluir runs before any table is refilled.
    ''' DsAndamentoImpotacao carries "1" for the start and for each imported row, and "0" once all
    ''' seven imports have returned.
    ''' </summary>
    Public Function ImportacaoDeMFD(ByVal DsCaminhoDaMFD As String) As Boolean
        ' Opened inside the Try, so the Finally closes it even if the very first delete throws.
        Try
            BDados.AbrirConexao()

            ' This first "1" comes before anything is cleared. A file with 200 rows across all
            ' seven tables raises 201 "1" events and then one "0".
            RaiseEvent DsAndamentoImpotacao("1")
            ' Nothing here is inside a TransactionScope. If a later step throws, the tables
            ' cleared here and those already refilled stay as the failing step left them, and no
            ' "0" is raised.
            _MFDContribuintesPorLeitMFBP._excluir()
            ' The deletes run in the same table order as the imports below. Each one goes through
            ' its own related BP on the open BDados.
            _MFDIdentidadeECFBP._excluir()
            ' The deletes of the related tables run through BPs built on this BDados, so they use
            ' the connection opened above.
            Me._excluir()
            ' The receipt records are cleared through this class's own private _excluir, not
            ' through a related BP.
            _MFDItensCadastradosBP._excluir()
            _MFDItensPorCupomBP._excluir()
            _MFDAliquotasBP._excluir()
            _MFDLeiturasX_ReducoesZBP._excluir()

            ' Each import opens its own OleDbConnection to the file and closes it before the next
            ' import starts. DsCaminhoDaMFD is passed to each one unchanged.
            _importacaoDeMFDContribuintesPorLeitMF(DsCaminhoDaMFD)
            ' Each import runs to completion before the next one starts. If this one throws, the
            ' contributor rows just imported stay stored, while IdentidadeECF and every table
            ' after it stay empty from the deletes above.
            _importacaoDeMFDIdentidadeECF(DsCaminhoDaMFD)
            ' Receipts come third, after contributors and printer identity and before the items
            ' that belong to receipts.
            _importacaoDeMFDCuponsFiscais(DsCaminhoDaMFD)
            _importacaoDeMFDItensCadastrados(DsCaminhoDaMFD)
            _importacaoDeMFDItensPorCupom(DsCaminhoDaMFD)
            _importacaoDeMFDAliquotas(DsCaminhoDaMFD)
            ' The readings table is imported last. A failure here leaves the six earlier tables
            ' refilled and only this table partly filled.
            _importacaoDeMFDLeiturasX_ReducoesZ(DsCaminhoDaMFD)
            ' Raised only after all seven imports return. A listener can take "0" as the end of a
            ' successful run.
            RaiseEvent DsAndamentoImpotacao("0")
            ' True is the only value returned. Every failure comes out as an exception, never as
            ' False.
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes BDados on every path. Each OleDbConnection to the file has already been
            ' disposed by its own Using.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Turns the imported records into the store's receipts, receipt items, payments and daily
    ''' closings. The four steps share one TransactionScope created with RequiresNew. Complete is
    ''' reached only after the last step, so an exception in any step leaves the scope disposed
    ''' without committing. RequiresNew keeps this work apart from any transaction the caller
    ''' already holds.
    ''' </summary>
    Public Function ProcessarImportacaoMFD(ByVal CdTipoImportacaoVendaECF As Integer)
        ' The Try wraps the whole scope. An exception therefore first leaves End Using, which
        ' disposes the scope without a commit, and then reaches the Catch and the Finally.
        Try


            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened once for all four steps. Every BO they build is constructed on this
                ' BDados, so all writes go through this one connection inside the scope.
                BDados.AbrirConexao()
                ' Receipts go first. The item step totals receipts by person, printer, receipt
                ' number and emission date, and the payment step links payments to receipts by
                ' person, printer and receipt number. Both of those steps therefore run after this
                ' one.
                _processarImportacaoDeCupomFiscal()

                ' CdTipoImportacaoVendaECF reaches only the item query; the other three steps
                ' don't take it.
                _processarImportacaoItemCupomFiscal(CdTipoImportacaoVendaECF)

                ' Runs third. It reads payments through the receipts DAL's _consultarRecebimento,
                ' not through the item DAL the previous step used.
                _processarImportacaoRebimentoERecebimentoCupom()

                ' This is the last step inside the scope. A throw here still leaves the receipts,
                ' items and payments above uncommitted, because Complete comes after it.
                _processarImportacaoReducaoZ()

                ' Unlike ImportacaoDeMFD, processing raises no "0" when it finishes.
                tx.Complete()
            End Using
        Catch ex As Exception
            ' By the time this runs, End Using has already disposed the scope, so nothing from the
            ' four steps has committed.
            Throw ex
        Finally
            ' Closes the connection after the scope is gone, on commit and on failure alike.
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Copies the ContribuintesPorLeitMF table of the Access file into the stored MFD rows, one
    ''' _incluir per row. Text columns fall back to String.Empty and the others to Nothing.
    ''' </summary>
    Private Function _importacaoDeMFDContribuintesPorLeitMF(ByVal DsCaminhoDaMFD As String) As Boolean
        ' Declared before the Try; it is assigned only once the file connection is open and the
        ' query has run.
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            ' The Access path replaces the placeholder CAMINHODOBANCODEDADOS in
            ' Constante.DSCONEXAOMDB. The path is inserted exactly as given, so it has to be
            ' usable as is inside that connection string.
            Using IMFDContribuintesPorLeitMF As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                ' A wrong path or an unreadable file fails here, before any row is read.
                ' ImportacaoDeMFD has already cleared the tables by this point, so they stay
                ' empty.
                IMFDContribuintesPorLeitMF.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from ContribuintesPorLeitMF", IMFDContribuintesPorLeitMF)
                RD = Command.ExecuteReader()
                ' One BO and one insert per row, in the order the file returns them. An empty
                ' table inserts nothing and raises no tick.
                Do While RD.Read()
                    ' Inserting into BDados row by row while this reader is open works because the
                    ' reader sits on the separate OleDbConnection to the file, not on BDados.
                    Dim MFDContribuintesPorLeitMFBO As New MFDContribuintesPorLeitMFBO(BDados)
                    With MFDContribuintesPorLeitMFBO

                        ' RD.Item returns Object, which is converted implicitly to each property's
                        ' type. A value that can't convert throws InvalidCastException and ends
                        ' this table's import at that row.
                        If RD.Item("CNPJ") IsNot DBNull.Value Then
                            ' CNPJ is copied as read. Unlike the consumer document in the receipts
                            ' import, it is not trimmed.
                            .CNPJ = RD.Item("CNPJ")
                        Else
                            .CNPJ = String.Empty
                        End If


                        If RD.Item("CodificacaoGT") IsNot DBNull.Value Then
                            .CodificacaoGT = RD.Item("CodificacaoGT")
                        Else
                            .CodificacaoGT = String.Empty
                        End If


                        If RD.Item("contCOOLeitMF") IsNot DBNull.Value Then
                            .contCOOLeitMF = RD.Item("contCOOLeitMF")
                        Else
                            ' For a value-type property, Nothing stores that type's default (0,
                            ' False, or the minimum date). A null column therefore can't be told
                            ' apart later from a stored zero.
                            .contCOOLeitMF = Nothing
                        End If


                        If RD.Item("contCRO") IsNot DBNull.Value Then
                            .contCRO = RD.Item("contCRO")
                        Else
                            .contCRO = Nothing
                        End If


                        ' Date and time columns from Access go through the same implicit
                        ' conversion into the BO's properties as every other column.
                        If RD.Item("DataHoraProg") IsNot DBNull.Value Then
                            .DataHoraProg = RD.Item("DataHoraProg")
                        Else
                            .DataHoraProg = Nothing
                        End If


                        If RD.Item("HoraInicioLeitMF") IsNot DBNull.Value Then
                            .HoraInicioLeitMF = RD.Item("HoraInicioLeitMF")
                        Else
                            .HoraInicioLeitMF = Nothing
                        End If


                        If RD.Item("HorarioVerao") IsNot DBNull.Value Then
                            .HorarioVerao = RD.Item("HorarioVerao")
                        Else
                            .HorarioVerao = Nothing
                        End If


                        If RD.Item("InscEstadual") IsNot DBNull.Value Then
                            .InscEstadual = RD.Item("InscEstadual")
                        Else
                            .InscEstadual = String.Empty
                        End If


                        If RD.Item("InscMunicipal") IsNot DBNull.Value Then
                            .InscMunicipal = RD.Item("InscMunicipal")
                        Else
                            .InscMunicipal = String.Empty
                        End If


                        ' Ordem is copied as read. No sorting is applied beyond the order the file
                        ' returns rows in.
                        If RD.Item("Ordem") IsNot DBNull.Value Then
                            .Ordem = RD.Item("Ordem")
                        Else
                            .Ordem = Nothing
                        End If


                        If RD.Item("TipoImpressora") IsNot DBNull.Value Then
                            .TipoImpressora = RD.Item("TipoImpressora")
                        Else
                            .TipoImpressora = String.Empty
                        End If


                        If RD.Item("UF") IsNot DBNull.Value Then
                            .UF = RD.Item("UF")
                        Else
                            .UF = String.Empty
                        End If


                        If RD.Item("ValorGT") IsNot DBNull.Value Then
                            .ValorGT = RD.Item("ValorGT")
                        Else
                            .ValorGT = Nothing
                        End If

                    End With
                    ' Each row is inserted as soon as it is read. If a later row throws, the rows
                    ' inserted before it stay, since no transaction covers the import.
                    MFDContribuintesPorLeitMFBO._incluir()
                    ' Raised only after _incluir returns, so each tick stands for a stored row. A
                    ' row that throws raises no tick.
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                ' The explicit Close runs only after the loop finishes. On an exception, disposal
                ' at End Using closes the connection instead.
                IMFDContribuintesPorLeitMF.Close()
            End Using
        Catch ex As Exception
            ' Passes the exception on to ImportacaoDeMFD, whose own Finally closes BDados.
            Throw ex
        End Try
        ' Reached only when every row was read and inserted; any failure leaves the method through
        ' the rethrow instead.
        Return True
    End Function


    ''' <summary>
    ''' Copies IdentidadeECF, one _incluir per row. All four columns are text and fall back to
    ''' String.Empty.
    ''' </summary>
    Private Function _importacaoDeMFDIdentidadeECF(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            ' Built from the same connection-string template and path as the other six imports.
            ' Each import opens a fresh connection to the file.
            Using IMFDIdentidadeECF As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDIdentidadeECF.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from IdentidadeECF", IMFDIdentidadeECF)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    Dim MFDIdentidadeECFBO As New MFDIdentidadeECFBO(BDados)
                    With MFDIdentidadeECFBO

                        If RD.Item("IDNumSerie") IsNot DBNull.Value Then
                            .IDNumSerie = RD.Item("IDNumSerie")
                        Else
                            .IDNumSerie = String.Empty
                        End If


                        If RD.Item("Marca") IsNot DBNull.Value Then
                            .Marca = RD.Item("Marca")
                        Else
                            .Marca = String.Empty
                        End If


                        If RD.Item("Modelo") IsNot DBNull.Value Then
                            .Modelo = RD.Item("Modelo")
                        Else
                            .Modelo = String.Empty
                        End If


                        If RD.Item("Tipo") IsNot DBNull.Value Then
                            .Tipo = RD.Item("Tipo")
                        Else
                            .Tipo = String.Empty
                        End If

                    End With
                    ' Inserted through the BO on BDados while the file reader stays open on its
                    ' own connection.
                    MFDIdentidadeECFBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDIdentidadeECF.Close()
            End Using
        Catch ex As Exception
            ' Rethrows the exception as caught, leaving ImportacaoDeMFD to handle it.
            Throw
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Copies the CuponsFiscais table of the Access file into the stored MFD receipts, one _incluir
    ''' per row.
    ''' </summary>
    Private Function _importacaoDeMFDCuponsFiscais(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            Using IMFDCuponsFiscais As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDCuponsFiscais.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from CuponsFiscais", IMFDCuponsFiscais)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    ' The BO starts bound to BDados, so its _incluir writes through the connection
                    ' that ImportacaoDeMFD opened.
                    Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)
                    ' Ic_Sincronizado and No_CheckSum, which Consultar and Obter read back, are
                    ' not read from the file. The BO keeps whatever values it starts with.
                    With MFDCuponsFiscaisBO

                        ' Cancelado falls back to Nothing, the same as in the read methods.
                        If RD.Item("Cancelado") IsNot DBNull.Value Then
                            .Cancelado = RD.Item("Cancelado")
                        Else
                            .Cancelado = Nothing
                        End If


                        If RD.Item("CNPJ_CPFConsumidor") IsNot DBNull.Value Then
                            ' The Object is converted to String on assignment. Trim then strips
                            ' leading and trailing whitespace, so "  123  " is stored as "123" and
                            ' an all-space value becomes an empty string.
                            Dim DsCpfCnpj As String = RD.Item("CNPJ_CPFConsumidor")
                            ' Only this import trims the consumer CNPJ/CPF. Consultar and Obter
                            ' return the stored column as read.
                            .CNPJCPFConsumidor = DsCpfCnpj.Trim()
                        Else
                            .CNPJCPFConsumidor = String.Empty
                        End If


                        If RD.Item("contCCF") IsNot DBNull.Value Then
                            .contCCF = RD.Item("contCCF")
                        Else
                            .contCCF = Nothing
                        End If


                        ' contCOO is stored exactly as read from the file, and a null one falls
                        ' back to Nothing.
                        If RD.Item("contCOO") IsNot DBNull.Value Then
                            .contCOO = RD.Item("contCOO")
                        Else
                            .contCOO = Nothing
                        End If


                        If RD.Item("contCRZ") IsNot DBNull.Value Then
                            .contCRZ = RD.Item("contCRZ")
                        Else
                            .contCRZ = Nothing
                        End If


                        If RD.Item("CupomAdicional") IsNot DBNull.Value Then
                            .CupomAdicional = RD.Item("CupomAdicional")
                        Else
                            .CupomAdicional = Nothing
                        End If


                        If RD.Item("DescontoISSDesabilitado") IsNot DBNull.Value Then
                            .DescontoISSDesabilitado = RD.Item("DescontoISSDesabilitado")
                        Else
                            .DescontoISSDesabilitado = Nothing
                        End If


                        If RD.Item("Endereco") IsNot DBNull.Value Then
                            .Endereco = RD.Item("Endereco")
                        Else
                            .Endereco = String.Empty
                        End If


                        If RD.Item("HoraInicio") IsNot DBNull.Value Then
                            .HoraInicio = RD.Item("HoraInicio")
                        Else
                            .HoraInicio = Nothing
                        End If


                        If RD.Item("Nome") IsNot DBNull.Value Then
                            .Nome = RD.Item("Nome")
                        Else
                            .Nome = String.Empty
                        End If


                        If RD.Item("SomaPgto") IsNot DBNull.Value Then
                            .SomaPgto = RD.Item("SomaPgto")
                        Else
                            .SomaPgto = Nothing
                        End If


                        If RD.Item("SubTotal") IsNot DBNull.Value Then
                            .SubTotal = RD.Item("SubTotal")
                        Else
                            .SubTotal = Nothing
                        End If


                        If RD.Item("TextoSuplementar") IsNot DBNull.Value Then
                            .TextoSuplementar = RD.Item("TextoSuplementar")
                        Else
                            .TextoSuplementar = String.Empty
                        End If


                        If RD.Item("Total") IsNot DBNull.Value Then
                            .Total = RD.Item("Total")
                        Else
                            .Total = Nothing
                        End If


                        If RD.Item("Troco") IsNot DBNull.Value Then
                            .Troco = RD.Item("Troco")
                        Else
                            .Troco = Nothing
                        End If


                        If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                            .ValorAcrescimo = RD.Item("ValorAcrescimo")
                        Else
                            .ValorAcrescimo = Nothing
                        End If


                        If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                            .ValorDesconto = RD.Item("ValorDesconto")
                        Else
                            .ValorDesconto = Nothing
                        End If

                    End With
                    ' Each receipt is inserted as soon as it is mapped. No duplicate check is made
                    ' here, so two file rows with the same contCOO are both passed to _incluir.
                    MFDCuponsFiscaisBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDCuponsFiscais.Close()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Copies ItensCadastrados, one _incluir per row. Codigo, Descricao and UnidMedida fall back to
    ''' String.Empty and IDCodigoItem to Nothing.
    ''' </summary>
    Private Function _importacaoDeMFDItensCadastrados(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            Using IMFDItensCadastrados As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDItensCadastrados.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from ItensCadastrados ", IMFDItensCadastrados)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    Dim MFDItensCadastradosBO As New MFDItensCadastradosBO(BDados)
                    With MFDItensCadastradosBO

                        ' Codigo and Descricao are copied untrimmed, unlike the consumer document
                        ' in the receipts import.
                        If RD.Item("Codigo") IsNot DBNull.Value Then
                            .Codigo = RD.Item("Codigo")
                        Else
                            .Codigo = String.Empty
                        End If


                        If RD.Item("Descricao") IsNot DBNull.Value Then
                            .Descricao = RD.Item("Descricao")
                        Else
                            .Descricao = String.Empty
                        End If


                        If RD.Item("IDCodigoItem") IsNot DBNull.Value Then
                            .IDCodigoItem = RD.Item("IDCodigoItem")
                        Else
                            .IDCodigoItem = Nothing
                        End If


                        If RD.Item("UnidMedida") IsNot DBNull.Value Then
                            .UnidMedida = RD.Item("UnidMedida")
                        Else
                            .UnidMedida = String.Empty
                        End If

                    End With
                    ' One insert per item row, in file order, each followed by one tick.
                    MFDItensCadastradosBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDItensCadastrados.Close()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Copies ItensPorCupom, one _incluir per row. Every column, including contCOOCupom and
    ''' HoraInicioCupom, falls back to Nothing when null.
    ''' </summary>
    Private Function _importacaoDeMFDItensPorCupom(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            Using IMFDItensPorCupom As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDItensPorCupom.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from ItensPorCupom", IMFDItensPorCupom)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    Dim MFDItensPorCupomBO As New MFDItensPorCupomBO(BDados)
                    With MFDItensPorCupomBO

                        If RD.Item("AcresDescPosterior") IsNot DBNull.Value Then
                            .AcresDescPosterior = RD.Item("AcresDescPosterior")
                        Else
                            .AcresDescPosterior = Nothing
                        End If


                        If RD.Item("Cancelado") IsNot DBNull.Value Then
                            .Cancelado = RD.Item("Cancelado")
                        Else
                            .Cancelado = Nothing
                        End If


                        If RD.Item("CodigoItem") IsNot DBNull.Value Then
                            .CodigoItem = RD.Item("CodigoItem")
                        Else
                            .CodigoItem = Nothing
                        End If


                        If RD.Item("contCOOCupom") IsNot DBNull.Value Then
                            .contCOOCupom = RD.Item("contCOOCupom")
                        Else
                            .contCOOCupom = Nothing
                        End If


                        If RD.Item("HoraInicioCupom") IsNot DBNull.Value Then
                            .HoraInicioCupom = RD.Item("HoraInicioCupom")
                        Else
                            .HoraInicioCupom = Nothing
                        End If


                        If RD.Item("Ordem") IsNot DBNull.Value Then
                            .Ordem = RD.Item("Ordem")
                        Else
                            .Ordem = Nothing
                        End If


                        ' Quantity and the value columns are copied as read. No line total is
                        ' recomputed from Quantidade and ValorUnitario.
                        If RD.Item("Quantidade") IsNot DBNull.Value Then
                            .Quantidade = RD.Item("Quantidade")
                        Else
                            .Quantidade = Nothing
                        End If


                        If RD.Item("SituacaoTributaria") IsNot DBNull.Value Then
                            .SituacaoTributaria = RD.Item("SituacaoTributaria")
                        Else
                            .SituacaoTributaria = Nothing
                        End If


                        If RD.Item("ValorAcrescimo") IsNot DBNull.Value Then
                            .ValorAcrescimo = RD.Item("ValorAcrescimo")
                        Else
                            .ValorAcrescimo = Nothing
                        End If


                        If RD.Item("ValorDesconto") IsNot DBNull.Value Then
                            .ValorDesconto = RD.Item("ValorDesconto")
                        Else
                            .ValorDesconto = Nothing
                        End If


                        If RD.Item("ValorPosterior") IsNot DBNull.Value Then
                            .ValorPosterior = RD.Item("ValorPosterior")
                        Else
                            .ValorPosterior = Nothing
                        End If


                        If RD.Item("ValorTotal") IsNot DBNull.Value Then
                            .ValorTotal = RD.Item("ValorTotal")
                        Else
                            .ValorTotal = Nothing
                        End If


                        If RD.Item("ValorUnitario") IsNot DBNull.Value Then
                            .ValorUnitario = RD.Item("ValorUnitario")
                        Else
                            .ValorUnitario = Nothing
                        End If

                    End With
                    ' Inserted right after mapping, while the file reader is still open on its
                    ' separate connection.
                    MFDItensPorCupomBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDItensPorCupom.Close()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Copies Aliquotas, one _incluir per row. Aliquota is the only column that falls back to
    ''' String.Empty.
    ''' </summary>
    Private Function _importacaoDeMFDAliquotas(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            Using IMFDAliquotas As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDAliquotas.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from Aliquotas", IMFDAliquotas)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    Dim MFDAliquotasBO As New MFDAliquotasBO(BDados)
                    With MFDAliquotasBO

                        If RD.Item("Aliquota") IsNot DBNull.Value Then
                            .Aliquota = RD.Item("Aliquota")
                        Else
                            .Aliquota = String.Empty
                        End If


                        ' IDCodAliquota and Indice fall back to Nothing.
                        If RD.Item("IDCodAliquota") IsNot DBNull.Value Then
                            .IDCodAliquota = RD.Item("IDCodAliquota")
                        Else
                            .IDCodAliquota = Nothing
                        End If


                        If RD.Item("Indice") IsNot DBNull.Value Then
                            .Indice = RD.Item("Indice")
                        Else
                            .Indice = Nothing
                        End If


                        ' Tipo falls back to Nothing here, while the IdentidadeECF import uses
                        ' String.Empty for its own Tipo column.
                        If RD.Item("Tipo") IsNot DBNull.Value Then
                            .Tipo = RD.Item("Tipo")
                        Else
                            .Tipo = Nothing
                        End If

                    End With
                    ' One insert per rate row, followed by one tick.
                    MFDAliquotasBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDAliquotas.Close()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Copies LeiturasX_ReducoesZ, one _incluir per row. Of these columns only mfdNumSerie falls
    ''' back to String.Empty.
    ''' </summary>
    Private Function _importacaoDeMFDLeiturasX_ReducoesZ(ByVal DsCaminhoDaMFD As String) As Boolean
        Dim RD As OleDb.OleDbDataReader = Nothing
        Try
            Using IMFDLeiturasX_ReducoesZ As OleDbConnection = New OleDbConnection(Constante.DSCONEXAOMDB.Replace("CAMINHODOBANCODEDADOS", DsCaminhoDaMFD))
                IMFDLeiturasX_ReducoesZ.Open()
                'Instancia o Command para buscar o DataReader. 
                Dim Command As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * from LeiturasX_ReducoesZ", IMFDLeiturasX_ReducoesZ)
                RD = Command.ExecuteReader()
                Do While RD.Read()
                    Dim MFDLeiturasX_ReducoesZBO As New MFDLeiturasX_ReducoesZBO(BDados)
                    With MFDLeiturasX_ReducoesZBO

                        ' File columns with an underscore, such as contCCF_CBP and contCFC_BPC,
                        ' fill properties whose names drop it.
                        If RD.Item("contCCF_CBP") IsNot DBNull.Value Then
                            .contCCFCBP = RD.Item("contCCF_CBP")
                        Else
                            .contCCFCBP = Nothing
                        End If


                        If RD.Item("contCDC") IsNot DBNull.Value Then
                            .contCDC = RD.Item("contCDC")
                        Else
                            .contCDC = Nothing
                        End If


                        If RD.Item("contCFC_BPC") IsNot DBNull.Value Then
                            .contCFCBPC = RD.Item("contCFC_BPC")
                        Else
                            .contCFCBPC = Nothing
                        End If


                        If RD.Item("contCFD") IsNot DBNull.Value Then
                            .contCFD = RD.Item("contCFD")
                        Else
                            .contCFD = Nothing
                        End If


                        ' contCOO and contCRZ are copied as read, with no cross-check against the
                        ' receipts imported earlier.
                        If RD.Item("contCOO") IsNot DBNull.Value Then
                            .contCOO = RD.Item("contCOO")
                        Else
                            .contCOO = Nothing
                        End If


                        If RD.Item("contCRO") IsNot DBNull.Value Then
                            .contCRO = RD.Item("contCRO")
                        Else
                            .contCRO = Nothing
                        End If


                        If RD.Item("contCRZ") IsNot DBNull.Value Then
                            .contCRZ = RD.Item("contCRZ")
                        Else
                            .contCRZ = Nothing
                        End If


                        If RD.Item("contGNF") IsNot DBNull.Value Then
                            .contGNF = RD.Item("contGNF")
                        Else
                            .contGNF = Nothing
                        End If


                        If RD.Item("contGRG") IsNot DBNull.Value Then
                            .contGRG = RD.Item("contGRG")
                        Else
                            .contGRG = Nothing
                        End If


                        If RD.Item("contNFC") IsNot DBNull.Value Then
                            .contNFC = RD.Item("contNFC")
                        Else
                            .contNFC = Nothing
                        End If


                        ' DataReferencia and HoraInicio go through the same implicit conversion as
                        ' the other date columns.
                        If RD.Item("DataReferencia") IsNot DBNull.Value Then
                            .DataReferencia = RD.Item("DataReferencia")
                        Else
                            .DataReferencia = Nothing
                        End If


                        If RD.Item("HoraInicio") IsNot DBNull.Value Then
                            .HoraInicio = RD.Item("HoraInicio")
                        Else
                            .HoraInicio = Nothing
                        End If


                        If RD.Item("indNCN") IsNot DBNull.Value Then
                            .indNCN = RD.Item("indNCN")
                        Else
                            .indNCN = Nothing
                        End If


                        If RD.Item("mfdNumSerie") IsNot DBNull.Value Then
                            .mfdNumSerie = RD.Item("mfdNumSerie")
                        Else
                            .mfdNumSerie = String.Empty
                        End If


                        If RD.Item("mfdRestante") IsNot DBNull.Value Then
                            .mfdRestante = RD.Item("mfdRestante")
                        Else
                            .mfdRestante = Nothing
                        End If


                        If RD.Item("tempoEmitindoFiscal") IsNot DBNull.Value Then
                            .tempoEmitindoFiscal = RD.Item("tempoEmitindoFiscal")
                        Else
                            .tempoEmitindoFiscal = Nothing
                        End If


                        If RD.Item("tempoOperacional") IsNot DBNull.Value Then
                            .tempoOperacional = RD.Item("tempoOperacional")
                        Else
                            .tempoOperacional = Nothing
                        End If


                        ' TipoImpressora falls back to Nothing here but to String.Empty in the
                        ' ContribuintesPorLeitMF import.
                        If RD.Item("TipoImpressora") IsNot DBNull.Value Then
                            .TipoImpressora = RD.Item("TipoImpressora")
                        Else
                            .TipoImpressora = Nothing
                        End If


                        ' The tax totals are copied one by one. None of them is derived from
                        ' another here.
                        If RD.Item("totalAcresICMS") IsNot DBNull.Value Then
                            .totalAcresICMS = RD.Item("totalAcresICMS")
                        Else
                            .totalAcresICMS = Nothing
                        End If


                        If RD.Item("totalAcresISSQN") IsNot DBNull.Value Then
                            .totalAcresISSQN = RD.Item("totalAcresISSQN")
                        Else
                            .totalAcresISSQN = Nothing
                        End If


                        If RD.Item("totalAcresNF") IsNot DBNull.Value Then
                            .totalAcresNF = RD.Item("totalAcresNF")
                        Else
                            .totalAcresNF = Nothing
                        End If


                        If RD.Item("totalCancICMS") IsNot DBNull.Value Then
                            .totalCancICMS = RD.Item("totalCancICMS")
                        Else
                            .totalCancICMS = Nothing
                        End If


                        If RD.Item("totalCancISSQN") IsNot DBNull.Value Then
                            .totalCancISSQN = RD.Item("totalCancISSQN")
                        Else
                            .totalCancISSQN = Nothing
                        End If


                        If RD.Item("totalCancNF") IsNot DBNull.Value Then
                            .totalCancNF = RD.Item("totalCancNF")
                        Else
                            .totalCancNF = Nothing
                        End If


                        If RD.Item("totalDescICMS") IsNot DBNull.Value Then
                            .totalDescICMS = RD.Item("totalDescICMS")
                        Else
                            .totalDescICMS = Nothing
                        End If


                        If RD.Item("totalDescISSQN") IsNot DBNull.Value Then
                            .totalDescISSQN = RD.Item("totalDescISSQN")
                        Else
                            .totalDescISSQN = Nothing
                        End If


                        If RD.Item("totalDescNF") IsNot DBNull.Value Then
                            .totalDescNF = RD.Item("totalDescNF")
                        Else
                            .totalDescNF = Nothing
                        End If


                        If RD.Item("totalGT") IsNot DBNull.Value Then
                            .totalGT = RD.Item("totalGT")
                        Else
                            .totalGT = Nothing
                        End If


                        If RD.Item("totalImpostoICMS") IsNot DBNull.Value Then
                            .totalImpostoICMS = RD.Item("totalImpostoICMS")
                        Else
                            .totalImpostoICMS = Nothing
                        End If


                        If RD.Item("totalImpostoISSQN") IsNot DBNull.Value Then
                            .totalImpostoISSQN = RD.Item("totalImpostoISSQN")
                        Else
                            .totalImpostoISSQN = Nothing
                        End If


                        If RD.Item("totalIsencaoICMS") IsNot DBNull.Value Then
                            .totalIsencaoICMS = RD.Item("totalIsencaoICMS")
                        Else
                            .totalIsencaoICMS = Nothing
                        End If


                        If RD.Item("totalIsencaoISSQN") IsNot DBNull.Value Then
                            .totalIsencaoISSQN = RD.Item("totalIsencaoISSQN")
                        Else
                            .totalIsencaoISSQN = Nothing
                        End If


                        If RD.Item("totalISSQN") IsNot DBNull.Value Then
                            .totalISSQN = RD.Item("totalISSQN")
                        Else
                            .totalISSQN = Nothing
                        End If


                        If RD.Item("totalNaoIncidenciaICMS") IsNot DBNull.Value Then
                            .totalNaoIncidenciaICMS = RD.Item("totalNaoIncidenciaICMS")
                        Else
                            .totalNaoIncidenciaICMS = Nothing
                        End If


                        If RD.Item("totalNaoIncidenciaISSQN") IsNot DBNull.Value Then
                            .totalNaoIncidenciaISSQN = RD.Item("totalNaoIncidenciaISSQN")
                        Else
                            .totalNaoIncidenciaISSQN = Nothing
                        End If


                        If RD.Item("totalParciaisICMS") IsNot DBNull.Value Then
                            .totalParciaisICMS = RD.Item("totalParciaisICMS")
                        Else
                            .totalParciaisICMS = Nothing
                        End If


                        If RD.Item("totalParciaisISSQN") IsNot DBNull.Value Then
                            .totalParciaisISSQN = RD.Item("totalParciaisISSQN")
                        Else
                            .totalParciaisISSQN = Nothing
                        End If


                        If RD.Item("totalSubstTributariaICMS") IsNot DBNull.Value Then
                            .totalSubstTributariaICMS = RD.Item("totalSubstTributariaICMS")
                        Else
                            .totalSubstTributariaICMS = Nothing
                        End If


                        If RD.Item("totalSubstTributariaISSQN") IsNot DBNull.Value Then
                            .totalSubstTributariaISSQN = RD.Item("totalSubstTributariaISSQN")
                        Else
                            .totalSubstTributariaISSQN = Nothing
                        End If


                        If RD.Item("totalTroco") IsNot DBNull.Value Then
                            .totalTroco = RD.Item("totalTroco")
                        Else
                            .totalTroco = Nothing
                        End If


                        If RD.Item("totalVB") IsNot DBNull.Value Then
                            .totalVB = RD.Item("totalVB")
                        Else
                            .totalVB = Nothing
                        End If


                        If RD.Item("totalVendaLiquida") IsNot DBNull.Value Then
                            .totalVendaLiquida = RD.Item("totalVendaLiquida")
                        Else
                            .totalVendaLiquida = Nothing
                        End If

                    End With
                    ' Inserted through the BO on BDados, one row at a time, with one tick per row.
                    MFDLeiturasX_ReducoesZBO._incluir()
                    RaiseEvent DsAndamentoImpotacao("1")
                Loop
                IMFDLeiturasX_ReducoesZ.Close()
            End Using
        Catch ex As Exception
            ' Passes the exception on to ImportacaoDeMFD, so no "0" tick is raised for the run.
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' No key is passed, so what is removed is decided by the DAL alone. ImportacaoDeMFD calls it
    ''' for the stored receipts before the file is read again.
    ''' </summary>
    Private Function _excluir() As Object
        ' A fresh DAL from the factory, as in every other method here.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        ' Runs on the connection that ImportacaoDeMFD opened. No key is passed.
        IMFDCuponsFiscaisDAL._excluir(BDados)
    End Function

#End Region

#Region "Métodos processar"

    ''' <summary>
    ''' Hands one receipt's key to the DAL totalizer: person, printer, receipt number and emission
    ''' date. It works on the caller's open BDados and opens nothing itself.
    ''' </summary>
    Private Sub _totalizarCupomFiscal(ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, NoCupomFiscal As Integer, ByVal DtEmissao As Date)
        ' Works on whatever connection BDados has open. During processing, that is the one opened
        ' inside the scope.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        ' All four key values pass through unchanged. For an item whose printer number fell back
        ' to 0, the key carries 0 as the printer.
        IMFDCuponsFiscaisDAL._totalizarCupomFiscal(BDados, CdPessoaUsuaria, NoImpressora, NoCupomFiscal, DtEmissao)
    End Sub


    ''' <summary>
    ''' Builds the store's receipts from the imported ones and saves each one with _salvar(True).
    ''' All rows are read into a list and the reader is closed before the first save, so no save
    ''' runs while the reader still holds BDados.
    ''' </summary>
    Private Function _processarImportacaoDeCupomFiscal() As Boolean
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        ' Starts as Nothing so the Finally can skip the close when the DAL call itself failed.
        Dim RD As Data.Common.DbDataReader = Nothing
        ' Buffer for all receipts. The whole result is held in memory before any save.
        Dim CuponsFiscais As New List(Of CupomFiscalBO)

        Try
            ' The 0 is the same contCOO argument that Consultar passes by default.
            RD = IMFDCuponsFiscaisDAL._consultar(BDados, 0)

            ' Each row becomes one CupomFiscalBO, and the rows are kept in DAL order.
            Do While RD.Read()

                ' Built on BDados inside the processing scope, so its later _salvar writes belong
                ' to that transaction.
                Dim BO As New CupomFiscalBO(BDados)

                With BO

                    ' These store-side column names differ from the ones Consultar reads, yet both
                    ' come from the same DAL _consultar called with 0. The result set must carry
                    ' every name read here, or RD.Item throws IndexOutOfRangeException at the
                    ' first row.
                    If RD.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = RD.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If RD.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = RD.Item("No_Impressora")
                    Else
                        ' No_Impressora falls back to 0 explicitly. The other numbers fall back to
                        ' Nothing, which is also 0 for an Integer property.
                        .NoImpressora = 0
                    End If

                    ' Cash register, CFOP and customer codes are copied as read. A null CFOP
                    ' becomes String.Empty, and the numeric codes become Nothing.
                    If RD.Item("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = RD.Item("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If


                    If RD.Item("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = RD.Item("Cd_Cfop")
                    Else
                        .CdCfop = String.Empty
                    End If


                    If RD.Item("Cd_Cliente") IsNot DBNull.Value Then
                        .CdCliente = RD.Item("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If


                    If RD.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = RD.Item("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = Nothing
                    End If


                    If RD.Item("Qt_ContReducoes") IsNot DBNull.Value Then
                        .QtContReducoes = RD.Item("Qt_ContReducoes")
                    Else
                        .QtContReducoes = Nothing
                    End If


                    If RD.Item("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value Then
                        .CdFuncionarioEfeFechamento = RD.Item("Cd_FuncionarioEfeFechamento")
                    Else
                        .CdFuncionarioEfeFechamento = Nothing
                    End If


                    If RD.Item("Cd_SequenciaNotaCupom") IsNot DBNull.Value Then
                        .CdSequenciaNotaCupom = RD.Item("Cd_SequenciaNotaCupom")
                    Else
                        .CdSequenciaNotaCupom = Nothing
                    End If


                    If RD.Item("Cd_SequenciaNotaServico") IsNot DBNull.Value Then
                        .CdSequenciaNotaServico = RD.Item("Cd_SequenciaNotaServico")
                    Else
                        .CdSequenciaNotaServico = Nothing
                    End If


                    If RD.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = RD.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = Nothing
                    End If


                    If RD.Item("Cd_Veiculo") IsNot DBNull.Value Then
                        .CdVeiculo = RD.Item("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If


                    ' Each date column is copied on its own. None is derived from Dt_Emissao here.
                    If RD.Item("Dt_Conclusao") IsNot DBNull.Value Then
                        .DtConclusao = RD.Item("Dt_Conclusao")
                    Else
                        .DtConclusao = Nothing
                    End If


                    If RD.Item("Dt_EfeFechamento") IsNot DBNull.Value Then
                        .DtEfeFechamento = RD.Item("Dt_EfeFechamento")
                    Else
                        .DtEfeFechamento = Nothing
                    End If


                    ' A null Dt_Emissao becomes the type's default if DtEmissao is a Date. That
                    ' value is then part of the receipt key used by the totalizer.
                    If RD.Item("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = RD.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If


                    If RD.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = RD.Item("Dt_Fechamento")
                    Else
                        .DtFechamento = Nothing
                    End If


                    If RD.Item("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = RD.Item("Dt_Movimento")
                    Else
                        .DtMovimento = Nothing
                    End If


                    If RD.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = RD.Item("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If


                    ' FL_Fechada falls back to String.Empty, while Fl_IssRetido below falls back
                    ' to Nothing.
                    If RD.Item("FL_Fechada") IsNot DBNull.Value Then
                        .FLFechada = RD.Item("FL_Fechada")
                    Else
                        .FLFechada = String.Empty
                    End If


                    If RD.Item("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = RD.Item("Fl_IssRetido")
                    Else
                        .FlIssRetido = Nothing
                    End If


                    If RD.Item("Hr_Emissao") IsNot DBNull.Value Then
                        .HrEmissao = RD.Item("Hr_Emissao")
                    Else
                        ' A null emission time falls back to String.Empty, the same as the text
                        ' fields, not to Nothing.
                        .HrEmissao = String.Empty
                    End If


                    If RD.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then
                        .IcBaixaAutomatica = RD.Item("Ic_BaixaAutomatica")
                    Else
                        .IcBaixaAutomatica = Nothing
                    End If


                    If RD.Item("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value Then
                        .IcCancelamentoAntesConcluir = RD.Item("Ic_CancelamentoAntesConcluir")
                    Else
                        .IcCancelamentoAntesConcluir = Nothing
                    End If


                    If RD.Item("Ic_CupomConcluido") IsNot DBNull.Value Then
                        .IcCupomConcluido = RD.Item("Ic_CupomConcluido")
                    Else
                        .IcCupomConcluido = Nothing
                    End If


                    If RD.Item("Ic_Excluido") IsNot DBNull.Value Then
                        .IcExcluido = RD.Item("Ic_Excluido")
                    Else
                        .IcExcluido = Nothing
                    End If


                    If RD.Item("Ic_RemanescentePAF") IsNot DBNull.Value Then
                        .IcRemanescentePAF = RD.Item("Ic_RemanescentePAF")
                    Else
                        .IcRemanescentePAF = Nothing
                    End If


                    ' The text identifiers fall back to String.Empty.
                    If RD.Item("Id_CampoExtraCF") IsNot DBNull.Value Then
                        .IdCampoExtraCF = RD.Item("Id_CampoExtraCF")
                    Else
                        .IdCampoExtraCF = String.Empty
                    End If


                    If RD.Item("Id_Empenho") IsNot DBNull.Value Then
                        .IdEmpenho = RD.Item("Id_Empenho")
                    Else
                        .IdEmpenho = String.Empty
                    End If


                    If RD.Item("Nm_IdCliente") IsNot DBNull.Value Then
                        .NmIdCliente = RD.Item("Nm_IdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If


                    ' No_ContadorCupomFiscal and No_CupomFiscal are copied independently; neither
                    ' is computed from the other.
                    If RD.Item("No_ContadorCupomFiscal") IsNot DBNull.Value Then
                        .NoContadorCupomFiscal = RD.Item("No_ContadorCupomFiscal")
                    Else
                        .NoContadorCupomFiscal = Nothing
                    End If


                    ' No_CupomFiscal, together with the person, printer and emission date, is the
                    ' receipt key that the item step later hands to the totalizer.
                    If RD.Item("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = RD.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If


                    If RD.Item("No_Km") IsNot DBNull.Value Then
                        .NoKm = RD.Item("No_Km")
                    Else
                        .NoKm = Nothing
                    End If


                    If RD.Item("No_NF") IsNot DBNull.Value Then
                        .NoNF = RD.Item("No_NF")
                    Else
                        .NoNF = Nothing
                    End If


                    If RD.Item("No_Requisicao") IsNot DBNull.Value Then
                        .NoRequisicao = RD.Item("No_Requisicao")
                    Else
                        .NoRequisicao = Nothing
                    End If


                    If RD.Item("Tp_ImpNf") IsNot DBNull.Value Then
                        .TpImpNf = RD.Item("Tp_ImpNf")
                    Else
                        .TpImpNf = Nothing
                    End If


                    If RD.Item("Tx_Iss") IsNot DBNull.Value Then
                        .TxIss = RD.Item("Tx_Iss")
                    Else
                        .TxIss = Nothing
                    End If


                    ' Tax bases and values are copied as read. No sum such as VlTotal or
                    ' VlTotalLiquido is recomputed from them here.
                    If RD.Item("Vl_BasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = RD.Item("Vl_BasCalIcms")
                    Else
                        .VlBasCalIcms = Nothing
                    End If


                    If RD.Item("Vl_BasCalIss") IsNot DBNull.Value Then
                        .VlBasCalIss = RD.Item("Vl_BasCalIss")
                    Else
                        .VlBasCalIss = Nothing
                    End If


                    If RD.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                        .VlCancelamentos = RD.Item("Vl_Cancelamentos")
                    Else
                        .VlCancelamentos = Nothing
                    End If


                    If RD.Item("Vl_DesAcr") IsNot DBNull.Value Then
                        .VlDesAcr = RD.Item("Vl_DesAcr")
                    Else
                        .VlDesAcr = Nothing
                    End If


                    If RD.Item("Vl_DescontoCF") IsNot DBNull.Value Then
                        .VlDescontoCF = RD.Item("Vl_DescontoCF")
                    Else
                        .VlDescontoCF = Nothing
                    End If


                    If RD.Item("Vl_GTotal") IsNot DBNull.Value Then
                        .VlGTotal = RD.Item("Vl_GTotal")
                    Else
                        .VlGTotal = Nothing
                    End If


                    If RD.Item("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = RD.Item("Vl_Icms")
                    Else
                        .VlIcms = Nothing
                    End If


                    If RD.Item("Vl_Isentas") IsNot DBNull.Value Then
                        .VlIsentas = RD.Item("Vl_Isentas")
                    Else
                        .VlIsentas = Nothing
                    End If


                    If RD.Item("Vl_Iss") IsNot DBNull.Value Then
                        .VlIss = RD.Item("Vl_Iss")
                    Else
                        .VlIss = Nothing
                    End If


                    If RD.Item("Vl_IssRetido") IsNot DBNull.Value Then
                        .VlIssRetido = RD.Item("Vl_IssRetido")
                    Else
                        .VlIssRetido = Nothing
                    End If


                    If RD.Item("Vl_NaoTributadoICMS") IsNot DBNull.Value Then
                        .VlNaoTributadoICMS = RD.Item("Vl_NaoTributadoICMS")
                    Else
                        .VlNaoTributadoICMS = Nothing
                    End If


                    If RD.Item("Vl_SubTrib") IsNot DBNull.Value Then
                        .VlSubTrib = RD.Item("Vl_SubTrib")
                    Else
                        .VlSubTrib = Nothing
                    End If


                    If RD.Item("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = RD.Item("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If


                    If RD.Item("Vl_TotalLiquido") IsNot DBNull.Value Then
                        .VlTotalLiquido = RD.Item("Vl_TotalLiquido")
                    Else
                        .VlTotalLiquido = Nothing
                    End If


                    If RD.Item("Vl_TotProd") IsNot DBNull.Value Then
                        .VlTotProd = RD.Item("Vl_TotProd")
                    Else
                        .VlTotProd = Nothing
                    End If


                    If RD.Item("Vl_TotSer") IsNot DBNull.Value Then
                        .VlTotSer = RD.Item("Vl_TotSer")
                    Else
                        .VlTotSer = Nothing
                    End If

                    If RD.Item("Cd_TipoVenda") IsNot DBNull.Value Then
                        .CdTipoVenda = RD.Item("Cd_TipoVenda")
                    Else
                        .CdTipoVenda = Nothing
                    End If

                End With

                ' One tick per receipt read here and one more per receipt saved below, so 50
                ' receipts raise 100 ticks.
                CuponsFiscais.Add(BO)
                RaiseEvent DsAndamentoImpotacao("1")
            Loop
            ' The reader is closed before the saves so BDados is free for them. The close in
            ' Finally covers a throw that happens before this line.
            If RD IsNot Nothing Then RD.Close()

            For Each BO As CupomFiscalBO In CuponsFiscais
                ' Saved in the order the DAL returned the rows, after the whole result has been
                ' buffered.
                BO._salvar(True)
                RaiseEvent DsAndamentoImpotacao("1")
            Next
        Catch ex As Exception
            ' Passing the exception on lets ProcessarImportacaoMFD leave its scope without
            ' Complete.
            Throw ex
        Finally
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' True is returned only after every receipt has been saved.
        Return True
    End Function


    ''' <summary>
    ''' Builds the store's receipt items from the imported items and saves each one with
    ''' _salvar(True). After each save it hands that item's receipt key to _totalizarCupomFiscal.
    ''' </summary>
    Private Function _processarImportacaoItemCupomFiscal(ByVal CdTipoImportacaoVendaECF As Integer) As Boolean
        ' Items come from the ItensPorCupom DAL, not from the receipts DAL used by the previous
        ' step.
        Dim IMFDItensPorCupomDAL As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
        Dim RD As Data.Common.DbDataReader = Nothing
        Dim ItensCupomFiscal As New List(Of ItemCupomFiscalBO)

        Try
            ' CdTipoImportacaoVendaECF goes to the DAL as the query argument; which items it
            ' selects is decided there.
            RD = IMFDItensPorCupomDAL._consultar(BDados, CdTipoImportacaoVendaECF)

            ' Each row becomes one ItemCupomFiscalBO, buffered in DAL order.
            Do While RD.Read()

                Dim BO As New ItemCupomFiscalBO(BDados)

                With BO

                    ' Cd_PessoaUsuaria is read here and again further down into the same property,
                    ' so the later read decides the value.
                    If RD.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = RD.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If


                    If RD.Item("No_Impressora") IsNot DBNull.Value Then
                        .CdAbastecimento = RD.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If


                    If RD.Item("Cd_Abastecimento") IsNot DBNull.Value Then
                        .CdAbastecimento = RD.Item("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = Nothing
                    End If


                    ' CFOP and its complement fall back to String.Empty.
                    If RD.Item("Cd_CFOP") IsNot DBNull.Value Then
                        .CdCFOP = RD.Item("Cd_CFOP")
                    Else
                        .CdCFOP = String.Empty
                    End If


                    If RD.Item("Cd_CompCFOP") IsNot DBNull.Value Then
                        .CdCompCFOP = RD.Item("Cd_CompCFOP")
                    Else
                        .CdCompCFOP = String.Empty
                    End If


                    ' The column is Cd_LancamentoCardex, while the property it fills is CdKardex.
                    If RD.Item("Cd_LancamentoCardex") IsNot DBNull.Value Then
                        .CdKardex = RD.Item("Cd_LancamentoCardex")
                    Else
                        .CdKardex = Nothing
                    End If


                    If RD.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = RD.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If


                    If RD.Item("Cd_PonVen") IsNot DBNull.Value Then
                        .CdPonVen = RD.Item("Cd_PonVen")
                    Else
                        .CdPonVen = Nothing
                    End If


                    ' Product and pipe-system codes fall back to Nothing.
                    If RD.Item("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = RD.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If


                    If RD.Item("Cd_SisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = RD.Item("Cd_SisTubulacao")
                    Else
                        .CdSisTubulacao = Nothing
                    End If


                    If RD.Item("Cd_Unidade") IsNot DBNull.Value Then
                        .CdUnidade = RD.Item("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If


                    ' This emission date is the one later handed to the totalizer. A null column
                    ' therefore puts the property type's default date into the key.
                    If RD.Item("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = RD.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If


                    If RD.Item("Ic_Excluido") IsNot DBNull.Value Then
                        .IcExcluido = RD.Item("Ic_Excluido")
                    Else
                        .IcExcluido = Nothing
                    End If


                    ' No_CupomFiscal is another totalizer key, passed on after the item's save.
                    If RD.Item("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = RD.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If


                    ' NoImpressora is set from this column, and a null column leaves Nothing. This
                    ' is the printer value the totalizer receives.
                    If RD.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = RD.Item("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If


                    ' No_Item is copied as read, so items are not renumbered.
                    If RD.Item("No_Item") IsNot DBNull.Value Then
                        .NoItem = RD.Item("No_Item")
                    Else
                        .NoItem = Nothing
                    End If


                    ' Tax situation codes fall back to String.Empty, and the rates below them fall
                    ' back to Nothing.
                    If RD.Item("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = RD.Item("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If


                    If RD.Item("No_TribIcms") IsNot DBNull.Value Then
                        .NoTribIcms = RD.Item("No_TribIcms")
                    Else
                        .NoTribIcms = String.Empty
                    End If


                    If RD.Item("Qt_KmPorLitro") IsNot DBNull.Value Then
                        .QtKmPorLitro = RD.Item("Qt_KmPorLitro")
                    Else
                        .QtKmPorLitro = Nothing
                    End If


                    If RD.Item("Qt_Unidade") IsNot DBNull.Value Then
                        .QtUnidade = RD.Item("Qt_Unidade")
                    Else
                        .QtUnidade = Nothing
                    End If


                    If RD.Item("Tx_BaseCalculo") IsNot DBNull.Value Then
                        .TxBaseCalculo = RD.Item("Tx_BaseCalculo")
                    Else
                        .TxBaseCalculo = Nothing
                    End If


                    If RD.Item("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = RD.Item("Tx_Icms")
                    Else
                        .TxIcms = Nothing
                    End If


                    If RD.Item("Tx_Iss") IsNot DBNull.Value Then
                        .TxIss = RD.Item("Tx_Iss")
                    Else
                        .TxIss = Nothing
                    End If


                    If RD.Item("Vl_AltAut") IsNot DBNull.Value Then
                        .VlAltAut = RD.Item("Vl_AltAut")
                    Else
                        .VlAltAut = Nothing
                    End If


                    If RD.Item("Vl_AltDig") IsNot DBNull.Value Then
                        .VlAltDig = RD.Item("Vl_AltDig")
                    Else
                        .VlAltDig = Nothing
                    End If


                    If RD.Item("Vl_AltFinalCupom") IsNot DBNull.Value Then
                        .VlAltFinalCupom = RD.Item("Vl_AltFinalCupom")
                    Else
                        .VlAltFinalCupom = Nothing
                    End If


                    ' The PIS and COFINS bases are copied as read.
                    If RD.Item("Vl_BCCofins") IsNot DBNull.Value Then
                        .VlBCCofins = RD.Item("Vl_BCCofins")
                    Else
                        .VlBCCofins = Nothing
                    End If


                    If RD.Item("Vl_BCPis") IsNot DBNull.Value Then
                        .VlBCPis = RD.Item("Vl_BCPis")
                    Else
                        .VlBCPis = Nothing
                    End If


                    If RD.Item("Vl_ComissaoVendedor") IsNot DBNull.Value Then
                        .VlComissaoVendedor = RD.Item("Vl_ComissaoVendedor")
                    Else
                        .VlComissaoVendedor = Nothing
                    End If


                    If RD.Item("Vl_UnitTabela") IsNot DBNull.Value Then
                        .VlUnitTabela = RD.Item("Vl_UnitTabela")
                    Else
                        .VlUnitTabela = Nothing
                    End If


                    If RD.Item("Vl_UnitVenda") IsNot DBNull.Value Then
                        .VlUnitVenda = RD.Item("Vl_UnitVenda")
                    Else
                        .VlUnitVenda = Nothing
                    End If


                    ' No_CstPisCofins and No_NaturezaReceita are the last fields copied, and both
                    ' fall back to Nothing.
                    If RD.Item("No_CstPisCofins") IsNot DBNull.Value Then
                        .NoCstPisCofins = RD.Item("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = Nothing
                    End If


                    If RD.Item("No_NaturezaReceita") IsNot DBNull.Value Then
                        .NoNaturezaReceita = RD.Item("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = Nothing
                    End If

                End With

                ' Buffered, not saved, while the reader is still open.
                ItensCupomFiscal.Add(BO)
                RaiseEvent DsAndamentoImpotacao("1")
            Loop
            ' All items are buffered and the reader is closed before the first save and
            ' totalizing, so neither runs while the reader holds BDados.
            If RD IsNot Nothing Then RD.Close()

            For Each BO As ItemCupomFiscalBO In ItensCupomFiscal
                ' Saved before the totalizer call, so the totalizer runs with this item already
                ' written.
                BO._salvar(True)
                ' Totalizing runs after every item, not once per receipt. A receipt with 3 items
                ' is totalized 3 times, and only the last run comes after all 3 are saved. The key
                ' is the item's own person, printer, receipt number and emission date.
                _totalizarCupomFiscal(BO.CdPessoaUsuaria, BO.NoImpressora, BO.NoCupomFiscal, BO.DtEmissao)
                ' One tick per item saved, after one per item read above, so 25 items raise 50
                ' ticks.
                RaiseEvent DsAndamentoImpotacao("1")
            Next
        Catch ex As Exception
            ' Passing the exception on ends processing, and the items already saved are discarded
            ' with the scope.
            Throw ex
        Finally
            If RD IsNot Nothing Then RD.Close()
        End Try
        ' True only after every item has been saved and totalized.
        Return True
    End Function


    ''' <summary>
    ''' Copies the payments of the imported receipts into the store's payments and links each one to
    ''' its receipt. All rows are read and the reader is closed before any insert or link runs, so
    ''' no save runs while the reader is still open on BDados.
    ''' </summary>
    Private Function _processarImportacaoRebimentoERecebimentoCupom() As Boolean
        ' Payments come through the receipts DAL, from the same factory call as the receipt step.
        Dim IMFDCuponsFiscaisDAL As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL()
        Dim RD As Data.Common.DbDataReader = Nothing
        ' All payments are buffered before any lookup or insert takes place.
        Dim RecebimentosBO As New List(Of RecebimentoBO)
        ' A single link object, created after the read loop and reused for every payment.
        Dim RecebimentoCupomBO As RecebimentoCupomBO
        ' Holds the payment number used for each link, either found by the lookup or returned by
        ' _incluir.
        Dim NoRecebimento As Integer
        Try
            ' _consultarRecebimento takes no filter; which rows come back is decided by the DAL
            ' alone.
            RD = IMFDCuponsFiscaisDAL._consultarRecebimento(BDados)

            Do While RD.Read()
                ' Each row becomes one RecebimentoBO on BDados, inside the processing scope.
                Dim ItemRecebimentoBO As New RecebimentoBO(BDados)
                With ItemRecebimentoBO

                    ' Bank and agency codes fall back to Nothing, while account and CMC7 codes
                    ' fall back to String.Empty.
                    If RD.Item("Cd_AgenciaRec") IsNot DBNull.Value Then
                        .CdAgenciaRec = RD.Item("Cd_AgenciaRec")
                    Else
                        .CdAgenciaRec = Nothing
                    End If


                    ' NoImpressora and NoCupomFiscal, together with CdPessoaUsuaria, are the
                    ' fields the link step below uses to look up and tie the payment to its
                    ' receipt.
                    If RD.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = RD.Item("No_Impressora")
                    Else
                        ' A null printer number falls back to Nothing, which for an Integer is the
                        ' same 0 the receipt step uses.
                        .NoImpressora = Nothing
                    End If

                    If RD.Item("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = RD.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If


                    If RD.Item("Cd_BancoRec") IsNot DBNull.Value Then
                        .CdBancoRec = RD.Item("Cd_BancoRec")
                    Else
                        .CdBancoRec = Nothing
                    End If


                    If RD.Item("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = RD.Item("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If


                    If RD.Item("Cd_CgcCpf0") IsNot DBNull.Value Then
                        .CdCgcCpf0 = RD.Item("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If


                    If RD.Item("Cd_CgcCpf1") IsNot DBNull.Value Then
                        .CdCgcCpf1 = RD.Item("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If


                    If RD.Item("Cd_Cmc7Rec") IsNot DBNull.Value Then
                        .CdCmc7Rec = RD.Item("Cd_Cmc7Rec")
                    Else
                        .CdCmc7Rec = String.Empty
                    End If


                    If RD.Item("Cd_ContaRec") IsNot DBNull.Value Then
                        .CdContaRec = RD.Item("Cd_ContaRec")
                    Else
                        .CdContaRec = String.Empty
                    End If


                    ' CdPessoaUsuaria is the third part of the key that the lookup uses and that
                    ' is copied into the link record.
                    If RD.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = RD.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If


                    If RD.Item("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
                        .CdSequencialCartaFrete = RD.Item("Cd_SequencialCartaFrete")
                    Else
                        .CdSequencialCartaFrete = Nothing
                    End If


                    If RD.Item("Cd_Tipo0") IsNot DBNull.Value Then
                        .CdTipo0 = RD.Item("Cd_Tipo0")
                    Else
                        .CdTipo0 = Nothing
                    End If


                    If RD.Item("Cd_Tipo1") IsNot DBNull.Value Then
                        .CdTipo1 = RD.Item("Cd_Tipo1")
                    Else
                        .CdTipo1 = Nothing
                    End If


                    ' The receipt-type code, the adjustment flag and the status flags are copied
                    ' as read and fall back to Nothing.
                    If RD.Item("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = RD.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = Nothing
                    End If


                    ' Dt_Lancamento is copied as read. Only Dt_Recebimento is truncated in the
                    ' link loop.
                    If RD.Item("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = RD.Item("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If


                    ' A null payment date becomes the type's default if DtRecebimento is a Date.
                    ' The truncation below leaves that value as it is, since it is already at
                    ' midnight.
                    If RD.Item("Dt_Recebimento") IsNot DBNull.Value Then
                        .DtRecebimento = RD.Item("Dt_Recebimento")
                    Else
                        .DtRecebimento = Nothing
                    End If


                    If RD.Item("Ic_AjusteTipoRecebimento") IsNot DBNull.Value Then
                        .IcAjusteTipoRecebimento = RD.Item("Ic_AjusteTipoRecebimento")
                    Else
                        .IcAjusteTipoRecebimento = Nothing
                    End If


                    If RD.Item("Ic_Depositado") IsNot DBNull.Value Then
                        .IcDepositado = RD.Item("Ic_Depositado")
                    Else
                        .IcDepositado = Nothing
                    End If

                    If RD.Item("Ic_Recebido") IsNot DBNull.Value Then
                        .IcRecebido = RD.Item("Ic_Recebido")
                    Else
                        .IcRecebido = Nothing
                    End If


                    If RD.Item("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = RD.Item("Ic_Suprimento")
                    Else
                        .IcSuprimento = Nothing
                    End If


                    If RD.Item("Nm_IdDocumentoRec") IsNot DBNull.Value Then
                        .NmIdDocumentoRec = RD.Item("Nm_IdDocumentoRec")
                    Else
                        .NmIdDocumentoRec = String.Empty
                    End If


                    If RD.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = RD.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If


                    ' No_Recebimento stays on the BO. The link record takes its number from the
                    ' lookup or from _incluir, not from this field.
                    If RD.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = RD.Item("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If


                    If RD.Item("No_Sangria") IsNot DBNull.Value Then
                        .NoSangria = RD.Item("No_Sangria")
                    Else
                        .NoSangria = Nothing
                    End If


                    If RD.Item("Qt_DiasAtraso") IsNot DBNull.Value Then
                        .QtDiasAtraso = RD.Item("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = Nothing
                    End If


                    If RD.Item("Tp_DocDebito") IsNot DBNull.Value Then
                        .TpDocDebito = RD.Item("Tp_DocDebito")
                    Else
                        .TpDocDebito = Nothing
                    End If


                    If RD.Item("Tp_Operacao") IsNot DBNull.Value Then
                        .TpOperacao = RD.Item("Tp_Operacao")
                    Else
                        .TpOperacao = Nothing
                    End If


                    If RD.Item("Tx_MoraRec") IsNot DBNull.Value Then
                        .TxMoraRec = RD.Item("Tx_MoraRec")
                    Else
                        .TxMoraRec = Nothing
                    End If


                    ' The amounts are copied as read, and the link step does not change any of
                    ' them.
                    If RD.Item("Vl_Amortizacao") IsNot DBNull.Value Then
                        .VlAmortizacao = RD.Item("Vl_Amortizacao")
                    Else
                        .VlAmortizacao = Nothing
                    End If


                    If RD.Item("Vl_JurosRec") IsNot DBNull.Value Then
                        .VlJurosRec = RD.Item("Vl_JurosRec")
                    Else
                        .VlJurosRec = Nothing
                    End If


                    If RD.Item("Vl_Recebimento") IsNot DBNull.Value Then
                        .VlRecebimento = RD.Item("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If

                End With
                ' Buffered in DAL order, and the link loop walks them in that same order.
                RecebimentosBO.Add(ItemRecebimentoBO)
                RaiseEvent DsAndamentoImpotacao("1")
            Loop
            ' The reader is closed before the link loop so BDados is free for the lookups and
            ' saves. The close in Finally covers a throw that happens before this line.
            If RD IsNot Nothing Then RD.Close()

            ' One RecebimentoCupomBO is reused for every payment in the list. Each pass has to set
            ' every field that _salvar writes, or the previous payment's value is saved again. The
            ' five fields below are set on every pass.
            RecebimentoCupomBO = New RecebimentoCupomBO(BDados)
            ' Payments are handled one at a time, in buffered order: a lookup, an insert when
            ' needed, and a link save for each one.
            For Each BO As RecebimentoBO In RecebimentosBO
                ' Reset for each payment before the lookup assigns it.
                NoRecebimento = 0

                'Trunca a data
                With RecebimentoCupomBO
                    ' The payment date is cut to midnight before the lookup below, so the lookup
                    ' and the link record both use the day only. A payment made at 14:35 becomes
                    ' 00:00 of the same day. A second payment for the same person, printer,
                    ' receipt and day then finds the first one instead of inserting again.
                    BO.DtRecebimento = New DateTime(BO.DtRecebimento.Year, BO.DtRecebimento.Month, BO.DtRecebimento.Day, 0, 0, 0, 0)
                    ' A result of 0 is treated as "not found". Any other value is the number of a
                    ' payment already stored, and that number is reused with no new insert.
                    NoRecebimento = ._existeRecebimento(BO.CdPessoaUsuaria, BO.DtRecebimento, BO.NoCupomFiscal, BO.NoImpressora)
                    ' The payment is inserted only when the lookup gave 0. The Integer returned by
                    ' _incluir becomes the number written into the link record below.
                    If NoRecebimento = 0 Then NoRecebimento = BO._incluir()

                    .NoRecebimento = NoRecebimento
                    ' The link's key fields come straight from the payment. A payment whose
                    ' printer fell back to 0 is therefore linked with printer 0.
                    .CdPessoaUsuaria = BO.CdPessoaUsuaria
                    .NoImpressora = BO.NoImpressora
                    .NoCupomFiscal = BO.NoCupomFiscal
                    ' The link's DtEmissao is the payment day, rebuilt from the already truncated
                    ' DtRecebimento. It is not a date read from the receipt.
                    .DtEmissao = New DateTime(BO.DtRecebimento.Year, BO.DtRecebimento.Month, BO.DtRecebimento.Day, 0, 0, 0, 0)
                    ' Saved once per payment in the list, whether the payment was just inserted or
                    ' already existed.
                    ._salvar(True)
                End With
                ' This is one tick per payment linked, on top of one per payment read above, so 40
                ' payments raise 80 ticks.
                RaiseEvent DsAndamentoImpotacao("1")
            Next
        Catch ex As Exception
            ' Passes the failure on, so the processing scope ends without Complete.
            Throw ex
        Finally
            If RD IsNot Nothing Then RD.Close()
        End Try
        ' True only when every payment has been linked.
        Return True
    End Function


    ''' <summary>
    ''' Builds the store's daily closings from the imported X/Z readings and saves each one with
    ''' _salvar(True). Only the read loop raises progress, and the save loop raises none, so 12
    ''' closings give 12 ticks.
    ''' </summary>
    Private Function _processarImportacaoReducaoZ() As Boolean
        ' Readings come from their own DAL, queried with 0 like the receipt step.
        Dim IMFDLeiturasX_ReducoesZDAL As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
        Dim RD As Data.Common.DbDataReader = Nothing
        ' All closings are buffered before any save.
        Dim ReducaoZListaBO As New List(Of ReducaoZBO)

        Try
            RD = IMFDLeiturasX_ReducoesZDAL._consultar(BDados, 0)

            Do While RD.Read()

                ' Each row becomes one ReducaoZBO on BDados, inside the processing scope.
                Dim BO As New ReducaoZBO(BDados)

                With BO

                    ' Al, Tp and Vl columns each come in 20 numbered slots, T01 to T20. Each slot
                    ' is copied to the property with the same number.
                    If RD.Item("Al_T01") IsNot DBNull.Value Then
                        .AlT01 = RD.Item("Al_T01")
                    Else
                        .AlT01 = Nothing
                    End If


                    If RD.Item("Al_T02") IsNot DBNull.Value Then
                        .AlT02 = RD.Item("Al_T02")
                    Else
                        .AlT02 = Nothing
                    End If


                    If RD.Item("Al_T03") IsNot DBNull.Value Then
                        .AlT03 = RD.Item("Al_T03")
                    Else
                        .AlT03 = Nothing
                    End If


                    If RD.Item("Al_T04") IsNot DBNull.Value Then
                        .AlT04 = RD.Item("Al_T04")
                    Else
                        .AlT04 = Nothing
                    End If


                    If RD.Item("Al_T05") IsNot DBNull.Value Then
                        .AlT05 = RD.Item("Al_T05")
                    Else
                        .AlT05 = Nothing
                    End If


                    If RD.Item("Al_T06") IsNot DBNull.Value Then
                        .AlT06 = RD.Item("Al_T06")
                    Else
                        .AlT06 = Nothing
                    End If


                    If RD.Item("Al_T07") IsNot DBNull.Value Then
                        .AlT07 = RD.Item("Al_T07")
                    Else
                        .AlT07 = Nothing
                    End If


                    If RD.Item("Al_T08") IsNot DBNull.Value Then
                        .AlT08 = RD.Item("Al_T08")
                    Else
                        .AlT08 = Nothing
                    End If


                    If RD.Item("Al_T09") IsNot DBNull.Value Then
                        .AlT09 = RD.Item("Al_T09")
                    Else
                        .AlT09 = Nothing
                    End If


                    If RD.Item("Al_T10") IsNot DBNull.Value Then
                        .AlT10 = RD.Item("Al_T10")
                    Else
                        .AlT10 = Nothing
                    End If


                    If RD.Item("Al_T11") IsNot DBNull.Value Then
                        .AlT11 = RD.Item("Al_T11")
                    Else
                        .AlT11 = Nothing
                    End If


                    If RD.Item("Al_T12") IsNot DBNull.Value Then
                        .AlT12 = RD.Item("Al_T12")
                    Else
                        .AlT12 = Nothing
                    End If


                    If RD.Item("Al_T13") IsNot DBNull.Value Then
                        .AlT13 = RD.Item("Al_T13")
                    Else
                        .AlT13 = Nothing
                    End If


                    If RD.Item("Al_T14") IsNot DBNull.Value Then
                        .AlT14 = RD.Item("Al_T14")
                    Else
                        .AlT14 = Nothing
                    End If


                    If RD.Item("Al_T15") IsNot DBNull.Value Then
                        .AlT15 = RD.Item("Al_T15")
                    Else
                        .AlT15 = Nothing
                    End If


                    If RD.Item("Al_T16") IsNot DBNull.Value Then
                        .AlT16 = RD.Item("Al_T16")
                    Else
                        .AlT16 = Nothing
                    End If


                    If RD.Item("Al_T17") IsNot DBNull.Value Then
                        .AlT17 = RD.Item("Al_T17")
                    Else
                        .AlT17 = Nothing
                    End If


                    If RD.Item("Al_T18") IsNot DBNull.Value Then
                        .AlT18 = RD.Item("Al_T18")
                    Else
                        .AlT18 = Nothing
                    End If


                    If RD.Item("Al_T19") IsNot DBNull.Value Then
                        .AlT19 = RD.Item("Al_T19")
                    Else
                        .AlT19 = Nothing
                    End If


                    If RD.Item("Al_T20") IsNot DBNull.Value Then
                        .AlT20 = RD.Item("Al_T20")
                    Else
                        .AlT20 = Nothing
                    End If


                    ' Company identifiers and the ECF descriptions fall back to String.Empty.
                    If RD.Item("Cd_IEstadualEmpresaUsuariaECF") IsNot DBNull.Value Then
                        .CdIEstadualEmpresaUsuariaECF = RD.Item("Cd_IEstadualEmpresaUsuariaECF")
                    Else
                        .CdIEstadualEmpresaUsuariaECF = String.Empty
                    End If


                    If RD.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = RD.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If


                    If RD.Item("Ds_ContadorEspecificoOperacoesNaoFiscais") IsNot DBNull.Value Then
                        .DsContadorEspecificoOperacoesNaoFiscais = RD.Item("Ds_ContadorEspecificoOperacoesNaoFiscais")
                    Else
                        .DsContadorEspecificoOperacoesNaoFiscais = String.Empty
                    End If


                    If RD.Item("Ds_ContadorEspecificoRelatoriosGerenciais") IsNot DBNull.Value Then
                        .DsContadorEspecificoRelatoriosGerenciais = RD.Item("Ds_ContadorEspecificoRelatoriosGerenciais")
                    Else
                        .DsContadorEspecificoRelatoriosGerenciais = String.Empty
                    End If


                    If RD.Item("Ds_LetraIndicativaMemoriaAdicional") IsNot DBNull.Value Then
                        .DsLetraIndicativaMemoriaAdicional = RD.Item("Ds_LetraIndicativaMemoriaAdicional")
                    Else
                        .DsLetraIndicativaMemoriaAdicional = String.Empty
                    End If


                    If RD.Item("Ds_MarcaECF") IsNot DBNull.Value Then
                        .DsMarcaECF = RD.Item("Ds_MarcaECF")
                    Else
                        .DsMarcaECF = String.Empty
                    End If


                    If RD.Item("Ds_ModeloECF") IsNot DBNull.Value Then
                        .DsModeloECF = RD.Item("Ds_ModeloECF")
                    Else
                        .DsModeloECF = String.Empty
                    End If


                    If RD.Item("Ds_TipoECF") IsNot DBNull.Value Then
                        .DsTipoECF = RD.Item("Ds_TipoECF")
                    Else
                        .DsTipoECF = String.Empty
                    End If


                    If RD.Item("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") IsNot DBNull.Value Then
                        .DsTotalizadoresParciaisNaoSujeitosAoICMS = RD.Item("Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
                    Else
                        .DsTotalizadoresParciaisNaoSujeitosAoICMS = String.Empty
                    End If


                    If RD.Item("Ds_VersaoSoftwareBasicoECF") IsNot DBNull.Value Then
                        .DsVersaoSoftwareBasicoECF = RD.Item("Ds_VersaoSoftwareBasicoECF")
                    Else
                        .DsVersaoSoftwareBasicoECF = String.Empty
                    End If


                    ' Read here and used again just below: Dt_Movimento falls back to this same
                    ' column when it is null.
                    If RD.Item("Dt_EmissaoReducaoZ") IsNot DBNull.Value Then
                        .DtEmissaoReducaoZ = RD.Item("Dt_EmissaoReducaoZ")
                    Else
                        .DtEmissaoReducaoZ = Nothing
                    End If


                    If RD.Item("Dt_InstalacaoSoftwareECF") IsNot DBNull.Value Then
                        .DtInstalacaoSoftwareECF = RD.Item("Dt_InstalacaoSoftwareECF")
                    Else
                        .DtInstalacaoSoftwareECF = Nothing
                    End If


                    If RD.Item("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = RD.Item("Dt_Movimento")
                    Else
                        ' When Dt_Movimento is null, the movement date falls back to
                        ' Dt_EmissaoReducaoZ from the same row.
                        .DtMovimento = RD.Item("Dt_EmissaoReducaoZ")
                    End If


                    If RD.Item("Ic_PermiteDescontoISS") IsNot DBNull.Value Then
                        .IcPermiteDescontoISS = RD.Item("Ic_PermiteDescontoISS")
                    Else
                        .IcPermiteDescontoISS = Nothing
                    End If


                    If RD.Item("No_CnpjEmpresaUsuariaECF") IsNot DBNull.Value Then
                        .NoCnpjEmpresaUsuariaECF = RD.Item("No_CnpjEmpresaUsuariaECF")
                    Else
                        .NoCnpjEmpresaUsuariaECF = String.Empty
                    End If


                    ' The counters are copied as read, each falling back to Nothing. None of them
                    ' is derived from another here.
                    If RD.Item("No_ContadorComprovantesDebitoOuCredito") IsNot DBNull.Value Then
                        .NoContadorComprovantesDebitoOuCredito = RD.Item("No_ContadorComprovantesDebitoOuCredito")
                    Else
                        .NoContadorComprovantesDebitoOuCredito = Nothing
                    End If


                    If RD.Item("No_ContadorComprovantesDebitoOuCreditoCancelados") IsNot DBNull.Value Then
                        .NoContadorComprovantesDebitoOuCreditoCancelados = RD.Item("No_ContadorComprovantesDebitoOuCreditoCancelados")
                    Else
                        .NoContadorComprovantesDebitoOuCreditoCancelados = Nothing
                    End If


                    If RD.Item("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") IsNot DBNull.Value Then
                        .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = RD.Item("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
                    Else
                        .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = Nothing
                    End If


                    If RD.Item("No_ContadorCupomFiscal") IsNot DBNull.Value Then
                        .NoContadorCupomFiscal = RD.Item("No_ContadorCupomFiscal")
                    Else
                        .NoContadorCupomFiscal = Nothing
                    End If


                    If RD.Item("No_ContadorCupomFiscalCancelado") IsNot DBNull.Value Then
                        .NoContadorCupomFiscalCancelado = RD.Item("No_ContadorCupomFiscalCancelado")
                    Else
                        .NoContadorCupomFiscalCancelado = Nothing
                    End If


                    If RD.Item("No_ContadorFitaDetalheEmitida") IsNot DBNull.Value Then
                        .NoContadorFitaDetalheEmitida = RD.Item("No_ContadorFitaDetalheEmitida")
                    Else
                        .NoContadorFitaDetalheEmitida = Nothing
                    End If


                    If RD.Item("No_ContadorGeralOperacoesNaoFiscais") IsNot DBNull.Value Then
                        .NoContadorGeralOperacoesNaoFiscais = RD.Item("No_ContadorGeralOperacoesNaoFiscais")
                    Else
                        .NoContadorGeralOperacoesNaoFiscais = Nothing
                    End If


                    If RD.Item("No_ContadorGeralRelatorioGerencial") IsNot DBNull.Value Then
                        .NoContadorGeralRelatorioGerencial = RD.Item("No_ContadorGeralRelatorioGerencial")
                    Else
                        .NoContadorGeralRelatorioGerencial = Nothing
                    End If


                    If RD.Item("No_ContadorOperacaoNaoFiscalCancelada") IsNot DBNull.Value Then
                        .NoContadorOperacaoNaoFiscalCancelada = RD.Item("No_ContadorOperacaoNaoFiscalCancelada")
                    Else
                        .NoContadorOperacaoNaoFiscalCancelada = Nothing
                    End If


                    If RD.Item("No_ContadorReducaoZ") IsNot DBNull.Value Then
                        .NoContadorReducaoZ = RD.Item("No_ContadorReducaoZ")
                    Else
                        .NoContadorReducaoZ = Nothing
                    End If


                    If RD.Item("No_ContadorReinicioDeOperacao") IsNot DBNull.Value Then
                        .NoContadorReinicioDeOperacao = RD.Item("No_ContadorReinicioDeOperacao")
                    Else
                        .NoContadorReinicioDeOperacao = Nothing
                    End If


                    ' No_Impressora falls back to Nothing here, not to the explicit 0 used in the
                    ' receipt step.
                    If RD.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = RD.Item("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If


                    If RD.Item("No_ModoEmissaoReducaoZ") IsNot DBNull.Value Then
                        .NoModoEmissaoReducaoZ = RD.Item("No_ModoEmissaoReducaoZ")
                    Else
                        .NoModoEmissaoReducaoZ = Nothing
                    End If


                    If RD.Item("No_OrdemUsuario") IsNot DBNull.Value Then
                        .NoOrdemUsuario = RD.Item("No_OrdemUsuario")
                    Else
                        .NoOrdemUsuario = Nothing
                    End If


                    ' No_Serie is the one serial-number field, and it falls back to String.Empty.
                    If RD.Item("No_Serie") IsNot DBNull.Value Then
                        .NoSerie = RD.Item("No_Serie")
                    Else
                        .NoSerie = String.Empty
                    End If


                    If RD.Item("Qt_ContOperacoes") IsNot DBNull.Value Then
                        .QtContOperacoes = RD.Item("Qt_ContOperacoes")
                    Else
                        .QtContOperacoes = Nothing
                    End If


                    If RD.Item("Qt_ContReducoes") IsNot DBNull.Value Then
                        .QtContReducoes = RD.Item("Qt_ContReducoes")
                    Else
                        .QtContReducoes = Nothing
                    End If


                    ' The Tp slots follow the same twenty-slot numbering as the Al slots above.
                    If RD.Item("Tp_T01") IsNot DBNull.Value Then
                        .TpT01 = RD.Item("Tp_T01")
                    Else
                        .TpT01 = Nothing
                    End If


                    If RD.Item("Tp_T02") IsNot DBNull.Value Then
                        .TpT02 = RD.Item("Tp_T02")
                    Else
                        .TpT02 = Nothing
                    End If


                    If RD.Item("Tp_T03") IsNot DBNull.Value Then
                        .TpT03 = RD.Item("Tp_T03")
                    Else
                        .TpT03 = Nothing
                    End If


                    If RD.Item("Tp_T04") IsNot DBNull.Value Then
                        .TpT04 = RD.Item("Tp_T04")
                    Else
                        .TpT04 = Nothing
                    End If


                    If RD.Item("Tp_T05") IsNot DBNull.Value Then
                        .TpT05 = RD.Item("Tp_T05")
                    Else
                        .TpT05 = Nothing
                    End If


                    If RD.Item("Tp_T06") IsNot DBNull.Value Then
                        .TpT06 = RD.Item("Tp_T06")
                    Else
                        .TpT06 = Nothing
                    End If


                    If RD.Item("Tp_T07") IsNot DBNull.Value Then
                        .TpT07 = RD.Item("Tp_T07")
                    Else
                        .TpT07 = Nothing
                    End If


                    If RD.Item("Tp_T08") IsNot DBNull.Value Then
                        .TpT08 = RD.Item("Tp_T08")
                    Else
                        .TpT08 = Nothing
                    End If


                    If RD.Item("Tp_T09") IsNot DBNull.Value Then
                        .TpT09 = RD.Item("Tp_T09")
                    Else
                        .TpT09 = Nothing
                    End If


                    If RD.Item("Tp_T10") IsNot DBNull.Value Then
                        .TpT10 = RD.Item("Tp_T10")
                    Else
                        .TpT10 = Nothing
                    End If


                    If RD.Item("Tp_T11") IsNot DBNull.Value Then
                        .TpT11 = RD.Item("Tp_T11")
                    Else
                        .TpT11 = Nothing
                    End If


                    If RD.Item("Tp_T12") IsNot DBNull.Value Then
                        .TpT12 = RD.Item("Tp_T12")
                    Else
                        .TpT12 = Nothing
                    End If


                    If RD.Item("Tp_T13") IsNot DBNull.Value Then
                        .TpT13 = RD.Item("Tp_T13")
                    Else
                        .TpT13 = Nothing
                    End If


                    If RD.Item("Tp_T14") IsNot DBNull.Value Then
                        .TpT14 = RD.Item("Tp_T14")
                    Else
                        .TpT14 = Nothing
                    End If


                    If RD.Item("Tp_T15") IsNot DBNull.Value Then
                        .TpT15 = RD.Item("Tp_T15")
                    Else
                        .TpT15 = Nothing
                    End If


                    If RD.Item("Tp_T16") IsNot DBNull.Value Then
                        .TpT16 = RD.Item("Tp_T16")
                    Else
                        .TpT16 = Nothing
                    End If


                    If RD.Item("Tp_T17") IsNot DBNull.Value Then
                        .TpT17 = RD.Item("Tp_T17")
                    Else
                        .TpT17 = Nothing
                    End If


                    If RD.Item("Tp_T18") IsNot DBNull.Value Then
                        .TpT18 = RD.Item("Tp_T18")
                    Else
                        .TpT18 = Nothing
                    End If


                    If RD.Item("Tp_T19") IsNot DBNull.Value Then
                        .TpT19 = RD.Item("Tp_T19")
                    Else
                        .TpT19 = Nothing
                    End If


                    If RD.Item("Tp_T20") IsNot DBNull.Value Then
                        .TpT20 = RD.Item("Tp_T20")
                    Else
                        .TpT20 = Nothing
                    End If


                    ' The ICMS and ISS totals for additions, cancellations and discounts are
                    ' copied as read.
                    If RD.Item("Vl_AcrescimosICMS") IsNot DBNull.Value Then
                        .VlAcrescimosICMS = RD.Item("Vl_AcrescimosICMS")
                    Else
                        .VlAcrescimosICMS = Nothing
                    End If


                    If RD.Item("Vl_AcrescimosISS") IsNot DBNull.Value Then
                        .VlAcrescimosISS = RD.Item("Vl_AcrescimosISS")
                    Else
                        .VlAcrescimosISS = Nothing
                    End If


                    If RD.Item("Vl_CancelamentosICMS") IsNot DBNull.Value Then
                        .VlCancelamentosICMS = RD.Item("Vl_CancelamentosICMS")
                    Else
                        .VlCancelamentosICMS = Nothing
                    End If


                    If RD.Item("Vl_CancelamentosISS") IsNot DBNull.Value Then
                        .VlCancelamentosISS = RD.Item("Vl_CancelamentosISS")
                    Else
                        .VlCancelamentosISS = Nothing
                    End If


                    If RD.Item("Vl_DescontosICMS") IsNot DBNull.Value Then
                        .VlDescontosICMS = RD.Item("Vl_DescontosICMS")
                    Else
                        .VlDescontosICMS = Nothing
                    End If


                    If RD.Item("Vl_DescontosISS") IsNot DBNull.Value Then
                        .VlDescontosISS = RD.Item("Vl_DescontosISS")
                    Else
                        .VlDescontosISS = Nothing
                    End If


                    If RD.Item("Vl_GTotalFinal") IsNot DBNull.Value Then
                        .VlGTotalFinal = RD.Item("Vl_GTotalFinal")
                    Else
                        .VlGTotalFinal = Nothing
                    End If


                    If RD.Item("Vl_IsentasICMS") IsNot DBNull.Value Then
                        .VlIsentasICMS = RD.Item("Vl_IsentasICMS")
                    Else
                        .VlIsentasICMS = Nothing
                    End If


                    If RD.Item("Vl_IsentasISS") IsNot DBNull.Value Then
                        .VlIsentasISS = RD.Item("Vl_IsentasISS")
                    Else
                        .VlIsentasISS = Nothing
                    End If


                    If RD.Item("Vl_NaoIncidenciaICMS") IsNot DBNull.Value Then
                        .VlNaoIncidenciaICMS = RD.Item("Vl_NaoIncidenciaICMS")
                    Else
                        .VlNaoIncidenciaICMS = Nothing
                    End If


                    If RD.Item("Vl_NaoIncidenciaISS") IsNot DBNull.Value Then
                        .VlNaoIncidenciaISS = RD.Item("Vl_NaoIncidenciaISS")
                    Else
                        .VlNaoIncidenciaISS = Nothing
                    End If


                    If RD.Item("Vl_SubTribICMS") IsNot DBNull.Value Then
                        .VlSubTribICMS = RD.Item("Vl_SubTribICMS")
                    Else
                        .VlSubTribICMS = Nothing
                    End If


                    If RD.Item("Vl_SubTribISS") IsNot DBNull.Value Then
                        .VlSubTribISS = RD.Item("Vl_SubTribISS")
                    Else
                        .VlSubTribISS = Nothing
                    End If


                    ' The Vl slots complete the set. For each slot number N from T01 to T20, AlTN,
                    ' TpTN and VlTN come from Al_TN, Tp_TN and Vl_TN of the same row.
                    If RD.Item("Vl_T01") IsNot DBNull.Value Then
                        .VlT01 = RD.Item("Vl_T01")
                    Else
                        .VlT01 = Nothing
                    End If


                    If RD.Item("Vl_T02") IsNot DBNull.Value Then
                        .VlT02 = RD.Item("Vl_T02")
                    Else
                        .VlT02 = Nothing
                    End If


                    If RD.Item("Vl_T03") IsNot DBNull.Value Then
                        .VlT03 = RD.Item("Vl_T03")
                    Else
                        .VlT03 = Nothing
                    End If


                    If RD.Item("Vl_T04") IsNot DBNull.Value Then
                        .VlT04 = RD.Item("Vl_T04")
                    Else
                        .VlT04 = Nothing
                    End If


                    If RD.Item("Vl_T05") IsNot DBNull.Value Then
                        .VlT05 = RD.Item("Vl_T05")
                    Else
                        .VlT05 = Nothing
                    End If


                    If RD.Item("Vl_T06") IsNot DBNull.Value Then
                        .VlT06 = RD.Item("Vl_T06")
                    Else
                        .VlT06 = Nothing
                    End If


                    If RD.Item("Vl_T07") IsNot DBNull.Value Then
                        .VlT07 = RD.Item("Vl_T07")
                    Else
                        .VlT07 = Nothing
                    End If


                    If RD.Item("Vl_T08") IsNot DBNull.Value Then
                        .VlT08 = RD.Item("Vl_T08")
                    Else
                        .VlT08 = Nothing
                    End If


                    If RD.Item("Vl_T09") IsNot DBNull.Value Then
                        .VlT09 = RD.Item("Vl_T09")
                    Else
                        .VlT09 = Nothing
                    End If


                    If RD.Item("Vl_T10") IsNot DBNull.Value Then
                        .VlT10 = RD.Item("Vl_T10")
                    Else
                        .VlT10 = Nothing
                    End If


                    If RD.Item("Vl_T11") IsNot DBNull.Value Then
                        .VlT11 = RD.Item("Vl_T11")
                    Else
                        .VlT11 = Nothing
                    End If


                    If RD.Item("Vl_T12") IsNot DBNull.Value Then
                        .VlT12 = RD.Item("Vl_T12")
                    Else
                        .VlT12 = Nothing
                    End If


                    If RD.Item("Vl_T13") IsNot DBNull.Value Then
                        .VlT13 = RD.Item("Vl_T13")
                    Else
                        .VlT13 = Nothing
                    End If


                    If RD.Item("Vl_T14") IsNot DBNull.Value Then
                        .VlT14 = RD.Item("Vl_T14")
                    Else
                        .VlT14 = Nothing
                    End If


                    If RD.Item("Vl_T15") IsNot DBNull.Value Then
                        .VlT15 = RD.Item("Vl_T15")
                    Else
                        .VlT15 = Nothing
                    End If


                    If RD.Item("Vl_T16") IsNot DBNull.Value Then
                        .VlT16 = RD.Item("Vl_T16")
                    Else
                        .VlT16 = Nothing
                    End If


                    If RD.Item("Vl_T17") IsNot DBNull.Value Then
                        .VlT17 = RD.Item("Vl_T17")
                    Else
                        .VlT17 = Nothing
                    End If


                    If RD.Item("Vl_T18") IsNot DBNull.Value Then
                        .VlT18 = RD.Item("Vl_T18")
                    Else
                        .VlT18 = Nothing
                    End If


                    If RD.Item("Vl_T19") IsNot DBNull.Value Then
                        .VlT19 = RD.Item("Vl_T19")
                    Else
                        .VlT19 = Nothing
                    End If


                    If RD.Item("Vl_T20") IsNot DBNull.Value Then
                        .VlT20 = RD.Item("Vl_T20")
                    Else
                        .VlT20 = Nothing
                    End If


                    ' The non-fiscal totalizers close the mapping, and each falls back to Nothing.
                    If RD.Item("Vl_TotalizadorAcrescimosNaoFiscais") IsNot DBNull.Value Then
                        .VlTotalizadorAcrescimosNaoFiscais = RD.Item("Vl_TotalizadorAcrescimosNaoFiscais")
                    Else
                        .VlTotalizadorAcrescimosNaoFiscais = Nothing
                    End If


                    If RD.Item("Vl_TotalizadorCancelamentosNaoFiscais") IsNot DBNull.Value Then
                        .VlTotalizadorCancelamentosNaoFiscais = RD.Item("Vl_TotalizadorCancelamentosNaoFiscais")
                    Else
                        .VlTotalizadorCancelamentosNaoFiscais = Nothing
                    End If


                    If RD.Item("Vl_TotalizadorDescontosNaoFiscais") IsNot DBNull.Value Then
                        .VlTotalizadorDescontosNaoFiscais = RD.Item("Vl_TotalizadorDescontosNaoFiscais")
                    Else
                        .VlTotalizadorDescontosNaoFiscais = Nothing
                    End If


                    If RD.Item("Vl_TotalizadorSangria") IsNot DBNull.Value Then
                        .VlTotalizadorSangria = RD.Item("Vl_TotalizadorSangria")
                    Else
                        .VlTotalizadorSangria = Nothing
                    End If


                    If RD.Item("Vl_TotalizadorSuprimento") IsNot DBNull.Value Then
                        .VlTotalizadorSuprimento = RD.Item("Vl_TotalizadorSuprimento")
                    Else
                        .VlTotalizadorSuprimento = Nothing
                    End If

                End With

                ' Buffered in DAL order while the reader is still open.
                ReducaoZListaBO.Add(BO)
                RaiseEvent DsAndamentoImpotacao("1")
            Loop
            ' Saves start only after this close, so the reader no longer holds BDados when they
            ' run.
            If RD IsNot Nothing Then RD.Close()

            ' Each closing is saved with _salvar(True), in the order the DAL returned the rows.
            For Each BO As ReducaoZBO In ReducaoZListaBO
                ' A throw here stops the loop. Closings saved before it are discarded with the
                ' scope, because Complete is never reached.
                BO._salvar(True)
            Next
        Catch ex As Exception
            ' Passing the exception on ends processing as the last step, and the whole scope rolls
            ' back.
            Throw ex
        Finally
            ' Closes the reader only when the failure came before the earlier Close.
            If RD IsNot Nothing Then RD.Close()
        End Try

        ' True only after every closing has been saved.
        Return True
    End Function

#End Region

#End Region

#End Region

End Class
