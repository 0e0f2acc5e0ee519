''' <summary>
''' Business layer for receivable-account types. It reads them through an ITipoContaAReceberDAL
''' built by FabricaDeDados. It writes them by giving each TipoContaAReceberBO this class's
''' BancoDeDados and calling that object's own _salvar, _incluir, _alterar or _excluir. Each public
''' method opens the connection, runs _acessoPermitido, does its work and closes the connection in a
''' Finally block. The Friend _consultar and _obter neither open nor close the connection, so a
''' class that passed in an open BancoDeDados through the Friend constructor can reuse it. The list
''' save and both deletes reopen the connection inside a RequiresNew TransactionScope, which is
''' completed only after every object has been processed.
''' </summary>
Public Class TipoContaAReceberBP

    ''' <summary>
    ''' Database handle used by every method and given to each TipoContaAReceberBO this class
    ''' creates, saves or deletes. Only a constructor sets it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User that _acessoPermitido passes to Contexto._obterUsuario before each permission decision.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region "Construtores"

    ''' <summary>
    ''' Construtor sem parâmetros para classe TipoContaAReceberBP
    ''' </summary>
    Sub New()
        ' Always throws ContrutorBPSemModuloException, so every instance must come from one of the
        ' two constructors that set _BDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoContaAReceberBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Construtor public para classe TipoContaAReceberBP com o modulo  pré definido
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        'FORMATO PARA CODIFICAR: VALOR + NOME MODULO + PARTE DO NOME
        Select Case NoModuloSistema
            ' Each listed module gets its own BancoDeDados built with that same module and an
            ' empty second argument. A module value that matches no Case leaves _BDados as
            ' Nothing, while _usuarioVO is still stored below.
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.ValorCompra
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCompra, "")
            Case Comum.Enumerador.ModuloSistema.ValorContabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorContabil, "")
            Case Comum.Enumerador.ModuloSistema.ValorFisco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFisco, "")
            Case Comum.Enumerador.ModuloSistema.ValorSegurança
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorSegurança, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.ValorConsulta
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorConsulta, "")
            Case Comum.Enumerador.ModuloSistema.DataConsulta
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DataConsulta, "")
            Case Comum.Enumerador.ModuloSistema.AnaliseDelinquencia
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AnaliseDelinquencia, "")
            Case Comum.Enumerador.ModuloSistema.Agenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agenda, "")
        End Select

        ' Stored whichever module was chosen, so the permission checks can look the user up later.
        _usuarioVO = UsuarioVO


    End Sub

    ''' <summary>
    ''' Construtor interno para uso compartilhado por outra classe 
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of creating one. This lets the Friend
        ' _consultar and _obter run on a connection the caller has already opened and will close.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

