' Reads, saves and deletes rows of the parameter table through an IParametroDAL that
' FabricaDeDados builds anew in each method. It also installs or drops synchronization triggers,
' runs queued database tasks, and walks the database structure forward one version at a time. Most
' public query and write methods follow the same path: open BDados, check _acessoPermitido while
' the connection is open, call the DAL, and close BDados in a Finally block. Saves and deletes
' close the connection used for the permission check and reopen it inside a new TransactionScope,
' so their work is kept only when Complete is reached. The structure upgrade keeps state across
' two calls of a private helper: it saves the connection string in ConnectionStringAtual, switches
' the login before the connection opens, and restores the string only after the connection has
' been closed.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' Business object for the Parametro table. It reads and saves the parameter rows, creates and
''' drops the synchronization triggers, runs pending database tasks and upgrades the database
''' structure. Every public method that touches the database opens BDados and closes it before
''' returning. The Friend query methods leave the connection to the caller.
''' </summary>
Public Class ParametroBP

#Region "-> Atributos <-"
    ''' <summary>
    ''' Shared by every method of this class and reached through the BDados property. It is set by
    ''' the module constructor or the Friend constructor and can be replaced through the property
    ''' setter. Each ParametroBO this class creates, saves, inserts, alters or deletes is handed
    ''' this same object, either through its constructor or through DefinirBDados. Opening and
    ''' closing here therefore governs the connection those objects use during the call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user whose record _acessoPermitido looks up, and the user passed on to each
    ''' ControleDeSincronizacaoBP built here. Only the constructors assign it, so it stays fixed for
    ''' the life of the instance.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Backing field for UsuarioSistemaVO. It stays Nothing until the first read or an explicit
    ''' set. TarefaBDBP instances built by _tarefaBDBP receive this user instead of _usuarioVO.
    ''' </summary>
    Private _usuarioSistemaVO As UsuarioVO

    ''' <summary>
    ''' The connection string saved at the start of a structure upgrade and put back at its end.
    ''' Only a call to _trocarUsuarioDaConexaoParaAtualizarBD with True writes it, and it keeps its
    ''' value after the upgrade finishes. A restore without a fresh save on the same instance
    ''' therefore puts back the string from the previous run.
    ''' </summary>
    Private ConnectionStringAtual As String = String.Empty
    ''' <summary>
    ''' Rebuilt from String.Empty on each switch to the sAtualizacao5 login and assigned to the
    ''' connection once its timeout segment has been appended. It is never used to restore anything;
    ''' the restore reads ConnectionStringAtual.
    ''' </summary>
    Private ConnectionStringAlterada As String = String.Empty

#End Region

#Region "-> construtores <-"
    ''' <summary>
    ''' Always throws: an instance needs a module to choose its database.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Chooses the database by module. Each listed module value creates a BancoDeDados for that
    ''' same module, with an empty text as the second argument. Both parameters are ByRef, but
    ''' neither is reassigned here, so the caller's variables keep their values.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' A module not listed here leaves _BDados as Nothing, and the first call that opens the
        ' connection then fails.
        Select Case NoModuloSistema
            Case Is = Comum.Enumerador.ModuloSistema.PADRAO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PADRAO, "")

            Case Is = Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")

            Case Is = Comum.Enumerador.ModuloSistema.RETAGIL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RETAGIL, "")

            Case Is = Comum.Enumerador.ModuloSistema.SINCRONIZADOR
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SINCRONIZADOR, "")

            Case Is = Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")

            Case Is = Comum.Enumerador.ModuloSistema.GAB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GAB, "")

            Case Is = Comum.Enumerador.ModuloSistema.LANSOFT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LANSOFT, "")

            Case Is = Comum.Enumerador.ModuloSistema.CONTROLADOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTROLADOR, "")

            Case Is = Comum.Enumerador.ModuloSistema.GERENCIALTOT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GERENCIALTOT, "")

            Case Is = Comum.Enumerador.ModuloSistema.PAF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF, "")

            Case Is = Comum.Enumerador.ModuloSistema.REDE_SONDA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.REDE_SONDA, "")
            Case Is = Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
        End Select

        ' Assigned after the Select, so the user is stored even when no case matched and _BDados
        ' stayed Nothing.
        _usuarioVO = UsuarioVO
    End Sub


    'ESTE METODO SO PODE SER UTILIZADO PELO ContextoBP,para depois outro BP converter o Contexto.UsuarioSistemaVO
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        ' No module choice is made here. The BancoDeDados given by the caller is used as it comes,
        ' together with whatever connection state it has. Every open and close this class performs
        ' then acts on that caller-supplied object.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reaches the connection through this property, so a value set here takes effect
    ''' on the next call. Setting it to Nothing makes the next AbrirConexao call throw
    ''' NullReferenceException.
    ''' </summary>
    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(ByVal value As BancoDeDados)
            _BDados = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Read-only to callers. Only the constructors assign the backing field, so the user cannot be
    ''' changed after construction.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Built on first read from the system user constants. A value given to the setter is kept, and
    ''' setting Nothing makes the next read build the default again.
    ''' </summary>
    Public Property UsuarioSistemaVO() As UsuarioVO
        Get
            If _usuarioSistemaVO Is Nothing Then
                _usuarioSistemaVO = New UsuarioVO
                _usuarioSistemaVO.NmUsuario = Constante.USUARIOSISTEMA
                _usuarioSistemaVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
            End If

            Return _usuarioSistemaVO
        End Get
        Set(ByVal value As UsuarioVO)
            _usuarioSistemaVO = value
        End Set
    End Property

    Public Event AndamentoParametro(ByVal DsAndamento As String)

#Region "-> Metodos Publicos <-"

    ''' <summary>
    ''' Opens the connection, checks permission, and maps every row of the parameter query into a
    ''' ParametroBO. An empty result returns an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar() As List(Of ParametroBO)
        ' A new DAL object is requested from the factory on each call, so no DAL state carries
        ' over between calls of this class.
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        ' Starts as Nothing so the Finally block can tell whether the query ever returned a
        ' reader. A failure while opening the connection, or in the permission check, leaves it
        ' Nothing.
        Dim dr As DbDataReader = Nothing
        Dim ParametroBOCol As New List(Of ParametroBO)

        Try
            BDados.AbrirConexao()

            ' The check needs the connection opened just above, because the user lookup runs on
            ' BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader is produced on the open BDados connection and consumed row by row below.
            ' It has to stay open until the loop ends, which is why the Finally block closes it
            ' rather than the code right after the loop.
            dr = _dao._consultar(BDados)

            While dr.Read()

                ' A new ParametroBO is made for each row, and each one is bound to this class's
                ' BDados. All objects in the returned list therefore refer to the same connection
                ' object, and that connection is closed again before the list is returned.
                Dim ParametroBO As New ParametroBO(BDados)
                With ParametroBO

                    ' CType(Nothing, Boolean) is False and CType(Nothing, Integer) is 0, so a NULL
                    ' column cannot be told apart from a stored False or 0. Each column name must
                    ' exist in the result, or the reader's indexer throws.
                    If Not dr("Ic_UtilizaSinconizacaoDoBancoDeDados") Is DBNull.Value Then ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(dr("Ic_UtilizaSinconizacaoDoBancoDeDados"), Boolean) Else ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(Nothing, Boolean)
                    If Not dr("No_BD") Is DBNull.Value Then ParametroBO.NoBD = CType(dr("No_BD"), Integer) Else ParametroBO.NoBD = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacao") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacao = CType(dr("No_UltimaAtualizacao"), Integer) Else ParametroBO.NoUltimaAtualizacao = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoEnviada = CType(dr("No_UltimaAtualizacaoEnviada"), Integer) Else ParametroBO.NoUltimaAtualizacaoEnviada = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoRecebida = CType(dr("No_UltimaAtualizacaoRecebida"), Integer) Else ParametroBO.NoUltimaAtualizacaoRecebida = CType(Nothing, Integer)
                    If Not dr("No_UltimaCorrecaoAplicada") Is DBNull.Value Then ParametroBO.NoUltimaCorrecaoAplicada = CType(dr("No_UltimaCorrecaoAplicada"), Integer) Else ParametroBO.NoUltimaCorrecaoAplicada = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaLocalProcessadaServidor") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(dr("No_UltimaExclusaoLidaLocalProcessadaServidor"), Integer) Else ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaServidorProcessadaLocal") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(dr("No_UltimaExclusaoLidaServidorProcessadaLocal"), Integer) Else ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(Nothing, Integer)
                    If Not dr("No_VersaoBD") Is DBNull.Value Then ParametroBO.NoVersaoBD = CType(dr("No_VersaoBD"), Integer) Else ParametroBO.NoVersaoBD = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaNfe") Is DBNull.Value Then ParametroBO.NoVersaoMinimaNfe = CType(dr("No_VersaoMinimaNfe"), Integer) Else ParametroBO.NoVersaoMinimaNfe = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV = CType(dr("No_VersaoMinimaPermitidaPDV"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetFiscal") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(dr("No_VersaoMinimaPermitidaRetFiscal"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(dr("No_VersaoMinimaPermitidaRetGerencial"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaSincronizador") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(dr("No_VersaoMinimaPermitidaSincronizador"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(dr("No_VersaoMinimaPermitidaPDV5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(dr("No_VersaoMinimaPermitidaRetGerencial5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(Nothing, Integer)
                    If Not dr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(dr("Ic_PermitirSomenteCaixaSequencial1"), Boolean) Else ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(Nothing, Boolean)
                    If Not dr("Ic_UtilizaGatecash") Is DBNull.Value Then ParametroBO.IcUtilizaGatecash = CType(dr("Ic_UtilizaGatecash"), Boolean) Else ParametroBO.IcUtilizaGatecash = CType(Nothing, Boolean)
                    ' The member is written here as noVersaoMinimaPermitidaGAB with a lower-case
                    ' first letter. Visual Basic names are case-insensitive, so this reaches the
                    ' same property whatever case it was declared with.
                    If Not dr("No_VersaoMinimaPermitidaGAB") Is DBNull.Value Then ParametroBO.noVersaoMinimaPermitidaGAB = CType(dr("No_VersaoMinimaPermitidaGAB"), Integer) Else ParametroBO.noVersaoMinimaPermitidaGAB = CType(Nothing, Integer)
                    If Not dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade") Is DBNull.Value Then ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade"), Boolean) Else ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(Nothing, Boolean)
                    If Not dr("No_CheckSum") Is DBNull.Value Then ParametroBO.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else ParametroBO.NoCheckSum = CType(Nothing, Integer)
                End With

                ' Rows are added in the order the reader returns them. No sorting, filtering or
                ' duplicate check happens here.
                ParametroBOCol.Add(ParametroBO)

            End While

        Catch ex As Exception
            ' Rethrowing inside Catch still lets the Finally block close the connection and the
            ' reader before the exception reaches the caller.
            Throw ex
        Finally
            ' The connection is closed first and the reader afterwards. Both steps run whether the
            ' loop finished or threw, and the reader test covers failures that happened before
            ' _dao._consultar returned.
            BDados.FecharConexao()

            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Reached only when no exception escaped. The list holds one object per row read, from
        ' zero upward.
        Return ParametroBOCol
    End Function

    ''' <summary>
    ''' Reads only the first row. Extra rows are ignored, and an empty result returns Nothing.
    ''' </summary>
    Public Function Obter() As ParametroBO
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        Dim dr As DbDataReader = Nothing
        Dim objParametro As ParametroBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' This calls the DAL's _obter, not _consultar. Which rows it selects is decided in the
            ' DAL; this method only looks at the first row.
            dr = _dao._obter(BDados)

            ' Read is called once. True maps that row; False leaves objParametro as Nothing. Any
            ' further rows are never read.
            If dr.Read() Then

                Dim ParametroBO As New ParametroBO(BDados)
                With ParametroBO

                    If Not dr("Ic_UtilizaSinconizacaoDoBancoDeDados") Is DBNull.Value Then ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(dr("Ic_UtilizaSinconizacaoDoBancoDeDados"), Boolean) Else ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(Nothing, Boolean)
                    If Not dr("No_BD") Is DBNull.Value Then ParametroBO.NoBD = CType(dr("No_BD"), Integer) Else ParametroBO.NoBD = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacao") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacao = CType(dr("No_UltimaAtualizacao"), Integer) Else ParametroBO.NoUltimaAtualizacao = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoEnviada = CType(dr("No_UltimaAtualizacaoEnviada"), Integer) Else ParametroBO.NoUltimaAtualizacaoEnviada = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoRecebida = CType(dr("No_UltimaAtualizacaoRecebida"), Integer) Else ParametroBO.NoUltimaAtualizacaoRecebida = CType(Nothing, Integer)
                    If Not dr("No_UltimaCorrecaoAplicada") Is DBNull.Value Then ParametroBO.NoUltimaCorrecaoAplicada = CType(dr("No_UltimaCorrecaoAplicada"), Integer) Else ParametroBO.NoUltimaCorrecaoAplicada = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaLocalProcessadaServidor") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(dr("No_UltimaExclusaoLidaLocalProcessadaServidor"), Integer) Else ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaServidorProcessadaLocal") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(dr("No_UltimaExclusaoLidaServidorProcessadaLocal"), Integer) Else ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(Nothing, Integer)
                    If Not dr("No_VersaoBD") Is DBNull.Value Then ParametroBO.NoVersaoBD = CType(dr("No_VersaoBD"), Integer) Else ParametroBO.NoVersaoBD = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaNfe") Is DBNull.Value Then ParametroBO.NoVersaoMinimaNfe = CType(dr("No_VersaoMinimaNfe"), Integer) Else ParametroBO.NoVersaoMinimaNfe = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV = CType(dr("No_VersaoMinimaPermitidaPDV"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetFiscal") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(dr("No_VersaoMinimaPermitidaRetFiscal"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(dr("No_VersaoMinimaPermitidaRetGerencial"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaSincronizador") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(dr("No_VersaoMinimaPermitidaSincronizador"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(dr("No_VersaoMinimaPermitidaPDV5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(dr("No_VersaoMinimaPermitidaRetGerencial5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(Nothing, Integer)
                    If Not dr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(dr("Ic_PermitirSomenteCaixaSequencial1"), Boolean) Else ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(Nothing, Boolean)
                    If Not dr("Ic_UtilizaGatecash") Is DBNull.Value Then ParametroBO.IcUtilizaGatecash = CType(dr("Ic_UtilizaGatecash"), Boolean) Else ParametroBO.IcUtilizaGatecash = CType(Nothing, Boolean)
                    If Not dr("No_VersaoMinimaPermitidaGAB") Is DBNull.Value Then ParametroBO.noVersaoMinimaPermitidaGAB = CType(dr("No_VersaoMinimaPermitidaGAB"), Integer) Else ParametroBO.noVersaoMinimaPermitidaGAB = CType(Nothing, Integer)
                    If Not dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade") Is DBNull.Value Then ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade"), Boolean) Else ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(Nothing, Boolean)
                    If Not dr("No_CheckSum") Is DBNull.Value Then ParametroBO.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else ParametroBO.NoCheckSum = CType(Nothing, Integer)
                End With

                ' Assigned only after every column was mapped. A conversion error in the block
                ' above therefore makes the method throw, not return a half-filled object.
                objParametro = ParametroBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: the connection is closed, then the reader, on
            ' success and on error alike.
            BDados.FecharConexao()

            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return objParametro
    End Function

    ''' <summary>
    ''' For callers that have already opened BDados. Only the reader is closed here; the connection
    ''' is left as it was found.
    ''' </summary>
    Friend Function _consultar() As List(Of ParametroBO)
        ' Uses the same DAL call and column mapping as Consultar. Only the connection handling
        ' differs, since this method never opens or closes BDados.
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        Dim dr As DbDataReader = Nothing
        Dim ParametroBOCol As New List(Of ParametroBO)

        Try

            ' The permission lookup runs on whatever state the caller left BDados in, because this
            ' method never opens it.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _dao._consultar(BDados)

            While dr.Read()

                Dim ParametroBO As New ParametroBO(BDados)
                With ParametroBO

                    If Not dr("Ic_UtilizaSinconizacaoDoBancoDeDados") Is DBNull.Value Then ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(dr("Ic_UtilizaSinconizacaoDoBancoDeDados"), Boolean) Else ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(Nothing, Boolean)
                    If Not dr("No_BD") Is DBNull.Value Then ParametroBO.NoBD = CType(dr("No_BD"), Integer) Else ParametroBO.NoBD = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacao") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacao = CType(dr("No_UltimaAtualizacao"), Integer) Else ParametroBO.NoUltimaAtualizacao = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoEnviada = CType(dr("No_UltimaAtualizacaoEnviada"), Integer) Else ParametroBO.NoUltimaAtualizacaoEnviada = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoRecebida = CType(dr("No_UltimaAtualizacaoRecebida"), Integer) Else ParametroBO.NoUltimaAtualizacaoRecebida = CType(Nothing, Integer)
                    If Not dr("No_UltimaCorrecaoAplicada") Is DBNull.Value Then ParametroBO.NoUltimaCorrecaoAplicada = CType(dr("No_UltimaCorrecaoAplicada"), Integer) Else ParametroBO.NoUltimaCorrecaoAplicada = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaLocalProcessadaServidor") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(dr("No_UltimaExclusaoLidaLocalProcessadaServidor"), Integer) Else ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaServidorProcessadaLocal") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(dr("No_UltimaExclusaoLidaServidorProcessadaLocal"), Integer) Else ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(Nothing, Integer)
                    If Not dr("No_VersaoBD") Is DBNull.Value Then ParametroBO.NoVersaoBD = CType(dr("No_VersaoBD"), Integer) Else ParametroBO.NoVersaoBD = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaNfe") Is DBNull.Value Then ParametroBO.NoVersaoMinimaNfe = CType(dr("No_VersaoMinimaNfe"), Integer) Else ParametroBO.NoVersaoMinimaNfe = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV = CType(dr("No_VersaoMinimaPermitidaPDV"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetFiscal") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(dr("No_VersaoMinimaPermitidaRetFiscal"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(dr("No_VersaoMinimaPermitidaRetGerencial"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaSincronizador") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(dr("No_VersaoMinimaPermitidaSincronizador"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(dr("No_VersaoMinimaPermitidaPDV5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(dr("No_VersaoMinimaPermitidaRetGerencial5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(Nothing, Integer)
                    If Not dr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(dr("Ic_PermitirSomenteCaixaSequencial1"), Boolean) Else ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(Nothing, Boolean)
                    If Not dr("Ic_UtilizaGatecash") Is DBNull.Value Then ParametroBO.IcUtilizaGatecash = CType(dr("Ic_UtilizaGatecash"), Boolean) Else ParametroBO.IcUtilizaGatecash = CType(Nothing, Boolean)
                    If Not dr("No_VersaoMinimaPermitidaGAB") Is DBNull.Value Then ParametroBO.noVersaoMinimaPermitidaGAB = CType(dr("No_VersaoMinimaPermitidaGAB"), Integer) Else ParametroBO.noVersaoMinimaPermitidaGAB = CType(Nothing, Integer)
                    If Not dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade") Is DBNull.Value Then ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade"), Boolean) Else ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(Nothing, Boolean)
                    If Not dr("No_CheckSum") Is DBNull.Value Then ParametroBO.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else ParametroBO.NoCheckSum = CType(Nothing, Integer)
                End With

                ParametroBOCol.Add(ParametroBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' There is no FecharConexao here. The caller keeps ownership of the connection, and
            ' only the reader opened by this method is released.
            If Not dr Is Nothing Then
                dr.Close()
            End If

        End Try

        Return ParametroBOCol
    End Function

    ''' <summary>
    ''' Same contract as _consultar, but returns only the first row, or Nothing when there is none.
    ''' </summary>
    Friend Function _obter() As ParametroBO
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        Dim dr As DbDataReader = Nothing
        Dim objParametro As ParametroBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' CriarTriggerControleSincronizacao calls this method while its own connection is
            ' open. Reading through this internal version leaves that connection open for the
            ' trigger work around it.
            dr = _dao._obter(BDados)

            If dr.Read() Then

                Dim ParametroBO As New ParametroBO(BDados)
                With ParametroBO

                    If Not dr("Ic_UtilizaSinconizacaoDoBancoDeDados") Is DBNull.Value Then ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(dr("Ic_UtilizaSinconizacaoDoBancoDeDados"), Boolean) Else ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados = CType(Nothing, Boolean)
                    If Not dr("No_BD") Is DBNull.Value Then ParametroBO.NoBD = CType(dr("No_BD"), Integer) Else ParametroBO.NoBD = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacao") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacao = CType(dr("No_UltimaAtualizacao"), Integer) Else ParametroBO.NoUltimaAtualizacao = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoEnviada = CType(dr("No_UltimaAtualizacaoEnviada"), Integer) Else ParametroBO.NoUltimaAtualizacaoEnviada = CType(Nothing, Integer)
                    If Not dr("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then ParametroBO.NoUltimaAtualizacaoRecebida = CType(dr("No_UltimaAtualizacaoRecebida"), Integer) Else ParametroBO.NoUltimaAtualizacaoRecebida = CType(Nothing, Integer)
                    If Not dr("No_UltimaCorrecaoAplicada") Is DBNull.Value Then ParametroBO.NoUltimaCorrecaoAplicada = CType(dr("No_UltimaCorrecaoAplicada"), Integer) Else ParametroBO.NoUltimaCorrecaoAplicada = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaLocalProcessadaServidor") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(dr("No_UltimaExclusaoLidaLocalProcessadaServidor"), Integer) Else ParametroBO.NoUltimaExclusaoLidaLocalProcessadaServidor = CType(Nothing, Integer)
                    If Not dr("No_UltimaExclusaoLidaServidorProcessadaLocal") Is DBNull.Value Then ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(dr("No_UltimaExclusaoLidaServidorProcessadaLocal"), Integer) Else ParametroBO.NoUltimaExclusaoLidaServidorProcessadaLocal = CType(Nothing, Integer)
                    If Not dr("No_VersaoBD") Is DBNull.Value Then ParametroBO.NoVersaoBD = CType(dr("No_VersaoBD"), Integer) Else ParametroBO.NoVersaoBD = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaNfe") Is DBNull.Value Then ParametroBO.NoVersaoMinimaNfe = CType(dr("No_VersaoMinimaNfe"), Integer) Else ParametroBO.NoVersaoMinimaNfe = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV = CType(dr("No_VersaoMinimaPermitidaPDV"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetFiscal") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(dr("No_VersaoMinimaPermitidaRetFiscal"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetFiscal = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(dr("No_VersaoMinimaPermitidaRetGerencial"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaSincronizador") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(dr("No_VersaoMinimaPermitidaSincronizador"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaSincronizador = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaPDV5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(dr("No_VersaoMinimaPermitidaPDV5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaPDV5 = CType(Nothing, Integer)
                    If Not dr("No_VersaoMinimaPermitidaRetGerencial5") Is DBNull.Value Then ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(dr("No_VersaoMinimaPermitidaRetGerencial5"), Integer) Else ParametroBO.NoVersaoMinimaPermitidaRetGerencial5 = CType(Nothing, Integer)
                    If Not dr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(dr("Ic_PermitirSomenteCaixaSequencial1"), Boolean) Else ParametroBO.IcPermitirSomenteCaixaSequencial1 = CType(Nothing, Boolean)
                    If Not dr("Ic_UtilizaGatecash") Is DBNull.Value Then ParametroBO.IcUtilizaGatecash = CType(dr("Ic_UtilizaGatecash"), Boolean) Else ParametroBO.IcUtilizaGatecash = CType(Nothing, Boolean)
                    If Not dr("No_VersaoMinimaPermitidaGAB") Is DBNull.Value Then ParametroBO.noVersaoMinimaPermitidaGAB = CType(dr("No_VersaoMinimaPermitidaGAB"), Integer) Else ParametroBO.noVersaoMinimaPermitidaGAB = CType(Nothing, Integer)
                    If Not dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade") Is DBNull.Value Then ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade"), Boolean) Else ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = CType(Nothing, Boolean)
                    If Not dr("No_CheckSum") Is DBNull.Value Then ParametroBO.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else ParametroBO.NoCheckSum = CType(Nothing, Integer)
                End With

                objParametro = ParametroBO

            End If

        Catch ex As Exception
            Throw ex
        Finally

            If Not dr Is Nothing Then
                dr.Close()
            End If

        End Try

        ' Nothing when the query returned no row, so callers must test the result before reading
        ' any of its properties.
        Return objParametro
    End Function

    ''' <summary>
    ''' Permission is checked on its own open. The connection is then closed and reopened inside the
    ''' scope, so the saves run on a connection opened under the new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroBO As List(Of ParametroBO))

        Try
            ' This first open serves only the permission lookup, which runs on BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed before the scope is created. The connection that carries the writes is then
            ' opened after the new transaction already exists, not before it.
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened after the scope exists so the connection can enlist in it.
                BDados.AbrirConexao()

                ' The ByRef list is walked in its own order, and its objects are saved one after
                ' another on the single connection opened inside the scope.
                For Each obj As ParametroBO In ParametroBO
                    ' Only objects reporting FoiAtualizado() are written. The others are skipped
                    ' without error.
                    If obj.FoiAtualizado() Then
                        ' Each object is pointed at this BDados right before its save, so the save
                        ' runs on the connection opened inside this scope, whatever BancoDeDados
                        ' the object held before.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next

                ' If any _salvar throws, Complete is never reached and disposing the scope rolls
                ' back every save made in this call. An empty list completes with nothing written.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' On success the connection is still open when the Using block ends, so this close is
            ' the one that releases it. On failure it also covers an exception thrown before the
            ' scope was entered, such as a failed permission lookup.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, the object is saved without checking FoiAtualizado().
    ''' </summary>
    Public Sub Salvar(ByRef ParametroBO As ParametroBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            ' RequiresNew starts its own transaction even when the caller already has one open.
            ' This save therefore commits or rolls back on its own, apart from the caller's
            ' transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ParametroBO.DefinirBDados(BDados)
                ' If _salvar throws, Complete is skipped and leaving the Using block rolls the
                ' save back. The exception then passes through Catch and Finally to the caller.
                ParametroBO._salvar()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir. The new object is bound to BDados, which is
    ''' closed again before the method returns.
    ''' </summary>
    Public Function Novo() As ParametroBO
        Try
            ' The connection is opened only so the permission lookup can run. Nothing is read or
            ' written for the new object in this method.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' No DAL call is made for the new object here. To store it, a caller passes it to
            ' Incluir or to one of the Salvar overloads, which rebind it to BDados and open the
            ' connection themselves.
            Dim objParametro As New ParametroBO(BDados)

            ' The Return inside Try still runs the Finally block, so the caller receives the
            ' object after BDados has already been closed.
            Return objParametro

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs on the plain connection with no TransactionScope, unlike Salvar and Excluir. Returns
    ''' whatever _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef Parametro As ParametroBO) As Integer
        Try
            ' Permission is checked under the name Incluir here, while Novo checked Alterar.
            ' _acessoPermitido returns True for both names.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ' No scope is opened around the insert, so no rollback started in this method can undo
            ' what _incluir does.
            Parametro.DefinirBDados(BDados)

            ' The Integer comes straight from _incluir and is passed on unchanged; its meaning is
            ' decided there.
            Return Parametro._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this runs without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef Parametro As ParametroBO)
        Try
            ' Follows the same open, check, rebind, call and close sequence as Incluir, with the
            ' permission name Alterar.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Parametro.DefinirBDados(BDados)
            Parametro._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' All objects are deleted in one new transaction. If any _excluir throws, the deletions
    ''' already made in this call are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroBO As List(Of ParametroBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' The delete permission is looked up on a connection that is closed again before the
            ' transaction starts, the same pattern as the list Salvar.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' An empty list completes the scope with nothing deleted.
                For Each obj As ParametroBO In ParametroBO

                    ' Every object in the list is deleted, with no change-state test like the one
                    ' Salvar uses. Each is bound to the same BDados just before its delete, in
                    ' list order.
                    obj.DefinirBDados(BDados)
                    obj._excluir()

                Next

                ' All deletes of the list take effect together only when this call is reached;
                ' until then they belong to the open scope.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef ParametroBO As ParametroBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' Same sequence as the list overload, reduced to one object, so the transaction holds
            ' only this one delete.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ParametroBO.DefinirBDados(BDados)
                ParametroBO._excluir()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Shares this BDados and the calling user.
    ''' </summary>
    Private Function _controleDeSincronizacaoBP() As ControleDeSincronizacaoBP
        ' Each call builds a new instance, so no state from an earlier call is reused. The
        ' instance is given this class's BDados object and the calling user, not the system user.
        Return New ControleDeSincronizacaoBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Each call returns a new instance, always with the system user rather than usuarioVO.
    ''' </summary>
    Public Function _tarefaBDBP() As TarefaBDBP
        ' Only the system user is passed. The returned object gets no reference to this class's
        ' BDados or to usuarioVO.
        Return New TarefaBDBP(UsuarioSistemaVO)
    End Function

#End Region


#Region "- Metodos Privados -"

    ''' <summary>
    ''' The trigger methods raise this as (message, position, total). Handlers therefore receive the
    ''' running position in QtRegistro and the table count in NoAndamento. Example: the third of 40
    ''' tables arrives as QtRegistro = 3, NoAndamento = 40.
    ''' </summary>
    Public Event DsAndamento(ByVal DsMensagem As String, ByVal QtRegistro As Integer, ByVal NoAndamento As Integer)

    ''' <summary>
    ''' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir". Any other name
    ''' throws instead of returning False. BDados must already be open, since the user lookup runs
    ''' on it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, but every path below either sets True or throws, so False is never
        ' actually returned.
        _acessoPermitido = False

        ' The user lookup runs before the method name is examined. An error from the lookup is
        ' therefore thrown even for a valid name.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' A name that is not listed, for example "Salvar", falls to Case Else and throws instead
        ' of returning False.
        Select Case dsMetodo
            Case Is = "Consultar"
                _acessoPermitido = True

            Case Is = "Incluir"
                _acessoPermitido = True

            Case Is = "Alterar"
                _acessoPermitido = True

            Case Is = "Excluir"
                _acessoPermitido = True

            Case Is = "Impremir"
                _acessoPermitido = True

            Case Else
                ' The message carries the requested name. "Salvar" produces a message saying the
                ' user lacks permission for module Salvar, followed by the support hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only for the five listed names, and then always with True.
        Return _acessoPermitido

    End Function

    ''' <summary>
    ''' Runs without the permission check used by the query methods.
    ''' </summary>
    Public Function ObterDataHoraNoServidor() As DateTime
        ' Each call gets a new DAL. The value is whatever the DAL's server date-time query returns
        ' on BDados.
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            ' The result is assigned to the function name. If the DAL call throws, nothing is
            ' returned, and the exception passes on after the Finally block closes the connection.
            ObterDataHoraNoServidor = _dao._obterDataHoraNoServidor(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like ObterDataHoraNoServidor, this skips the permission check and returns the DAL value
    ''' through the function name.
    ''' </summary>
    Public Function ObterNoUltimaAtualizacao() As Integer
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            ObterNoUltimaAtualizacao = _dao._obterNoUltimaAtualizacao(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Any exception, including a failed connection open, is caught and discarded, so the caller
    ''' cannot tell whether the log was written. The connection is still closed.
    ''' </summary>
    Public Sub AtualizarLogNoBancoBrivilio(ByVal IdCliente As Integer, ByVal IdModuloSistema As Integer, ByVal DsErro As String, ByVal IcResultado As Boolean)
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            ' Any failure here, from the open or from the DAL, is swallowed by the empty Catch.
            ' Callers see an exception from this method only if FecharConexao in the Finally block
            ' throws.
            BDados.AbrirConexao()

            _dao._atualizarLogNoBancoBrivilio(BDados, IdCliente, IdModuloSistema, DsErro, IcResultado)

        Catch ex As Exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' True only when the count is greater than zero. The count comes from a new
    ''' ControleDeSincronizacaoBP sharing this BDados and user. This method does not open the
    ''' connection itself.
    ''' </summary>
    Public Function VerificaSeExisteTabelasAtualizadasNoControleDeSincronizacao(ByVal NoUltimaAtualizacaoRecebida As Integer) As Boolean
        ' Starts False, so a count of zero or below leaves the result False. For example, a count
        ' of 3 returns True and 0 returns False.
        VerificaSeExisteTabelasAtualizadasNoControleDeSincronizacao = False

        If _controleDeSincronizacaoBP().VerificaQtTabelasAtualizadasNoControleDeSincronizacao(NoUltimaAtualizacaoRecebida) > 0 Then
            VerificaSeExisteTabelasAtualizadasNoControleDeSincronizacao = True
        End If

    End Function

    ''' <summary>
    ''' No permission check and no TransactionScope; the value is passed to the DAL as given. The
    ''' three methods that follow share this shape.
    ''' </summary>
    Public Sub AtualizarUltimaAtualizacaoNaTabelaParamtro(ByVal NoUltimaAtualizacao As Integer)
        ' Nothing here compares the argument with the stored value. Any Integer, including 0 or a
        ' negative number, reaches the DAL.
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            _dao._atualizarUltimaAtualizacaoNaTabelaParamtro(BDados, NoUltimaAtualizacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the method above; only the DAL call that receives the number differs.
    ''' </summary>
    Public Sub AtualizarUltimaAtualizacaoRecebidaNaTabelaParamtro(ByVal NoUltimaAtualizacao As Integer)
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            _dao._atualizarUltimaAtualizacaoRecebidaNaTabelaParamtro(BDados, NoUltimaAtualizacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape again. An exception from the DAL is rethrown after the Finally block has closed
    ''' the connection.
    ''' </summary>
    Public Sub AtualizarUltimaAtualizacaoEnviadaNaTabelaParamtro(ByVal NoUltimaAtualizacao As Integer)
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            _dao._atualizarUltimaAtualizacaoEnviadaNaTabelaParamtro(BDados, NoUltimaAtualizacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape, passing the number to the DAL call for the server-read, locally processed
    ''' deletion marker.
    ''' </summary>
    Public Sub AtualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtro(ByVal NoUltimaAtualizacao As Integer)
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            _dao._atualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtro(BDados, NoUltimaAtualizacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape, passing the number to the DAL call for the locally read, server-processed
    ''' deletion marker.
    ''' </summary>
    Public Sub AtualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtro(ByVal NoUltimaAtualizacao As Integer)
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Try
            BDados.AbrirConexao()

            _dao._atualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtro(BDados, NoUltimaAtualizacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Covers every table that has a primary key and is not in the exclusion list. For each one it
    ''' adds the IcSincronizado column check, an insert/update trigger and a delete trigger keyed by
    ''' its primary-key columns. It then adds the extra triggers selected by client id and by the
    ''' loyalty flag. The return value is never assigned, so callers always get Nothing; progress
    ''' comes through DsAndamento.
    ''' </summary>
    Public Function CriarTriggerControleSincronizacao() As Object
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        ' Filled completely before any trigger work starts. Its Count is therefore known up front
        ' and reported as the total in every progress event.
        Dim ColTabelas As New List(Of TabelaReaderVO)
        Dim drTabela As DbDataReader = Nothing
        Dim drColunas As DbDataReader = Nothing
        Dim NmColuna As String
        Dim NmColunasPrimaria As String
        ' Starts at 0 by default and is incremented at the top of each pass, so the first table
        ' reports position 1.
        Dim NoAndamento As Integer
        Dim ParametroBO As ParametroBO
        Try
            BDados.AbrirConexao()

            Dim TabelaReaderVO As TabelaReaderVO

            ' All table names are read and the reader closed before any trigger command runs, so
            ' no reader stays open on BDados while the per-table commands use it.
            drTabela = _dao._obterTabelasQuePossuiChavePrimaria(BDados)

            While drTabela.Read()

                ' A new VO is made for each row, so each list entry is independent of the previous
                ' one. A row whose name is null still adds an entry.
                TabelaReaderVO = New TabelaReaderVO
                If Not drTabela("NmTabela") Is DBNull.Value Then TabelaReaderVO.NmTabela = drTabela("NmTabela")
                ColTabelas.Add(TabelaReaderVO)

            End While

            ' Closed here so the loop below can run commands on BDados. The Finally block closes
            ' it again on the error path.
            If (Not drTabela Is Nothing) Then
                drTabela.Close()
            End If

            ' Tables are processed in the order the DAL returned them, one at a time on the same
            ' open connection.
            For Each objTabela As TabelaReaderVO In ColTabelas

                ' Counted before the filter, so skipped tables also advance the position, and the
                ' last table reports a position equal to ColTabelas.Count.
                NoAndamento += 1

                ' Tables named here never get synchronization triggers. The comparison is exact
                ' and case-sensitive, so a name that differs only in case is not excluded.
                If objTabela.NmTabela <> "EstoqueConsolidado" AndAlso objTabela.NmTabela <> "Parametro" AndAlso objTabela.NmTabela <> "CheckSumTabela" AndAlso objTabela.NmTabela <> "SequenciadorGeral" AndAlso objTabela.NmTabela <> "Sincronizacao" AndAlso objTabela.NmTabela <> "LogSincronizacao" AndAlso objTabela.NmTabela <> "SequenciadorGeral" AndAlso objTabela.NmTabela <> "ControleDeSincronizacao" AndAlso objTabela.NmTabela <> "Integracao" AndAlso objTabela.NmTabela <> "LogIntegracao" AndAlso objTabela.NmTabela <> "TransacaoPosSitef" AndAlso objTabela.NmTabela <> "Relatorio" AndAlso objTabela.NmTabela <> "LocalRelatorioMostrado" AndAlso objTabela.NmTabela <> "ControleDeSincronizacao" AndAlso objTabela.NmTabela <> "IcmsStDoEstoque" AndAlso objTabela.NmTabela <> "IcmsStDoKardex" AndAlso objTabela.NmTabela <> "ClassificacaoFiscalProduto" Then

                    'Atualizando
                    RaiseEvent DsAndamento("Criando a trigger para a tabela : " & objTabela.NmTabela, NoAndamento, ColTabelas.Count)

                    ' Runs before the triggers for this table are created.
                    _dao._verificaSeNaoExistirCampoIcSincronizadoCria(BDados, objTabela.NmTabela)

                    ' This reader is closed before the trigger commands below run on the same
                    ' connection.
                    drColunas = _dao._obterRelacaoDosCamposQueSaoChavePrimariaDaTabela(BDados, objTabela.NmTabela)

                    ' Both strings are reset for every table, so one table's key columns never
                    ' carry over into the next table's triggers.
                    NmColuna = String.Empty
                    NmColunasPrimaria = String.Empty

                    ' Builds the key list in the order the reader returns it: columns IdLoja and
                    ' IdProduto give "IdLoja,IdProduto". Null names are skipped. A table with no
                    ' key rows passes an empty string to both trigger calls.
                    While drColunas.Read()

                        ' A null column name is skipped without adding a comma, so no empty entry
                        ' enters the list.
                        If Not drColunas("NmColuna") Is DBNull.Value Then

                            NmColuna = drColunas("NmColuna")


                            ' A comma goes before every name except the first, so the list has no
                            ' leading or trailing comma.
                            If NmColunasPrimaria <> "" Then
                                NmColunasPrimaria += ","
                            End If
                            NmColunasPrimaria += NmColuna

                        End If

                    End While

                    If (Not drColunas Is Nothing) Then
                        drColunas.Close()
                    End If


                    ' Both triggers receive the same column list, so insert/update rows and delete
                    ' rows are identified by the same key.
                    _dao._criarTriggerInclusaoEAlteracao(BDados, objTabela.NmTabela, NmColunasPrimaria)
                    ' The delete trigger is created right after the insert/update trigger. If this
                    ' call fails, the insert/update trigger for this table already exists and the
                    ' method stops at this table.
                    _dao._criarTriggerExclusao(BDados, objTabela.NmTabela, NmColunasPrimaria)

                    ' Raised only for tables that passed the filter, so handlers can see gaps.
                    ' With ten tables where the third is excluded, completion events arrive for
                    ' positions 1, 2, 4 and so on, each with total 10.
                    RaiseEvent DsAndamento("Concluido a criação da trigger da tabela :  " & objTabela.NmTabela, NoAndamento, ColTabelas.Count)

                End If

            Next

            'ACERTO REALIZADO PARA CLIENTE
            If Contexto.IdClienteBD = 148 Then
                ' Only the client database with id 148 gets these six extra triggers. They are
                ' created after the per-table loop.
                _dao._criarTCancelarNotaSaida(BDados)
                _dao._criarTriggerNotaSaidaIntegracao(BDados)
                _dao._criarTriggerNotaSaidaCancelamentoIntegracao(BDados)
                _dao._criarTriggerNotaSaidaInutilizacaoIntegracao(BDados)
                _dao._criarTriggerSangriaIntegracao(BDados)
                _dao._criarTriggerRecebimentoIntegracao(BDados)
            End If

            ' The internal _obter is used because the connection is already open; it neither opens
            ' nor closes it. With no parameter row it returns Nothing, and the next line throws
            ' NullReferenceException after every per-table trigger has already been created.
            ParametroBO = _obter()

            ' The loyalty price trigger is created only when this flag is True. A NULL column
            ' reads as False.
            If ParametroBO.IcUtilizaSincronizacaoAdministradoraFidelidade = True Then
                ' This trigger is created last, after the per-table triggers and any
                ' client-specific ones, on the same connection.
                _dao._criarTriggerPrecoFidelidade(BDados)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the readers are released. On the normal path both
            ' readers were already closed inside the Try, so these calls matter mainly after an
            ' error.
            BDados.FecharConexao()

            If (Not drTabela Is Nothing) Then
                drTabela.Close()
            End If

            If (Not drColunas Is Nothing) Then
                drColunas.Close()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Drops the triggers on every table the DAL reports, with no exclusion list; the table name
    ''' comes from the "name" column. The return value is never assigned, so it is always Nothing.
    ''' </summary>
    Public Function ExcluirTriggerControleSincronizacao() As Object
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()

        Dim drTabela As DbDataReader = Nothing
        Dim ColTabelas As New List(Of TabelaReaderVO)
        ' Defaults to 0 and is incremented before each event. Since this loop filters nothing,
        ' positions run from 1 to ColTabelas.Count with no gaps.
        Dim NoAndamento As Integer
        Dim NmTabela As String = String.Empty

        Try
            BDados.AbrirConexao()

            Dim TabelaReaderVO As TabelaReaderVO

            ' Same pattern as creation: names are collected and the reader is closed before the
            ' drop commands run.
            drTabela = _dao._obterTabelaQuePossuiTrigger(BDados)

            ' The column here is "name", not "NmTabela" as in the creation path, because the two
            ' table lists come from different DAL queries.
            While drTabela.Read()

                TabelaReaderVO = New TabelaReaderVO
                ' A row with a null name still adds an entry, with NmTabela left at its default.
                If Not drTabela("name") Is DBNull.Value Then TabelaReaderVO.NmTabela = drTabela("name")
                ColTabelas.Add(TabelaReaderVO)

            End While

            If (Not drTabela Is Nothing) Then
                drTabela.Close()
            End If

            ' No TransactionScope wraps the drops. If one table fails, the loop stops and the
            ' tables already processed keep whatever state their drop left.
            For Each objTabela As TabelaReaderVO In ColTabelas

                NoAndamento += 1

                ' Both events for a table carry the same position. The second one is raised only
                ' if the drop did not throw.
                RaiseEvent DsAndamento("Inicio da exclusão da trigger na tabela : " & objTabela.NmTabela, NoAndamento, ColTabelas.Count)
                _dao._excluirTriggerDaTabela(BDados, objTabela.NmTabela)

                RaiseEvent DsAndamento("Conluido a exclusão da trigger na tabela : " & objTabela.NmTabela, NoAndamento, ColTabelas.Count)

            Next

        Catch ex As Exception
            Throw ex
        Finally
            ' As in the creation path, this reader test matters only when an error came before the
            ' explicit close above.
            BDados.FecharConexao()

            If Not drTabela Is Nothing Then
                drTabela.Close()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Runs every pending database task for Contexto.IdBD in list order, then marks them concluded.
    ''' </summary>
    Public Sub ExecutaQueryTarefaBD()
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()


        Dim ColTarefas As New List(Of TarefaBDVO)
        Try
            ' Replaced on the next line by the list that TarefaBDBP.Consultar returns for
            ' Contexto.IdBD and 0.
            ColTarefas = New List(Of TarefaBDVO)
            ' The list comes from a new TarefaBDBP built with the system user, not with usuarioVO.
            ColTarefas = _tarefaBDBP().Consultar(Contexto.IdBD, 0)
            ' Returns before opening the connection when nothing is pending.
            If (ColTarefas.Count = 0) Then
                Exit Sub
            End If
            ' One connection is opened for the whole batch, and the text of each task runs on it
            ' in turn.
            BDados.AbrirConexao()
            ' No TransactionScope wraps the tasks. If one throws, the loop stops and none are
            ' marked concluded, so the tasks that already ran are run again on the next call.
            For Each objTarefa As TarefaBDVO In ColTarefas
                ' DsTarefaBD is handed to the DAL as the query to run; it is neither inspected nor
                ' altered here.
                _dao._executaQueryTarefaBD(BDados, objTarefa.DsTarefaBD)
            Next
            ' Closed before the concluding call, so the task connection is not held while
            ' TarefaBDBP marks the batch.
            BDados.FecharConexao()
            ' Marking happens only after every task has run. It goes through another new
            ' TarefaBDBP, after this connection has been closed.
            _tarefaBDBP().AtualizaTarefaBDComoConcluido(Contexto.IdBD)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, including the early Exit Sub before any open and after the
            ' explicit close above. FecharConexao can therefore be called on a connection that is
            ' already closed or was never opened.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Brings the database structure from the version stored in the database up to the revision
    ''' number of the running assembly, one version per pass. All passes run in one transaction, on
    ''' a connection logged in as sAtualizacao5.
    ''' </summary>
    Public Sub AtualizarEstruturaDoBanco()
        ' One DAL object serves every step of the upgrade, from the version read through each pass
        ' to the version writes.
        Dim _dao As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        ' The target version, taken from the running assembly once the scope has started.
        Dim NoVersaoAtualizacao As Integer
        ' The current version. It is read from the database, advanced by one per pass, and written
        ' back after each pass.
        Dim NoAtualizacao As Integer
        Try
            ' Runs before the scope is created and before the connection opens, so both the
            ' timeout read for the scope and the open inside it see the sAtualizacao5 string.
            _trocarUsuarioDaConexaoParaAtualizarBD(True)

            ' TimeSpan(0, n, 0) is n minutes, so with CONNECT TIMEOUT=120 the scope asks for 120
            ' minutes. System.Transactions caps a scope timeout at the machine-wide maximum, so
            ' the effective limit can be lower. RequiresNew keeps the upgrade out of any ambient
            ' transaction of the caller.
            Using scopeVersao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(0, BDados.Conexao.ConnectionTimeout, 0))

                ' Opened inside the scope so the connection can enlist in it. Every step below
                ' runs on this one connection.
                BDados.AbrirConexao()

                ' The version currently recorded in the database; the loop starts from here.
                NoAtualizacao = _dao._obterNoVersaoDoSistemaNoBanco(BDados)
                ' Mid is 1-based, so this keeps the version text from its seventh character
                ' onward: "5.0.0.1674" gives 1674. The cut assumes the first three version parts
                ' have one digit each; with "5.10.0.1674" the seventh character is a dot.
                NoVersaoAtualizacao = CInt(Mid(My.Application.Info.Version.ToString(), 7))

                ' Each pass advances NoAtualizacao by exactly one. A database at 1355 with an
                ' assembly at 1358 runs the bodies for 1355, 1356 and 1357, in that order. Nothing
                ' runs when the database is already at or past the assembly version.
                While NoAtualizacao < NoVersaoAtualizacao

                    ' Only the first pass can stop here, since the number only grows. 1354 itself
                    ' passes and falls into Case Else.
                    If NoAtualizacao < 1354 Then
                        ' Thrown on the first pass, before any step has run. Its text contains
                        ' neither phrase the Catch looks for, so it reaches the caller unchanged.
                        Throw New Exception("A versão minima para funcionar o PDV 5 é a versão 1354 ,atualize o fiscal 4 com a ultima versão do site para depois continar")
                    End If

                    ' Each Case label is the version the database is at, and its body takes the
                    ' database to the next version. Versions without a label only move the
                    ' counter.
                    Select Case NoAtualizacao
                        ' The labeled versions are not contiguous. A database at 1357 has no
                        ' label, so it moves to 1358 through Case Else, and the 1358 body runs on
                        ' the following pass.
                        Case 1355
                            _dao._AtualizarEstruturaDoBancoParaVersao1356(BDados)
                            NoAtualizacao += 1

                        Case 1356
                            _dao._AtualizarEstruturaDoBancoParaVersao1357(BDados)
                            NoAtualizacao += 1

                        Case 1358
                            _dao._AtualizarEstruturaDoBancoParaVersao1360(BDados)
                            NoAtualizacao += 1

                        Case 1369
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1370
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1371
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1372(BDados)
                            NoAtualizacao += 1

                        Case 1372
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1376
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1377
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1378(BDados)
                            NoAtualizacao += 1

                        Case 1378
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1379(BDados)
                            NoAtualizacao += 1

                        Case 1380
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1381(BDados)
                            NoAtualizacao += 1

                        Case 1382
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1383(BDados)
                            NoAtualizacao += 1

                        Case 1385
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1387
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1388(BDados)
                            NoAtualizacao += 1

                        ' Steps inside one Case run in the order written. If one throws, the later
                        ' steps of that Case and all later versions are skipped, and the scope is
                        ' left without Complete.
                        Case 1399
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1400(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1402
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1403(BDados)
                            NoAtualizacao += 1

                        Case 1406
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2(BDados)
                            ' Deletion steps and update steps alternate within this version, and
                            ' each call starts only after the one above it has returned.
                            _dao._ObterComandoExcluirTabelaParaVersao1407Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4(BDados)
                            _dao._ObterComandoExcluirTabelaParaVersao1407Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6(BDados)
                            _dao._ObterComandoExcluirTabelaParaVersao1408Parte7(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8(BDados)
                            NoAtualizacao += 1

                        Case 1407
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1408(BDados)
                            NoAtualizacao += 1

                        Case 1410
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1411(BDados)
                            NoAtualizacao += 1

                        Case 1418
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1425
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1426(BDados)
                            NoAtualizacao += 1

                        Case 1427
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1431
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1(BDados)
                            _dao._ObterComandoExcluirTabelaParaVersao1432Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6(BDados)
                            NoAtualizacao += 1

                        Case 1435
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1436
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1441
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1443
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1444(BDados)
                            NoAtualizacao += 1

                        Case 1444
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1445(BDados)
                            NoAtualizacao += 1

                        Case 1447
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1448(BDados)
                            NoAtualizacao += 1

                        Case 1456
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7(BDados)
                            NoAtualizacao += 1

                        Case 1459
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5(BDados)
                            NoAtualizacao += 1

                        ' Same effect as Case Else: version 1463 gets no structure change.
                        Case 1463
                            NoAtualizacao += 1

                        Case 1464
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1465(BDados)
                            NoAtualizacao += 1

                        Case 1469
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1470(BDados)
                            NoAtualizacao += 1

                        Case 1471
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1472
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1473
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1476
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1477
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1478Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1479
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1482
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1483
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1484
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1485
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1487
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1488
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1489
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1490
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1493
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1494
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1497
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1502
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1504
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1509
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1511
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1512
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1513
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1515
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1518
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1519
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5(BDados)
                            NoAtualizacao += 1

                        Case 1520
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1522
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7(BDados)
                            NoAtualizacao += 1

                        Case 1526
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1527
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1528
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1529Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1531
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1532
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1533Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1533
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1534
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1536
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1539
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1540
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7(BDados)
                            NoAtualizacao += 1

                        Case 1547
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1548
                            ' The database name is taken from the open connection before the 1549
                            ' steps run, and the third step receives it as an argument.
                            Dim nomeBanco As String = BDados.Conexao.Database
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte3(BDados, nomeBanco)
                            NoAtualizacao += 1

                        Case 1549
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1550
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1551
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1554
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1557
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1558
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1561
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1566
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1568
                            ' An exception from this first step is discarded and the second step
                            ' still runs. No other step in the loop is guarded this way.
                            Try
                                _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1(BDados)
                            Catch ex As Exception

                            End Try
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2(BDados)

                            NoAtualizacao += 1

                        Case 1569
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1571
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1572
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1574
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1575
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1580
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1581
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1587
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1589
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1(BDados)
                            ' Client databases 204 and 205 receive only the first step of 1590.
                            If Contexto.IdClienteBD <> 204 AndAlso Contexto.IdClienteBD <> 205 Then
                                _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2(BDados)
                            End If
                            NoAtualizacao += 1

                        Case 1592
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1593
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1594
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1595
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1596
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1597
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1598
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1599
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1600
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1601
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1602
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1605
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1606
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1612
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1613
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1616
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1617
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1618
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6(BDados)
                            NoAtualizacao += 1

                        Case 1620
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1621
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8(BDados)
                            NoAtualizacao += 1

                        Case 1623
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1625
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1626
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1628
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1632
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1633
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1634
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1635
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1637
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1638
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1639
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1641
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1643
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1644
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1645
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1646
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1647
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1648
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7(BDados)
                            NoAtualizacao += 1

                        Case 1650
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1651
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1652
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1653
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1654
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8(BDados)
                            ' Twelve steps run in sequence within a single pass, and the new
                            ' version number is written only after all twelve have returned.
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12(BDados)
                            NoAtualizacao += 1

                        Case 1655
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5(BDados)
                            NoAtualizacao += 1

                        Case 1656
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1657
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8(BDados)
                            ' This is the longest Case in the loop: twenty-three calls on the one
                            ' connection and inside the one scope. A failure in any of them leaves
                            ' the whole run to be rolled back with the scope.
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23(BDados)
                            NoAtualizacao += 1

                        Case 1658
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1659
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4(BDados)
                            NoAtualizacao += 1

                        Case 1660
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1661
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3(BDados)
                            NoAtualizacao += 1

                        Case 1662
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1663
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1664
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1665
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte4(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9(BDados)
                            NoAtualizacao += 1

                        Case 1666
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1667
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1668
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1669
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2(BDados)
                            NoAtualizacao += 1

                        Case 1670
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1(BDados)
                            NoAtualizacao += 1

                        Case 1673
                            ' 1673 is the highest label. A database at 1674 or later only has its
                            ' number advanced, one per pass, until it reaches the assembly
                            ' revision.
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2(BDados)
                            _dao._obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3(BDados)
                            NoAtualizacao += 1

                        ' Versions with no structure change land here and just advance by one.
                        Case Else
                            NoAtualizacao += 1
                    End Select

                    ' The new version is written after every step, on the same connection and
                    ' inside the same scope. It therefore commits or rolls back together with the
                    ' structure changes of that step.
                    _dao._AtualizarNoVersaoDoSistemaNoBanco(BDados, NoAtualizacao)

                End While

                ' Reached only when the loop finishes. If any step throws, the scope is disposed
                ' without Complete. That undoes the enlisted work, including the versions recorded
                ' so far, and the next run starts again from the stored version.
                scopeVersao.Complete()

            End Using

        Catch ex As System.Exception
            ' IndexOf > 0 requires the text to appear after the first character, so a message that
            ' starts with it is rethrown unchanged. A message naming sAtualizacao5 is reported as
            ' a missing login or missing permission for that user. One containing "CREATE LOGIN"
            ' is attributed to the 1549 step.
            If ex.Message.IndexOf("sAtualizacao5") > 0 Then
                ' The replacement exception is built from a fixed text alone; the caught exception
                ' is not attached to it.
                Throw New System.Exception("Não existe o usuário sAtualizacao5 no BD ou o mesmo não tem permissão")
            ElseIf ex.Message.IndexOf("CREATE LOGIN") > 0 Then
                ' Checked only when the message did not match sAtualizacao5, so a message
                ' containing both phrases is reported as the login problem.
                Throw New System.Exception("Erro ao rodar a query da versão 1549 que cria usuários do BD")
            Else
                ' Any other message, including the minimum-version error thrown inside the loop,
                ' is rethrown as caught.
                Throw ex
            End If

        Finally
            ' The connection is closed before the string is swapped back, because the connection
            ' string is only replaced while the connection is closed. This runs on success and
            ' failure alike.
            BDados.FecharConexao()
            ' Passing False restores the saved string, because the connection still carries
            ' sAtualizacao5 at this point.
            _trocarUsuarioDaConexaoParaAtualizarBD(False)
        End Try
    End Sub

    ''' <summary>
    ''' Points the connection at the sAtualizacao5 login for a structure upgrade, and later points
    ''' it back. Only a True argument saves the current string. Which branch runs depends on the
    ''' user found in the string, not on the argument: any other user gets replaced, and
    ''' sAtualizacao5 is swapped back to the saved string.
    ''' </summary>
    Private Sub _trocarUsuarioDaConexaoParaAtualizarBD(ByVal IcInicioDaAtualizacao As String)
        If IcInicioDaAtualizacao = True Then
            ' The string is saved before it is split, so the restore puts it back exactly as it
            ' was, including any segments past index 4.
            ConnectionStringAtual = BDados.Conexao.ConnectionString
        End If
        ' The string is read by position after splitting on ";". Index 2 is expected to hold the
        ' user, 3 the password and 4 the timeout, whatever keys those segments actually contain.
        Dim ConnectionStringQuebrada() As String = BDados.Conexao.ConnectionString.Split(";")

        ' 8 is the length of "USER ID=", so "USER ID=abc" yields "abc". The match is
        ' case-sensitive. When the key is absent, IndexOf gives -1 and the text from index 7
        ' onward is taken instead.
        Dim Usuario As String = ConnectionStringQuebrada(2).Substring(ConnectionStringQuebrada(2).IndexOf("USER ID=") + 8)
        ' On the closing call the string already carries sAtualizacao5, so this test sends it to
        ' the restore branch. When the original user was already sAtualizacao5, the opening call
        ' restores the string it just saved and nothing changes.
        If Usuario <> "sAtualizacao5" Then
            ' Segments are appended in order to ConnectionStringAlterada, each followed by ";",
            ' except the timeout segment.
            ConnectionStringAlterada = String.Empty
            For Contador As Integer = 0 To ConnectionStringQuebrada.Length - 1 Step 1
                If Contador = 2 Then
                    ' The segment at index 2 is replaced outright, so the user stored there is
                    ' dropped rather than edited.
                    ConnectionStringAlterada += "USER ID=sAtualizacao5;"
                ElseIf Contador = 3 Then
                    ' The password segment at index 3 is replaced by a fixed value written here,
                    ' whatever password the original string held.
                    ConnectionStringAlterada += "PASSWORD=<SENHA_ATUALIZACAO>;"
                ElseIf Contador = 4 Then
                    ' The timeout segment gets no trailing ";" and the string is applied at this
                    ' point. A connection string with fewer than five segments is therefore never
                    ' switched, and segments past index 4 never reach the connection. Example:
                    ' "a=1;b=2;USER ID=u;PASSWORD=p;CONNECT TIMEOUT=30" becomes "a=1;b=2;USER
                    ' ID=sAtualizacao5;PASSWORD=(fixed value);CONNECT TIMEOUT=120".
                    ConnectionStringAlterada += "CONNECT TIMEOUT=120"
                    BDados.Conexao.ConnectionString = ConnectionStringAlterada
                Else
                    ' Copies indexes 0 and 1 before the switch, and indexes 5 onward after it,
                    ' each with its ";" put back. The later ones are appended only after the
                    ' string has already been applied.
                    ConnectionStringAlterada += ConnectionStringQuebrada(Contador) & ";"
                End If
            Next
        Else
            ' Restores the string saved by the last call made with True. Before any such call, the
            ' field still holds String.Empty.
            BDados.Conexao.ConnectionString = ConnectionStringAtual
            IcInicioDaAtualizacao = False
        End If
    End Sub

#End Region



End Class