#End Region

    ''' <summary>
    ''' Read-only outside the class; the methods below reach the database through this property
    ''' rather than the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only view of the user given at construction, read by _acessoPermitido.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


#Region "Eventos"
    Public Event AndamentoTipoContaAReceber(ByVal DsAndamento As String)

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Consulta de objetos do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="CdTipoContaAReceber"> Código de pesquisa</param>
    Public Function Consultar(Optional ByVal CdTipoContaAReceber As Byte = 0) As List(Of TipoContaAReceberBO)

        ' Reads every matching row into a new list. It opens the connection, checks the
        ' "Consultar" permission and asks the DAL for a reader filtered by CdTipoContaAReceber (0
        ' when omitted, passed on unchanged). It then turns each row into a TipoContaAReceberBO
        ' and, in Finally, closes the connection and then the reader. No rows give an empty list,
        ' never Nothing.
        Dim TipoContaAReceberDAL As ITipoContaAReceberDAL = FabricaDeDados.FabricarTipoContaAReceberDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL returned a reader before
        ' it tries to close one.
        Dim drTipoContaAReceber As Common.DbDataReader = Nothing
        Dim LiTipoContaAReceberVO As New List(Of TipoContaAReceberBO)
        Dim obTipoContaAReceberVO As TipoContaAReceberBO

        Try
            ' Opened before the permission check, so the user lookup inside _acessoPermitido runs
            ' with the connection already open.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Consultar") Then
                ' _acessoPermitido returns True for "Consultar", so the query goes ahead whenever
                ' the user lookup itself succeeds.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL builds the reader on this class's BancoDeDados. All rows are read inside
            ' this Try, before Finally closes the connection.
            drTipoContaAReceber = TipoContaAReceberDAL._consultar(BDados, CdTipoContaAReceber)

            While drTipoContaAReceber.Read()

                ' Every object built here receives the same BancoDeDados as this class.
                obTipoContaAReceberVO = New TipoContaAReceberBO(BDados)

                With obTipoContaAReceberVO
                    ' Every column is tested for DBNull before conversion, because CInt, CByte and
                    ' CBool throw on DBNull. A null number or flag is set to Nothing. For a
                    ' non-nullable Integer, Byte or Boolean property that means 0 or False, so a
                    ' null Cd_GrupoContaAReceber reads back as 0 and a null Fl_Bloquear as False.
                    If drTipoContaAReceber("Cd_GrupoContaAReceber") IsNot DBNull.Value Then
                        .CdGrupoContaAReceber = CInt(drTipoContaAReceber("Cd_GrupoContaAReceber"))
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                        ' CByte throws an overflow if the stored code is outside 0 to 255; a
                        ' stored 300, for example, stops the whole read.
                        .CdTipoContaAReceber = CByte(drTipoContaAReceber("Cd_TipoContaAReceber"))
                    Else
                        .CdTipoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Bloquear") IsNot DBNull.Value Then
                        .FlBloquear = CBool(drTipoContaAReceber("Fl_Bloquear"))
                    Else
                        .FlBloquear = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Cobrar") IsNot DBNull.Value Then
                        .FlCobrar = CBool(drTipoContaAReceber("Fl_Cobrar"))
                    Else
                        .FlCobrar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigAgencia") IsNot DBNull.Value Then
                        .FlDigAgencia = CBool(drTipoContaAReceber("Fl_DigAgencia"))
                    Else
                        .FlDigAgencia = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigBanco") IsNot DBNull.Value Then
                        .FlDigBanco = CBool(drTipoContaAReceber("Fl_DigBanco"))
                    Else
                        .FlDigBanco = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigCmc7") IsNot DBNull.Value Then
                        .FlDigCmc7 = CBool(drTipoContaAReceber("Fl_DigCmc7"))
                    Else
                        .FlDigCmc7 = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigConta") IsNot DBNull.Value Then
                        .FlDigConta = CBool(drTipoContaAReceber("Fl_DigConta"))
                    Else
                        .FlDigConta = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigNumero") IsNot DBNull.Value Then
                        .FlDigNumero = CBool(drTipoContaAReceber("Fl_DigNumero"))
                    Else
                        .FlDigNumero = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Negativar") IsNot DBNull.Value Then
                        .FlNegativar = CBool(drTipoContaAReceber("Fl_Negativar"))
                    Else
                        .FlNegativar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Reapresentar") IsNot DBNull.Value Then
                        .FlReapresentar = CBool(drTipoContaAReceber("Fl_Reapresentar"))
                    Else
                        .FlReapresentar = Nothing
                    End If
                    If drTipoContaAReceber("Ic_GeraDebitoContaBanco") IsNot DBNull.Value Then
                        .IcGeraDebitoContaBanco = CBool(drTipoContaAReceber("Ic_GeraDebitoContaBanco"))
                    Else
                        .IcGeraDebitoContaBanco = Nothing
                    End If
                    If drTipoContaAReceber("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(drTipoContaAReceber("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    ' Text columns fall back to String.Empty rather than Nothing, so a null name
                    ' or message reaches callers as an empty string.
                    If drTipoContaAReceber("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(drTipoContaAReceber("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(drTipoContaAReceber("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Mensagem") IsNot DBNull.Value Then
                        .NmMensagem = CStr(drTipoContaAReceber("Nm_Mensagem"))
                    Else
                        .NmMensagem = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_MotivoReapresentar") IsNot DBNull.Value Then
                        .NmMotivoReapresentar = CStr(drTipoContaAReceber("Nm_MotivoReapresentar"))
                    Else
                        .NmMotivoReapresentar = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_GrupoContaAReceber") IsNot DBNull.Value Then
                        .NmGrupoContaAReceber = CStr(drTipoContaAReceber("Nm_GrupoContaAReceber"))
                    Else
                        .NmGrupoContaAReceber = String.Empty
                    End If
                    ' The checksum is converted like the other numbers but falls back to a literal
                    ' 0 when null.
                    If drTipoContaAReceber("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(drTipoContaAReceber("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Rows are added in the order the reader returns them; nothing here sorts or
                ' removes duplicates.
                LiTipoContaAReceberVO.Add(obTipoContaAReceberVO)

            End While

        Catch ex As Exception
            ' Any failure, including the permission exception, goes back to the caller after the
            ' Finally block has run.
            Throw ex

        Finally
            ' Runs on success and on failure; the connection is closed first and the reader after
            ' it.
            BDados.FecharConexao()

            ' Covers a failure before the DAL returned a reader, such as an error from the
            ' permission check, when there is no reader to close.
            If drTipoContaAReceber IsNot Nothing Then
                drTipoContaAReceber.Close()
            End If

        End Try

        Return LiTipoContaAReceberVO

    End Function

    ''' <summary>
    ''' Obtem um objeto do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="CdTipoContaAReceber"> Código de pesquisa</param>
    Public Function Obter(ByRef CdTipoContaAReceber As Byte) As TipoContaAReceberBO

        ' A Byte compared with Nothing is compared with 0. Code 0 is therefore refused before any
        ' connection is opened, while codes 1 to 255 go on to the query.
        If CdTipoContaAReceber = Nothing Then
            Throw New Exception("Erro na consulta da TipoContaAReceber, não foi informado o código para pesquisa")
        End If

        ' Same steps as Consultar, but for one code and at most one row.
        Dim TipoContaAReceberDAL As ITipoContaAReceberDAL = FabricaDeDados.FabricarTipoContaAReceberDAL()
        Dim drTipoContaAReceber As Common.DbDataReader
        Dim obTipoContaAReceberVO As TipoContaAReceberBO = Nothing

        Try
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL's _obter returns a reader for just the requested code.
            drTipoContaAReceber = TipoContaAReceberDAL._obter(BDados, CdTipoContaAReceber)

            ' Only the first row is read. If there is none, obTipoContaAReceberVO stays Nothing
            ' and the caller receives Nothing, so callers must test the result.
            If drTipoContaAReceber.Read() Then

                obTipoContaAReceberVO = New TipoContaAReceberBO(BDados)

                With obTipoContaAReceberVO
                    ' Columns are mapped exactly as in Consultar, with the same null fallbacks.
                    If drTipoContaAReceber("Cd_GrupoContaAReceber") IsNot DBNull.Value Then
                        .CdGrupoContaAReceber = CInt(drTipoContaAReceber("Cd_GrupoContaAReceber"))
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                        .CdTipoContaAReceber = CByte(drTipoContaAReceber("Cd_TipoContaAReceber"))
                    Else
                        .CdTipoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Bloquear") IsNot DBNull.Value Then
                        .FlBloquear = CBool(drTipoContaAReceber("Fl_Bloquear"))
                    Else
                        .FlBloquear = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Cobrar") IsNot DBNull.Value Then
                        .FlCobrar = CBool(drTipoContaAReceber("Fl_Cobrar"))
                    Else
                        .FlCobrar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigAgencia") IsNot DBNull.Value Then
                        .FlDigAgencia = CBool(drTipoContaAReceber("Fl_DigAgencia"))
                    Else
                        .FlDigAgencia = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigBanco") IsNot DBNull.Value Then
                        .FlDigBanco = CBool(drTipoContaAReceber("Fl_DigBanco"))
                    Else
                        .FlDigBanco = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigCmc7") IsNot DBNull.Value Then
                        .FlDigCmc7 = CBool(drTipoContaAReceber("Fl_DigCmc7"))
                    Else
                        .FlDigCmc7 = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigConta") IsNot DBNull.Value Then
                        .FlDigConta = CBool(drTipoContaAReceber("Fl_DigConta"))
                    Else
                        .FlDigConta = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigNumero") IsNot DBNull.Value Then
                        .FlDigNumero = CBool(drTipoContaAReceber("Fl_DigNumero"))
                    Else
                        .FlDigNumero = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Negativar") IsNot DBNull.Value Then
                        .FlNegativar = CBool(drTipoContaAReceber("Fl_Negativar"))
                    Else
                        .FlNegativar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Reapresentar") IsNot DBNull.Value Then
                        .FlReapresentar = CBool(drTipoContaAReceber("Fl_Reapresentar"))
                    Else
                        .FlReapresentar = Nothing
                    End If
                    If drTipoContaAReceber("Ic_GeraDebitoContaBanco") IsNot DBNull.Value Then
                        .IcGeraDebitoContaBanco = CBool(drTipoContaAReceber("Ic_GeraDebitoContaBanco"))
                    Else
                        .IcGeraDebitoContaBanco = Nothing
                    End If
                    If drTipoContaAReceber("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(drTipoContaAReceber("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drTipoContaAReceber("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(drTipoContaAReceber("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(drTipoContaAReceber("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Mensagem") IsNot DBNull.Value Then
                        .NmMensagem = CStr(drTipoContaAReceber("Nm_Mensagem"))
                    Else
                        .NmMensagem = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_MotivoReapresentar") IsNot DBNull.Value Then
                        .NmMotivoReapresentar = CStr(drTipoContaAReceber("Nm_MotivoReapresentar"))
                    Else
                        .NmMotivoReapresentar = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_GrupoContaAReceber") IsNot DBNull.Value Then
                        .NmGrupoContaAReceber = CStr(drTipoContaAReceber("Nm_GrupoContaAReceber"))
                    Else
                        .NmGrupoContaAReceber = String.Empty
                    End If
                    If drTipoContaAReceber("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(drTipoContaAReceber("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With


            End If
        Catch ex As Exception
            ' Failures, including a denied permission, reach the caller only after the Finally
            ' block.
            Throw ex

        Finally
            ' Closes the connection opened above, whether or not a row was found.
            BDados.FecharConexao()

            If drTipoContaAReceber IsNot Nothing Then
                drTipoContaAReceber.Close()
            End If

        End Try

        ' Nothing when no row matched; otherwise the filled object.
        Return obTipoContaAReceberVO

    End Function

    ''' <summary>
    ''' Consulta de objetos do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="CdTipoContaAReceber"> Código de pesquisa</param>
    Friend Function _consultar(Optional ByVal CdTipoContaAReceber As Byte = 0) As List(Of TipoContaAReceberBO)

        ' Friend counterpart of Consultar for code that already holds BDados open. It neither
        ' opens nor closes the connection, so the caller must open it before the call and close it
        ' afterwards.
        Dim TipoContaAReceberDAL As ITipoContaAReceberDAL = FabricaDeDados.FabricarTipoContaAReceberDAL()
        Dim drTipoContaAReceber As Common.DbDataReader = Nothing
        Dim LiTipoContaAReceberVO As New List(Of TipoContaAReceberBO)
        Dim obTipoContaAReceberVO As TipoContaAReceberBO

        Try
            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Consultar") Then
                ' The permission check still runs, using whatever connection state the caller
                ' left.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Reads on the caller's already open connection.
            drTipoContaAReceber = TipoContaAReceberDAL._consultar(BDados, CdTipoContaAReceber)

            While drTipoContaAReceber.Read()

                ' Objects share the caller's BancoDeDados, the same handle this class was built
                ' with.
                obTipoContaAReceberVO = New TipoContaAReceberBO(BDados)

                With obTipoContaAReceberVO
                    ' Same column mapping and null fallbacks as Consultar.
                    If drTipoContaAReceber("Cd_GrupoContaAReceber") IsNot DBNull.Value Then
                        .CdGrupoContaAReceber = CInt(drTipoContaAReceber("Cd_GrupoContaAReceber"))
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                        .CdTipoContaAReceber = CByte(drTipoContaAReceber("Cd_TipoContaAReceber"))
                    Else
                        .CdTipoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Bloquear") IsNot DBNull.Value Then
                        .FlBloquear = CBool(drTipoContaAReceber("Fl_Bloquear"))
                    Else
                        .FlBloquear = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Cobrar") IsNot DBNull.Value Then
                        .FlCobrar = CBool(drTipoContaAReceber("Fl_Cobrar"))
                    Else
                        .FlCobrar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigAgencia") IsNot DBNull.Value Then
                        .FlDigAgencia = CBool(drTipoContaAReceber("Fl_DigAgencia"))
                    Else
                        .FlDigAgencia = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigBanco") IsNot DBNull.Value Then
                        .FlDigBanco = CBool(drTipoContaAReceber("Fl_DigBanco"))
                    Else
                        .FlDigBanco = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigCmc7") IsNot DBNull.Value Then
                        .FlDigCmc7 = CBool(drTipoContaAReceber("Fl_DigCmc7"))
                    Else
                        .FlDigCmc7 = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigConta") IsNot DBNull.Value Then
                        .FlDigConta = CBool(drTipoContaAReceber("Fl_DigConta"))
                    Else
                        .FlDigConta = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigNumero") IsNot DBNull.Value Then
                        .FlDigNumero = CBool(drTipoContaAReceber("Fl_DigNumero"))
                    Else
                        .FlDigNumero = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Negativar") IsNot DBNull.Value Then
                        .FlNegativar = CBool(drTipoContaAReceber("Fl_Negativar"))
                    Else
                        .FlNegativar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Reapresentar") IsNot DBNull.Value Then
                        .FlReapresentar = CBool(drTipoContaAReceber("Fl_Reapresentar"))
                    Else
                        .FlReapresentar = Nothing
                    End If
                    If drTipoContaAReceber("Ic_GeraDebitoContaBanco") IsNot DBNull.Value Then
                        .IcGeraDebitoContaBanco = CBool(drTipoContaAReceber("Ic_GeraDebitoContaBanco"))
                    Else
                        .IcGeraDebitoContaBanco = Nothing
                    End If
                    If drTipoContaAReceber("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(drTipoContaAReceber("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drTipoContaAReceber("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(drTipoContaAReceber("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(drTipoContaAReceber("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Mensagem") IsNot DBNull.Value Then
                        .NmMensagem = CStr(drTipoContaAReceber("Nm_Mensagem"))
                    Else
                        .NmMensagem = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_MotivoReapresentar") IsNot DBNull.Value Then
                        .NmMotivoReapresentar = CStr(drTipoContaAReceber("Nm_MotivoReapresentar"))
                    Else
                        .NmMotivoReapresentar = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_GrupoContaAReceber") IsNot DBNull.Value Then
                        .NmGrupoContaAReceber = CStr(drTipoContaAReceber("Nm_GrupoContaAReceber"))
                    Else
                        .NmGrupoContaAReceber = String.Empty
                    End If
                    If drTipoContaAReceber("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(drTipoContaAReceber("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Each row becomes one list entry, in reader order.
                LiTipoContaAReceberVO.Add(obTipoContaAReceberVO)

            End While

        Catch ex As Exception
            ' Errors go back to the caller, whose connection stays in whatever state it was.
            Throw ex

        Finally
            ' Only the reader is closed here; the connection belongs to the caller and stays open.
            If drTipoContaAReceber IsNot Nothing Then
                drTipoContaAReceber.Close()
            End If

        End Try

        ' An empty list when no row matches.
        Return LiTipoContaAReceberVO

    End Function

    ''' <summary>
    ''' Obtem um objeto do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="CdTipoContaAReceber"> Código de pesquisa</param>
    Friend Function _obter(ByRef CdTipoContaAReceber As Byte) As TipoContaAReceberBO

        ' Refuses code 0 (a Byte equal to Nothing) before touching the database, like Obter.
        If CdTipoContaAReceber = Nothing Then
            Throw New Exception("Erro na consulta da TipoContaAReceber, não foi informado o código para pesquisa")
        End If

        ' Friend counterpart of Obter: the same single-row lookup, but on a connection the caller
        ' has already opened.
        Dim TipoContaAReceberDAL As ITipoContaAReceberDAL = FabricaDeDados.FabricarTipoContaAReceberDAL()
        Dim drTipoContaAReceber As Common.DbDataReader
        Dim obTipoContaAReceberVO As TipoContaAReceberBO = Nothing

        Try
            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection; nothing here opens it.
            drTipoContaAReceber = TipoContaAReceberDAL._obter(BDados, CdTipoContaAReceber)

            ' Without a row the result stays Nothing.
            If drTipoContaAReceber.Read() Then

                obTipoContaAReceberVO = New TipoContaAReceberBO(BDados)

                With obTipoContaAReceberVO
                    ' The same mapping appears in all four readers, so a column change must be
                    ' repeated in each of them.
                    If drTipoContaAReceber("Cd_GrupoContaAReceber") IsNot DBNull.Value Then
                        .CdGrupoContaAReceber = CInt(drTipoContaAReceber("Cd_GrupoContaAReceber"))
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                        .CdTipoContaAReceber = CByte(drTipoContaAReceber("Cd_TipoContaAReceber"))
                    Else
                        .CdTipoContaAReceber = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Bloquear") IsNot DBNull.Value Then
                        .FlBloquear = CBool(drTipoContaAReceber("Fl_Bloquear"))
                    Else
                        .FlBloquear = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Cobrar") IsNot DBNull.Value Then
                        .FlCobrar = CBool(drTipoContaAReceber("Fl_Cobrar"))
                    Else
                        .FlCobrar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigAgencia") IsNot DBNull.Value Then
                        .FlDigAgencia = CBool(drTipoContaAReceber("Fl_DigAgencia"))
                    Else
                        .FlDigAgencia = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigBanco") IsNot DBNull.Value Then
                        .FlDigBanco = CBool(drTipoContaAReceber("Fl_DigBanco"))
                    Else
                        .FlDigBanco = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigCmc7") IsNot DBNull.Value Then
                        .FlDigCmc7 = CBool(drTipoContaAReceber("Fl_DigCmc7"))
                    Else
                        .FlDigCmc7 = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigConta") IsNot DBNull.Value Then
                        .FlDigConta = CBool(drTipoContaAReceber("Fl_DigConta"))
                    Else
                        .FlDigConta = Nothing
                    End If
                    If drTipoContaAReceber("Fl_DigNumero") IsNot DBNull.Value Then
                        .FlDigNumero = CBool(drTipoContaAReceber("Fl_DigNumero"))
                    Else
                        .FlDigNumero = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Negativar") IsNot DBNull.Value Then
                        .FlNegativar = CBool(drTipoContaAReceber("Fl_Negativar"))
                    Else
                        .FlNegativar = Nothing
                    End If
                    If drTipoContaAReceber("Fl_Reapresentar") IsNot DBNull.Value Then
                        .FlReapresentar = CBool(drTipoContaAReceber("Fl_Reapresentar"))
                    Else
                        .FlReapresentar = Nothing
                    End If
                    If drTipoContaAReceber("Ic_GeraDebitoContaBanco") IsNot DBNull.Value Then
                        .IcGeraDebitoContaBanco = CBool(drTipoContaAReceber("Ic_GeraDebitoContaBanco"))
                    Else
                        .IcGeraDebitoContaBanco = Nothing
                    End If
                    If drTipoContaAReceber("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(drTipoContaAReceber("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drTipoContaAReceber("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(drTipoContaAReceber("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(drTipoContaAReceber("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_Mensagem") IsNot DBNull.Value Then
                        .NmMensagem = CStr(drTipoContaAReceber("Nm_Mensagem"))
                    Else
                        .NmMensagem = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_MotivoReapresentar") IsNot DBNull.Value Then
                        .NmMotivoReapresentar = CStr(drTipoContaAReceber("Nm_MotivoReapresentar"))
                    Else
                        .NmMotivoReapresentar = String.Empty
                    End If
                    If drTipoContaAReceber("Nm_GrupoContaAReceber") IsNot DBNull.Value Then
                        .NmGrupoContaAReceber = CStr(drTipoContaAReceber("Nm_GrupoContaAReceber"))
                    Else
                        .NmGrupoContaAReceber = String.Empty
                    End If
                    If drTipoContaAReceber("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(drTipoContaAReceber("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With


            End If
        Catch ex As Exception
            Throw ex

        Finally
            ' Closes only the reader; the caller keeps the connection and closes it later.
            If drTipoContaAReceber IsNot Nothing Then
                drTipoContaAReceber.Close()
            End If

        End Try

        ' Nothing when the code was not found.
        Return obTipoContaAReceberVO

    End Function

    ''' <summary>
    ''' Salva uma lista de objetos do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="TipoContaAReceberBO"> Lista de objetos a serem salvos</param>
    Public Sub Salvar(ByRef TipoContaAReceberBO As List(Of TipoContaAReceberBO))

        ' Saves only the changed objects of a list inside one new transaction.
        Try

            ' Opened only for the permission check; it is closed again before the transaction
            ' starts.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Alterar") Then
                ' Saving a list needs the "Alterar" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here and reopened after the TransactionScope starts. A provider that enlists
            ' a connection when it opens can then join the new transaction.
            BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction, even if the caller is already inside
            ' one, so this save is completed or aborted on its own.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope; every object below uses this connection.
                BDados.AbrirConexao()

                ' Only objects whose FoiAtualizado is True are saved. A list with no changes
                ' writes nothing but still completes the scope.
                For Each obTipoContaAReceberVO As TipoContaAReceberBO In TipoContaAReceberBO
                    If obTipoContaAReceberVO.FoiAtualizado Then
                        ' Each object is pointed at this class's BancoDeDados before _salvar, so
                        ' every write goes through the connection opened inside the scope.
                        obTipoContaAReceberVO.DefinirBDados(BDados)
                        obTipoContaAReceberVO._salvar()
                    End If
                Next

                ' Reached only after every changed object saved without error. If any _salvar
                ' throws, Complete is skipped and disposing the scope aborts the transaction.
                scope.Complete()

            End Using


        Catch ex As Exception
            ' The caller receives the failure after the connection is closed in Finally.
            Throw ex

        Finally
            ' Runs after the scope has been disposed, on success and on failure.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Salva 1 objeto único do tipo TipoContaAReceberBO
    ''' </summary>
    ''' <param name="TipoContaAReceberBO"> TipoContaAReceberBO a ser salvo</param>
    Public Sub Salvar(ByRef TipoContaAReceberBO As TipoContaAReceberBO)

        Try

            ' Same flow as the list overload, for one object.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Alterar") Then
                ' Also needs the "Alterar" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so it can be reopened after the new scope starts.
            BDados.FecharConexao()

            ' Unlike the list overload there is no FoiAtualizado test: the object is saved whether
            ' or not it changed.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                    ' Binding the object to this class's BancoDeDados makes _salvar use the
                    ' connection opened inside the scope.
                    TipoContaAReceberBO.DefinirBDados(BDados)
                    TipoContaAReceberBO._salvar()

                ' Skipped when _salvar throws, so the transaction is aborted on dispose.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection on every path.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Retorna um novo objeto do tipo TipoContaAReceberBO com uma PK já gerada
    ''' </summary>
    ''' <returns>TipoContaAReceberBO</returns>
    ''' <remarks>Retorna um objeto para ser utilizado na inclusão</remarks>
    Public Function Novo() As TipoContaAReceberBO

        Try
            ' Opened so the permission check can run before the new object is built.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Alterar") Then
                ' Creating an object here needs the "Alterar" permission, not "Incluir".
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ' The new object is bound to this class's BancoDeDados. The Finally block still closes
            ' the connection after this return value has been produced.
            Return New TipoContaAReceberBO(BDados)

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs even though the Try block returns.
            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Método para incluir única de TipoContaAReceber
    ''' </summary>
    ''' <returns>CdTipoContaAReceber</returns>
    ''' <remarks>Sempre retorna 1 caso não tenha erro</remarks>
    Public Function Incluir(ByRef TipoContaAReceber As TipoContaAReceberBO) As Integer

        Try

            ' Unlike Salvar, no TransactionScope is used; the insert runs on the plain connection
            ' opened here.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Incluir") Then
                ' Inserting needs the "Incluir" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object must receive this class's BancoDeDados before _incluir, or it would not
            ' use the connection opened above.
            TipoContaAReceber.DefinirBDados(BDados)
            ' The value comes straight from the object's _incluir; this method passes it on
            ' unchanged.
            Return TipoContaAReceber._incluir()

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection whether the insert succeeded or threw.
            BDados.FecharConexao()

        End Try


    End Function

    ''' <summary>
    ''' Método para alterar única de TipoContaAReceber
    ''' </summary>
    Public Sub Alterar(ByRef TipoContaAReceber As TipoContaAReceberBO)

        Try

            ' Same pattern as Incluir: no TransactionScope and a single object.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Alterar") Then
                ' Updating needs the "Alterar" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binds the object to this class's open connection before _alterar runs.
            TipoContaAReceber.DefinirBDados(BDados)
            TipoContaAReceber._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection on every path.
            BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    ''' Exclui uma lista de objetos do tipo TipoContaAReceberBO no banco
    ''' </summary>
    ''' <param name="TipoContaAReceberBO"> Lista de objetos a serem excluidos</param>
    ''' <param name="IcSincronizando"> Parametro que indica se o registro está sendo sincronizado</param>
    Public Sub Excluir(ByRef TipoContaAReceberBO As List(Of TipoContaAReceberBO), Optional IcSincronizando As Boolean = False)

        Try

            ' Opened only for the permission check, as in Salvar.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Excluir") Then
                ' Deleting needs the "Excluir" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so it can be reopened after the new scope starts.
            BDados.FecharConexao()

            ' A fresh RequiresNew transaction covers every deletion in the list.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Every object in the list is deleted, changed or not; unlike Salvar,
                ' FoiAtualizado is not checked.
                For Each obTipoContaAReceberVO As TipoContaAReceberBO In TipoContaAReceberBO
                    ' Each object must use the connection opened inside the scope.
                    obTipoContaAReceberVO.DefinirBDados(BDados)

                    obTipoContaAReceberVO._excluir()
                Next

                ' Reached only when every _excluir succeeded. One failure skips Complete, and the
                ' transaction is aborted on dispose.
                scope.Complete()

            End Using


        Catch ex As Exception
            Throw ex

        Finally
            ' Runs after the scope is disposed, closing the connection on every path.
            BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    '''  Exclui um objeto único do tipo TipoContaAReceberBO no banco
    ''' </summary>
    ''' <param name="TipoContaAReceberBO"> TipoContaAReceberBO a ser excluido</param>
    ''' <param name="IcSincronizando"> Parametro que indica se o registro está sendo sincronizado</param>
    Public Sub Excluir(ByRef TipoContaAReceberBO As TipoContaAReceberBO, Optional IcSincronizando As Boolean = False)

        Try

            ' Same close-then-reopen pattern as the list overload, for one object.
            BDados.AbrirConexao()

            'Verificar se o usuário tem permissão para acessar a função
            If Not _acessoPermitido("Excluir") Then
                ' Deleting needs the "Excluir" permission.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' A new, independent transaction wraps this single deletion.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Binds the object to the connection reopened inside the scope.
                TipoContaAReceberBO.DefinirBDados(BDados)
                TipoContaAReceberBO._excluir()

                ' Skipped when _excluir throws, which aborts the transaction.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection whether the deletion succeeded or failed.
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Valida se um determinado Usuário tem direito de acessar uma funcionalidade
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Returns True for any of the five names listed below. Any other name throws instead of
        ' returning False.
        _acessoPermitido = False
        ' The user is fetched through Contexto with this class's BancoDeDados. An exception from
        ' this lookup reaches the caller before the method name is examined.
        Dim obUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Each of the five listed names returns True. The methods here pass "Consultar",
        ' "Incluir", "Alterar" and "Excluir".
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True

            Case "Incluir"
                _acessoPermitido = True

            Case "Alterar"
                _acessoPermitido = True

            Case "Excluir"
                _acessoPermitido = True

            ' "Impremir" is matched exactly as spelled; no method in this class passes it.
            Case "Impremir"
                _acessoPermitido = True

            Case Else
                ' For example, "Listar" produces the message "O usuário não tem permissão para
                ' modulo  : Listar procure o suporte técnico", with the name and the support hint
                ' joined into the single placeholder.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only for the five listed names, always with True.
        Return _acessoPermitido

    End Function

#End Region

End Class
