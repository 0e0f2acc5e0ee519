''' <summary>
''' Wraps reads and writes of user-group records (GrupoUsuarioBO) with permission checks and
''' connection handling, and leaves the SQL to the IGrupoUsuarioDAL from FabricaDeDados and to each
''' object's own _salvar, _incluir, _alterar and _excluir. Once past any argument check, each public
''' method opens the shared BDados connection and asks _acessoPermitido whether the group of the
''' user in usuarioVO holds the IcUsuario flag for that operation. Each public method closes the
''' connection again in Finally. The read methods turn each DbDataReader row into a GrupoUsuarioBO,
''' replacing database NULLs with False, 0 or String.Empty. Both Salvar overloads and both Excluir
''' overloads write inside a new TransactionScope. The Friend _consultar and _obter neither open nor
''' close the connection, so they work on whatever state BDados already has.
''' </summary>
Public Class GrupoUsuarioBP

    ''' <summary>
    ''' Each GrupoUsuarioBP gets its own BancoDeDados from the factory when it is built. Every
    ''' method here, every GrupoUsuarioBO created or rebound through DefinirBDados, and the
    ''' permission lookup all use this one object, so the connection state left by one call is the
    ''' state the next call sees.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' Gives callers the same BancoDeDados instance that these methods open and close; there is no
    ''' setter, so it cannot be swapped after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' The user every operation runs on behalf of. _acessoPermitido resolves it through Contexto to
    ''' a UsuarioBO and then to that user's group, whose IcUsuario flags grant or refuse each
    ''' operation.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Read-only view of the VO given to the constructor; no method in this class replaces it.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Stores the VO as given, with no check. It is read only later, when a method reaches
    ''' _acessoPermitido.
    ''' </summary>
    Sub New(ByVal UsuarioVO As Valor.Comum.UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub


    Public Event AndamentoGrupoUsuario(ByVal DsAndamento As String)

#Region " Consultar "

    ''' <summary>
    ''' Consulta de Objeto GrupoUsuario
    ''' </summary>
    ''' <param name="IdGrupoUsuario">Pk</param>
    ''' <returns>GrupoUsuario()</returns>
    Public Function Consultar(Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmGrupoUsuario As String = "") As List(Of GrupoUsuarioBO)


        ' A new DAL instance is made for each call; the query itself runs against the shared
        ' BDados passed to it below.
        Dim GrupoUsuarioDAO As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        ' Declared outside Try so that Finally can close it. It stays Nothing if the permission
        ' check or the query throws first, which is why Finally tests it before calling Close.
        Dim dr As Common.DbDataReader = Nothing
        ' Created up front so the method returns an empty list, not Nothing, when no row matches.
        Dim GrupoUsuarios As New List(Of GrupoUsuarioBO)
        Try

            ' Opened before the permission check because _acessoPermitido reads the user and the
            ' group through this same BDados.
            BDados.AbrirConexao()

            ' Passes only if the caller's group has IcUsuarioConsultar set. A False flag ends the
            ' call here, before any query runs, and Finally still closes the connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' How IdGrupoUsuario and NmGrupoUsuario narrow the result, including their default
            ' values, is decided inside the DAL's _consultar; this method forwards them unchanged.
            dr = GrupoUsuarioDAO._consultar(BDados, IdGrupoUsuario, NmGrupoUsuario)

            ' Each row read yields one new GrupoUsuarioBO bound to BDados, so the list keeps the
            ' order in which the reader returns rows.
            While dr.Read

                Dim GrupoUsuarioBO As New GrupoUsuarioBO(BDados)
                With GrupoUsuarioBO

                    ' Each column is tested for DBNull before conversion, because CType on
                    ' DBNull.Value throws. A NULL permission flag reads as False, so a missing
                    ' value never grants a right. For example, a row with ClienteAlterar NULL and
                    ' ClienteConsultar True gives ClienteAlterar = False and ClienteConsultar =
                    ' True.
                    If dr("ClienteAlterar") IsNot DBNull.Value Then
                        .ClienteAlterar = CType(dr("ClienteAlterar"), Boolean)
                    Else
                        .ClienteAlterar = False
                    End If
                    If dr("ClienteConsultar") IsNot DBNull.Value Then
                        .ClienteConsultar = CType(dr("ClienteConsultar"), Boolean)
                    Else
                        .ClienteConsultar = False
                    End If
                    If dr("ClienteExcluir") IsNot DBNull.Value Then
                        .ClienteExcluir = CType(dr("ClienteExcluir"), Boolean)
                    Else
                        .ClienteExcluir = False
                    End If
                    If dr("ClienteIncluir") IsNot DBNull.Value Then
                        .ClienteIncluir = CType(dr("ClienteIncluir"), Boolean)
                    Else
                        .ClienteIncluir = False
                    End If
                    If dr("ComputadorAlterar") IsNot DBNull.Value Then
                        .ComputadorAlterar = CType(dr("ComputadorAlterar"), Boolean)
                    Else
                        .ComputadorAlterar = False
                    End If
                    If dr("ComputadorConsultar") IsNot DBNull.Value Then
                        .ComputadorConsultar = CType(dr("ComputadorConsultar"), Boolean)
                    Else
                        .ComputadorConsultar = False
                    End If
                    If dr("ComputadorExcluir") IsNot DBNull.Value Then
                        .ComputadorExcluir = CType(dr("ComputadorExcluir"), Boolean)
                    Else
                        .ComputadorExcluir = False
                    End If
                    If dr("ComputadorIncluir") IsNot DBNull.Value Then
                        .ComputadorIncluir = CType(dr("ComputadorIncluir"), Boolean)
                    Else
                        .ComputadorIncluir = False
                    End If
                    If dr("ConexaoAlterar") IsNot DBNull.Value Then
                        .ConexaoAlterar = CType(dr("ConexaoAlterar"), Boolean)
                    Else
                        .ConexaoAlterar = False
                    End If
                    If dr("ConexaoConsultar") IsNot DBNull.Value Then
                        .ConexaoConsultar = CType(dr("ConexaoConsultar"), Boolean)
                    Else
                        .ConexaoConsultar = False
                    End If
                    If dr("ConexaoExcluir") IsNot DBNull.Value Then
                        .ConexaoExcluir = CType(dr("ConexaoExcluir"), Boolean)
                    Else
                        .ConexaoExcluir = False
                    End If
                    If dr("ConexaoIncluir") IsNot DBNull.Value Then
                        .ConexaoIncluir = CType(dr("ConexaoIncluir"), Boolean)
                    Else
                        .ConexaoIncluir = False
                    End If
                    ' These four IcUsuario columns fill the same flags that _acessoPermitido tests
                    ' on the caller's group object to allow or refuse the operations of this
                    ' class.
                    If dr("IcUsuarioAlterar") IsNot DBNull.Value Then
                        .IcUsuarioAlterar = CType(dr("IcUsuarioAlterar"), Boolean)
                    Else
                        .IcUsuarioAlterar = False
                    End If
                    If dr("IcUsuarioConsultar") IsNot DBNull.Value Then
                        .IcUsuarioConsultar = CType(dr("IcUsuarioConsultar"), Boolean)
                    Else
                        .IcUsuarioConsultar = False
                    End If
                    If dr("IcUsuarioExcluir") IsNot DBNull.Value Then
                        .IcUsuarioExcluir = CType(dr("IcUsuarioExcluir"), Boolean)
                    Else
                        .IcUsuarioExcluir = False
                    End If
                    If dr("IcUsuarioIncluir") IsNot DBNull.Value Then
                        .IcUsuarioIncluir = CType(dr("IcUsuarioIncluir"), Boolean)
                    Else
                        .IcUsuarioIncluir = False
                    End If
                    ' A NULL key maps to 0. Passing that id back to Obter or _obter would throw,
                    ' since both refuse 0.
                    If dr("IdGrupoUsuario") IsNot DBNull.Value Then
                        .IdGrupoUsuario = CType(dr("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = 0
                    End If
                    If dr("ModuloSistemaAlterar") IsNot DBNull.Value Then
                        .ModuloSistemaAlterar = CType(dr("ModuloSistemaAlterar"), Boolean)
                    Else
                        .ModuloSistemaAlterar = False
                    End If
                    If dr("ModuloSistemaConsultar") IsNot DBNull.Value Then
                        .ModuloSistemaConsultar = CType(dr("ModuloSistemaConsultar"), Boolean)
                    Else
                        .ModuloSistemaConsultar = False
                    End If
                    If dr("ModuloSistemaExcluir") IsNot DBNull.Value Then
                        .ModuloSistemaExcluir = CType(dr("ModuloSistemaExcluir"), Boolean)
                    Else
                        .ModuloSistemaExcluir = False
                    End If
                    If dr("ModuloSistemaIncluir") IsNot DBNull.Value Then
                        .ModuloSistemaIncluir = CType(dr("ModuloSistemaIncluir"), Boolean)
                    Else
                        .ModuloSistemaIncluir = False
                    End If
                    If dr("MonitoramentoAlterar") IsNot DBNull.Value Then
                        .MonitoramentoAlterar = CType(dr("MonitoramentoAlterar"), Boolean)
                    Else
                        .MonitoramentoAlterar = False
                    End If
                    If dr("MonitoramentoConsultar") IsNot DBNull.Value Then
                        .MonitoramentoConsultar = CType(dr("MonitoramentoConsultar"), Boolean)
                    Else
                        .MonitoramentoConsultar = False
                    End If
                    If dr("MonitoramentoExcluir") IsNot DBNull.Value Then
                        .MonitoramentoExcluir = CType(dr("MonitoramentoExcluir"), Boolean)
                    Else
                        .MonitoramentoExcluir = False
                    End If
                    If dr("MonitoramentoIncluir") IsNot DBNull.Value Then
                        .MonitoramentoIncluir = CType(dr("MonitoramentoIncluir"), Boolean)
                    Else
                        .MonitoramentoIncluir = False
                    End If
                    ' The name falls back to String.Empty rather than Nothing, so code using
                    ' NmGrupoUsuario on a returned object does not need a null test.
                    If dr("NmGrupoUsuario") IsNot DBNull.Value Then
                        .NmGrupoUsuario = CType(dr("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If
                    If dr("UsuarioClienteAlterar") IsNot DBNull.Value Then
                        .UsuarioClienteAlterar = CType(dr("UsuarioClienteAlterar"), Boolean)
                    Else
                        .UsuarioClienteAlterar = False
                    End If
                    If dr("UsuarioClienteConsultar") IsNot DBNull.Value Then
                        .UsuarioClienteConsultar = CType(dr("UsuarioClienteConsultar"), Boolean)
                    Else
                        .UsuarioClienteConsultar = False
                    End If
                    If dr("UsuarioClienteExcluir") IsNot DBNull.Value Then
                        .UsuarioClienteExcluir = CType(dr("UsuarioClienteExcluir"), Boolean)
                    Else
                        .UsuarioClienteExcluir = False
                    End If
                    If dr("UsuarioClienteIncluir") IsNot DBNull.Value Then
                        .UsuarioClienteIncluir = CType(dr("UsuarioClienteIncluir"), Boolean)
                    Else
                        .UsuarioClienteIncluir = False
                    End If
                    ' The column is No_CheckSum but the property is NoCheckSum, and it is
                    ' converted with CInt rather than CType; a NULL gives 0. This class only
                    ' carries the value and never compares it.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' The object is added only after all its columns are mapped. A conversion failure
                ' on any column throws out of the loop, and the caller gets the exception instead
                ' of a partial list.
                GrupoUsuarios.Add(GrupoUsuarioBO)

            End While

        Catch ex As Exception
            ' Failures from the permission check, the query or the mapping all reach the caller;
            ' none is swallowed here.
            Throw ex
        Finally
            ' Runs on success and on every failure, including a refused permission, so the
            ' connection opened at the top is always asked to close before the method exits.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' Reached only when nothing threw; the list may be empty.
        Return GrupoUsuarios

    End Function

    ''' <summary>
    ''' Looks up one group by key, with the same permission rule and the same row mapping as
    ''' Consultar, but returns a single object instead of a list.
    ''' </summary>
    Public Function Obter(ByRef IdGrupoUsuario As Integer) As GrupoUsuarioBO
        ' This test runs before Try, so an id of 0 throws a plain Exception without opening the
        ' connection or checking permission, and Finally does not run.
        If IdGrupoUsuario = 0 Then Throw New Exception("Erro na consulta da GrupoUsuario, não foi informado o código para pesquisa")

        Dim GrupoUsuarioDAO As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        Dim dr As Common.DbDataReader = Nothing

        ' Stays Nothing when the reader has no row, and that Nothing is what the caller receives,
        ' so callers must test the result.
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Nothing
        Try

            BDados.AbrirConexao()

            ' Fetching a single group needs the same IcUsuarioConsultar flag as listing them.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoUsuarioDAO._obter(BDados, IdGrupoUsuario)

            ' Only the first row is read. If the DAL returns more than one row, the others are
            ' ignored.
            If dr.Read Then

                GrupoUsuarioBO = New GrupoUsuarioBO(BDados)
                With GrupoUsuarioBO

                    If dr("ClienteAlterar") IsNot DBNull.Value Then
                        .ClienteAlterar = CType(dr("ClienteAlterar"), Boolean)
                    Else
                        .ClienteAlterar = False
                    End If
                    If dr("ClienteConsultar") IsNot DBNull.Value Then
                        .ClienteConsultar = CType(dr("ClienteConsultar"), Boolean)
                    Else
                        .ClienteConsultar = False
                    End If
                    If dr("ClienteExcluir") IsNot DBNull.Value Then
                        .ClienteExcluir = CType(dr("ClienteExcluir"), Boolean)
                    Else
                        .ClienteExcluir = False
                    End If
                    If dr("ClienteIncluir") IsNot DBNull.Value Then
                        .ClienteIncluir = CType(dr("ClienteIncluir"), Boolean)
                    Else
                        .ClienteIncluir = False
                    End If
                    If dr("ComputadorAlterar") IsNot DBNull.Value Then
                        .ComputadorAlterar = CType(dr("ComputadorAlterar"), Boolean)
                    Else
                        .ComputadorAlterar = False
                    End If
                    If dr("ComputadorConsultar") IsNot DBNull.Value Then
                        .ComputadorConsultar = CType(dr("ComputadorConsultar"), Boolean)
                    Else
                        .ComputadorConsultar = False
                    End If
                    If dr("ComputadorExcluir") IsNot DBNull.Value Then
                        .ComputadorExcluir = CType(dr("ComputadorExcluir"), Boolean)
                    Else
                        .ComputadorExcluir = False
                    End If
                    If dr("ComputadorIncluir") IsNot DBNull.Value Then
                        .ComputadorIncluir = CType(dr("ComputadorIncluir"), Boolean)
                    Else
                        .ComputadorIncluir = False
                    End If
                    If dr("ConexaoAlterar") IsNot DBNull.Value Then
                        .ConexaoAlterar = CType(dr("ConexaoAlterar"), Boolean)
                    Else
                        .ConexaoAlterar = False
                    End If
                    If dr("ConexaoConsultar") IsNot DBNull.Value Then
                        .ConexaoConsultar = CType(dr("ConexaoConsultar"), Boolean)
                    Else
                        .ConexaoConsultar = False
                    End If
                    If dr("ConexaoExcluir") IsNot DBNull.Value Then
                        .ConexaoExcluir = CType(dr("ConexaoExcluir"), Boolean)
                    Else
                        .ConexaoExcluir = False
                    End If
                    If dr("ConexaoIncluir") IsNot DBNull.Value Then
                        .ConexaoIncluir = CType(dr("ConexaoIncluir"), Boolean)
                    Else
                        .ConexaoIncluir = False
                    End If
                    If dr("IcUsuarioAlterar") IsNot DBNull.Value Then
                        .IcUsuarioAlterar = CType(dr("IcUsuarioAlterar"), Boolean)
                    Else
                        .IcUsuarioAlterar = False
                    End If
                    If dr("IcUsuarioConsultar") IsNot DBNull.Value Then
                        .IcUsuarioConsultar = CType(dr("IcUsuarioConsultar"), Boolean)
                    Else
                        .IcUsuarioConsultar = False
                    End If
                    If dr("IcUsuarioExcluir") IsNot DBNull.Value Then
                        .IcUsuarioExcluir = CType(dr("IcUsuarioExcluir"), Boolean)
                    Else
                        .IcUsuarioExcluir = False
                    End If
                    If dr("IcUsuarioIncluir") IsNot DBNull.Value Then
                        .IcUsuarioIncluir = CType(dr("IcUsuarioIncluir"), Boolean)
                    Else
                        .IcUsuarioIncluir = False
                    End If
                    ' The key on the result comes from the row, not from the argument. If the key
                    ' column is NULL, the result holds 0 even though a nonzero id was requested.
                    If dr("IdGrupoUsuario") IsNot DBNull.Value Then
                        .IdGrupoUsuario = CType(dr("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = 0
                    End If
                    If dr("ModuloSistemaAlterar") IsNot DBNull.Value Then
                        .ModuloSistemaAlterar = CType(dr("ModuloSistemaAlterar"), Boolean)
                    Else
                        .ModuloSistemaAlterar = False
                    End If
                    If dr("ModuloSistemaConsultar") IsNot DBNull.Value Then
                        .ModuloSistemaConsultar = CType(dr("ModuloSistemaConsultar"), Boolean)
                    Else
                        .ModuloSistemaConsultar = False
                    End If
                    If dr("ModuloSistemaExcluir") IsNot DBNull.Value Then
                        .ModuloSistemaExcluir = CType(dr("ModuloSistemaExcluir"), Boolean)
                    Else
                        .ModuloSistemaExcluir = False
                    End If
                    If dr("ModuloSistemaIncluir") IsNot DBNull.Value Then
                        .ModuloSistemaIncluir = CType(dr("ModuloSistemaIncluir"), Boolean)
                    Else
                        .ModuloSistemaIncluir = False
                    End If
                    If dr("MonitoramentoAlterar") IsNot DBNull.Value Then
                        .MonitoramentoAlterar = CType(dr("MonitoramentoAlterar"), Boolean)
                    Else
                        .MonitoramentoAlterar = False
                    End If
                    If dr("MonitoramentoConsultar") IsNot DBNull.Value Then
                        .MonitoramentoConsultar = CType(dr("MonitoramentoConsultar"), Boolean)
                    Else
                        .MonitoramentoConsultar = False
                    End If
                    If dr("MonitoramentoExcluir") IsNot DBNull.Value Then
                        .MonitoramentoExcluir = CType(dr("MonitoramentoExcluir"), Boolean)
                    Else
                        .MonitoramentoExcluir = False
                    End If
                    If dr("MonitoramentoIncluir") IsNot DBNull.Value Then
                        .MonitoramentoIncluir = CType(dr("MonitoramentoIncluir"), Boolean)
                    Else
                        .MonitoramentoIncluir = False
                    End If
                    ' A NULL name column yields String.Empty here too, matching Consultar, so both
                    ' paths give the same shape of object.
                    If dr("NmGrupoUsuario") IsNot DBNull.Value Then
                        .NmGrupoUsuario = CType(dr("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If
                    If dr("UsuarioClienteAlterar") IsNot DBNull.Value Then
                        .UsuarioClienteAlterar = CType(dr("UsuarioClienteAlterar"), Boolean)
                    Else
                        .UsuarioClienteAlterar = False
                    End If
                    If dr("UsuarioClienteConsultar") IsNot DBNull.Value Then
                        .UsuarioClienteConsultar = CType(dr("UsuarioClienteConsultar"), Boolean)
                    Else
                        .UsuarioClienteConsultar = False
                    End If
                    If dr("UsuarioClienteExcluir") IsNot DBNull.Value Then
                        .UsuarioClienteExcluir = CType(dr("UsuarioClienteExcluir"), Boolean)
                    Else
                        .UsuarioClienteExcluir = False
                    End If
                    If dr("UsuarioClienteIncluir") IsNot DBNull.Value Then
                        .UsuarioClienteIncluir = CType(dr("UsuarioClienteIncluir"), Boolean)
                    Else
                        .UsuarioClienteIncluir = False
                    End If
                    ' NoCheckSum is filled from the row just as in Consultar, so an object from
                    ' Obter and the same row from Consultar carry the same value.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup as Consultar. The connection close and the reader close run whether the
            ' row was found, missing, or the call failed after the zero check.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' Either the filled object or Nothing; a thrown error never reaches this line.
        Return GrupoUsuarioBO

    End Function


    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados, so the caller
    ''' controls the connection. Being Friend, it is callable only from within this assembly.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmGrupoUsuario As String = "") As List(Of GrupoUsuarioBO)

        Dim GrupoUsuarioDAO As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim GrupoUsuarios As New List(Of GrupoUsuarioBO)
        Try

            ' The permission check still runs, through the same BDados as the query, so it also
            ' depends on the connection state the caller prepared.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Filters are forwarded to the DAL exactly as in Consultar.
            dr = GrupoUsuarioDAO._consultar(BDados, IdGrupoUsuario, NmGrupoUsuario)

            While dr.Read

                Dim GrupoUsuarioBO As New GrupoUsuarioBO(BDados)
                With GrupoUsuarioBO

                    If dr("ClienteAlterar") IsNot DBNull.Value Then
                        .ClienteAlterar = CType(dr("ClienteAlterar"), Boolean)
                    Else
                        .ClienteAlterar = False
                    End If
                    If dr("ClienteConsultar") IsNot DBNull.Value Then
                        .ClienteConsultar = CType(dr("ClienteConsultar"), Boolean)
                    Else
                        .ClienteConsultar = False
                    End If
                    If dr("ClienteExcluir") IsNot DBNull.Value Then
                        .ClienteExcluir = CType(dr("ClienteExcluir"), Boolean)
                    Else
                        .ClienteExcluir = False
                    End If
                    If dr("ClienteIncluir") IsNot DBNull.Value Then
                        .ClienteIncluir = CType(dr("ClienteIncluir"), Boolean)
                    Else
                        .ClienteIncluir = False
                    End If
                    If dr("ComputadorAlterar") IsNot DBNull.Value Then
                        .ComputadorAlterar = CType(dr("ComputadorAlterar"), Boolean)
                    Else
                        .ComputadorAlterar = False
                    End If
                    If dr("ComputadorConsultar") IsNot DBNull.Value Then
                        .ComputadorConsultar = CType(dr("ComputadorConsultar"), Boolean)
                    Else
                        .ComputadorConsultar = False
                    End If
                    If dr("ComputadorExcluir") IsNot DBNull.Value Then
                        .ComputadorExcluir = CType(dr("ComputadorExcluir"), Boolean)
                    Else
                        .ComputadorExcluir = False
                    End If
                    If dr("ComputadorIncluir") IsNot DBNull.Value Then
                        .ComputadorIncluir = CType(dr("ComputadorIncluir"), Boolean)
                    Else
                        .ComputadorIncluir = False
                    End If
                    If dr("ConexaoAlterar") IsNot DBNull.Value Then
                        .ConexaoAlterar = CType(dr("ConexaoAlterar"), Boolean)
                    Else
                        .ConexaoAlterar = False
                    End If
                    If dr("ConexaoConsultar") IsNot DBNull.Value Then
                        .ConexaoConsultar = CType(dr("ConexaoConsultar"), Boolean)
                    Else
                        .ConexaoConsultar = False
                    End If
                    If dr("ConexaoExcluir") IsNot DBNull.Value Then
                        .ConexaoExcluir = CType(dr("ConexaoExcluir"), Boolean)
                    Else
                        .ConexaoExcluir = False
                    End If
                    If dr("ConexaoIncluir") IsNot DBNull.Value Then
                        .ConexaoIncluir = CType(dr("ConexaoIncluir"), Boolean)
                    Else
                        .ConexaoIncluir = False
                    End If
                    If dr("IcUsuarioAlterar") IsNot DBNull.Value Then
                        .IcUsuarioAlterar = CType(dr("IcUsuarioAlterar"), Boolean)
                    Else
                        .IcUsuarioAlterar = False
                    End If
                    If dr("IcUsuarioConsultar") IsNot DBNull.Value Then
                        .IcUsuarioConsultar = CType(dr("IcUsuarioConsultar"), Boolean)
                    Else
                        .IcUsuarioConsultar = False
                    End If
                    If dr("IcUsuarioExcluir") IsNot DBNull.Value Then
                        .IcUsuarioExcluir = CType(dr("IcUsuarioExcluir"), Boolean)
                    Else
                        .IcUsuarioExcluir = False
                    End If
                    If dr("IcUsuarioIncluir") IsNot DBNull.Value Then
                        .IcUsuarioIncluir = CType(dr("IcUsuarioIncluir"), Boolean)
                    Else
                        .IcUsuarioIncluir = False
                    End If
                    ' Same NULL rule for the key as in the public read: a NULL becomes 0.
                    If dr("IdGrupoUsuario") IsNot DBNull.Value Then
                        .IdGrupoUsuario = CType(dr("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = 0
                    End If
                    If dr("ModuloSistemaAlterar") IsNot DBNull.Value Then
                        .ModuloSistemaAlterar = CType(dr("ModuloSistemaAlterar"), Boolean)
                    Else
                        .ModuloSistemaAlterar = False
                    End If
                    If dr("ModuloSistemaConsultar") IsNot DBNull.Value Then
                        .ModuloSistemaConsultar = CType(dr("ModuloSistemaConsultar"), Boolean)
                    Else
                        .ModuloSistemaConsultar = False
                    End If
                    If dr("ModuloSistemaExcluir") IsNot DBNull.Value Then
                        .ModuloSistemaExcluir = CType(dr("ModuloSistemaExcluir"), Boolean)
                    Else
                        .ModuloSistemaExcluir = False
                    End If
                    If dr("ModuloSistemaIncluir") IsNot DBNull.Value Then
                        .ModuloSistemaIncluir = CType(dr("ModuloSistemaIncluir"), Boolean)
                    Else
                        .ModuloSistemaIncluir = False
                    End If
                    If dr("MonitoramentoAlterar") IsNot DBNull.Value Then
                        .MonitoramentoAlterar = CType(dr("MonitoramentoAlterar"), Boolean)
                    Else
                        .MonitoramentoAlterar = False
                    End If
                    If dr("MonitoramentoConsultar") IsNot DBNull.Value Then
                        .MonitoramentoConsultar = CType(dr("MonitoramentoConsultar"), Boolean)
                    Else
                        .MonitoramentoConsultar = False
                    End If
                    If dr("MonitoramentoExcluir") IsNot DBNull.Value Then
                        .MonitoramentoExcluir = CType(dr("MonitoramentoExcluir"), Boolean)
                    Else
                        .MonitoramentoExcluir = False
                    End If
                    If dr("MonitoramentoIncluir") IsNot DBNull.Value Then
                        .MonitoramentoIncluir = CType(dr("MonitoramentoIncluir"), Boolean)
                    Else
                        .MonitoramentoIncluir = False
                    End If
                    If dr("NmGrupoUsuario") IsNot DBNull.Value Then
                        .NmGrupoUsuario = CType(dr("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If
                    If dr("UsuarioClienteAlterar") IsNot DBNull.Value Then
                        .UsuarioClienteAlterar = CType(dr("UsuarioClienteAlterar"), Boolean)
                    Else
                        .UsuarioClienteAlterar = False
                    End If
                    If dr("UsuarioClienteConsultar") IsNot DBNull.Value Then
                        .UsuarioClienteConsultar = CType(dr("UsuarioClienteConsultar"), Boolean)
                    Else
                        .UsuarioClienteConsultar = False
                    End If
                    If dr("UsuarioClienteExcluir") IsNot DBNull.Value Then
                        .UsuarioClienteExcluir = CType(dr("UsuarioClienteExcluir"), Boolean)
                    Else
                        .UsuarioClienteExcluir = False
                    End If
                    If dr("UsuarioClienteIncluir") IsNot DBNull.Value Then
                        .UsuarioClienteIncluir = CType(dr("UsuarioClienteIncluir"), Boolean)
                    Else
                        .UsuarioClienteIncluir = False
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Each mapped object shares this BP's BDados, so it can later be saved or deleted
                ' through the connection the caller is managing.
                GrupoUsuarios.Add(GrupoUsuarioBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' An empty list when no row matched; never Nothing.
        Return GrupoUsuarios

    End Function

    ''' <summary>
    ''' Counterpart of Obter that does not touch the connection: same zero check, permission rule
    ''' and mapping, with opening and closing left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef IdGrupoUsuario As Integer) As GrupoUsuarioBO
        ' As in Obter, 0 is refused up front, before the permission lookup touches BDados.
        If IdGrupoUsuario = 0 Then Throw New Exception("Erro na consulta da GrupoUsuario, não foi informado o código para pesquisa")

        Dim GrupoUsuarioDAO As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim GrupoUsuarioBO As GrupoUsuarioBO = Nothing
        Try

            ' The permission check reads through BDados without opening it, so the caller must
            ' have it ready.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoUsuarioDAO._obter(BDados, IdGrupoUsuario)

            ' Only the first row is mapped. With no row, Nothing is returned, as in Obter.
            If dr.Read Then

                GrupoUsuarioBO = New GrupoUsuarioBO(BDados)
                With GrupoUsuarioBO

                    If dr("ClienteAlterar") IsNot DBNull.Value Then
                        .ClienteAlterar = CType(dr("ClienteAlterar"), Boolean)
                    Else
                        .ClienteAlterar = False
                    End If
                    If dr("ClienteConsultar") IsNot DBNull.Value Then
                        .ClienteConsultar = CType(dr("ClienteConsultar"), Boolean)
                    Else
                        .ClienteConsultar = False
                    End If
                    If dr("ClienteExcluir") IsNot DBNull.Value Then
                        .ClienteExcluir = CType(dr("ClienteExcluir"), Boolean)
                    Else
                        .ClienteExcluir = False
                    End If
                    If dr("ClienteIncluir") IsNot DBNull.Value Then
                        .ClienteIncluir = CType(dr("ClienteIncluir"), Boolean)
                    Else
                        .ClienteIncluir = False
                    End If
                    If dr("ComputadorAlterar") IsNot DBNull.Value Then
                        .ComputadorAlterar = CType(dr("ComputadorAlterar"), Boolean)
                    Else
                        .ComputadorAlterar = False
                    End If
                    If dr("ComputadorConsultar") IsNot DBNull.Value Then
                        .ComputadorConsultar = CType(dr("ComputadorConsultar"), Boolean)
                    Else
                        .ComputadorConsultar = False
                    End If
                    If dr("ComputadorExcluir") IsNot DBNull.Value Then
                        .ComputadorExcluir = CType(dr("ComputadorExcluir"), Boolean)
                    Else
                        .ComputadorExcluir = False
                    End If
                    If dr("ComputadorIncluir") IsNot DBNull.Value Then
                        .ComputadorIncluir = CType(dr("ComputadorIncluir"), Boolean)
                    Else
                        .ComputadorIncluir = False
                    End If
                    If dr("ConexaoAlterar") IsNot DBNull.Value Then
                        .ConexaoAlterar = CType(dr("ConexaoAlterar"), Boolean)
                    Else
                        .ConexaoAlterar = False
                    End If
                    If dr("ConexaoConsultar") IsNot DBNull.Value Then
                        .ConexaoConsultar = CType(dr("ConexaoConsultar"), Boolean)
                    Else
                        .ConexaoConsultar = False
                    End If
                    If dr("ConexaoExcluir") IsNot DBNull.Value Then
                        .ConexaoExcluir = CType(dr("ConexaoExcluir"), Boolean)
                    Else
                        .ConexaoExcluir = False
                    End If
                    If dr("ConexaoIncluir") IsNot DBNull.Value Then
                        .ConexaoIncluir = CType(dr("ConexaoIncluir"), Boolean)
                    Else
                        .ConexaoIncluir = False
                    End If
                    If dr("IcUsuarioAlterar") IsNot DBNull.Value Then
                        .IcUsuarioAlterar = CType(dr("IcUsuarioAlterar"), Boolean)
                    Else
                        .IcUsuarioAlterar = False
                    End If
                    If dr("IcUsuarioConsultar") IsNot DBNull.Value Then
                        .IcUsuarioConsultar = CType(dr("IcUsuarioConsultar"), Boolean)
                    Else
                        .IcUsuarioConsultar = False
                    End If
                    If dr("IcUsuarioExcluir") IsNot DBNull.Value Then
                        .IcUsuarioExcluir = CType(dr("IcUsuarioExcluir"), Boolean)
                    Else
                        .IcUsuarioExcluir = False
                    End If
                    If dr("IcUsuarioIncluir") IsNot DBNull.Value Then
                        .IcUsuarioIncluir = CType(dr("IcUsuarioIncluir"), Boolean)
                    Else
                        .IcUsuarioIncluir = False
                    End If
                    ' The key is taken from the row; a NULL yields 0 regardless of the id
                    ' requested.
                    If dr("IdGrupoUsuario") IsNot DBNull.Value Then
                        .IdGrupoUsuario = CType(dr("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = 0
                    End If
                    If dr("ModuloSistemaAlterar") IsNot DBNull.Value Then
                        .ModuloSistemaAlterar = CType(dr("ModuloSistemaAlterar"), Boolean)
                    Else
                        .ModuloSistemaAlterar = False
                    End If
                    If dr("ModuloSistemaConsultar") IsNot DBNull.Value Then
                        .ModuloSistemaConsultar = CType(dr("ModuloSistemaConsultar"), Boolean)
                    Else
                        .ModuloSistemaConsultar = False
                    End If
                    If dr("ModuloSistemaExcluir") IsNot DBNull.Value Then
                        .ModuloSistemaExcluir = CType(dr("ModuloSistemaExcluir"), Boolean)
                    Else
                        .ModuloSistemaExcluir = False
                    End If
                    If dr("ModuloSistemaIncluir") IsNot DBNull.Value Then
                        .ModuloSistemaIncluir = CType(dr("ModuloSistemaIncluir"), Boolean)
                    Else
                        .ModuloSistemaIncluir = False
                    End If
                    If dr("MonitoramentoAlterar") IsNot DBNull.Value Then
                        .MonitoramentoAlterar = CType(dr("MonitoramentoAlterar"), Boolean)
                    Else
                        .MonitoramentoAlterar = False
                    End If
                    If dr("MonitoramentoConsultar") IsNot DBNull.Value Then
                        .MonitoramentoConsultar = CType(dr("MonitoramentoConsultar"), Boolean)
                    Else
                        .MonitoramentoConsultar = False
                    End If
                    If dr("MonitoramentoExcluir") IsNot DBNull.Value Then
                        .MonitoramentoExcluir = CType(dr("MonitoramentoExcluir"), Boolean)
                    Else
                        .MonitoramentoExcluir = False
                    End If
                    If dr("MonitoramentoIncluir") IsNot DBNull.Value Then
                        .MonitoramentoIncluir = CType(dr("MonitoramentoIncluir"), Boolean)
                    Else
                        .MonitoramentoIncluir = False
                    End If
                    If dr("NmGrupoUsuario") IsNot DBNull.Value Then
                        .NmGrupoUsuario = CType(dr("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If
                    If dr("UsuarioClienteAlterar") IsNot DBNull.Value Then
                        .UsuarioClienteAlterar = CType(dr("UsuarioClienteAlterar"), Boolean)
                    Else
                        .UsuarioClienteAlterar = False
                    End If
                    If dr("UsuarioClienteConsultar") IsNot DBNull.Value Then
                        .UsuarioClienteConsultar = CType(dr("UsuarioClienteConsultar"), Boolean)
                    Else
                        .UsuarioClienteConsultar = False
                    End If
                    If dr("UsuarioClienteExcluir") IsNot DBNull.Value Then
                        .UsuarioClienteExcluir = CType(dr("UsuarioClienteExcluir"), Boolean)
                    Else
                        .UsuarioClienteExcluir = False
                    End If
                    If dr("UsuarioClienteIncluir") IsNot DBNull.Value Then
                        .UsuarioClienteIncluir = CType(dr("UsuarioClienteIncluir"), Boolean)
                    Else
                        .UsuarioClienteIncluir = False
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader but never calls FecharConexao, so the connection stays open for
            ' the caller's next steps.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' Returns the mapped object or Nothing when no row was found.
        Return GrupoUsuarioBO

    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Salva em DAO de Objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuarioBO">Objeto de Negocio a ser Salvo</param>
    Public Sub Salvar(ByRef GrupoUsuarioBO As List(Of GrupoUsuarioBO))

        Try

            ' Opened here only for the permission lookup, and closed again before the transaction
            ' starts.
            BDados.AbrirConexao()

            ' Saving is gated by IcUsuarioAlterar alone; the Incluir flag is not consulted here.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here and reopening inside the scope means the connection used for the saves
            ' is opened while the new ambient transaction is active, not before it began.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one the caller has, so
            ' these saves commit or roll back on their own. If any _salvar throws, Complete is
            ' skipped and disposing the scope at End Using rolls back the whole batch.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ModuloSistemaBO As GrupoUsuarioBO In GrupoUsuarioBO
                    ' Only objects marked FoiAtualizado are written. For a list of three where
                    ' only the second was changed, exactly one _salvar runs. An empty list, or one
                    ' with no changed object, completes a transaction with no writes.
                    If ModuloSistemaBO.FoiAtualizado Then
                        ' Each object is rebound to this BP's BDados before saving, so it writes
                        ' through the connection opened inside the scope rather than the
                        ' BancoDeDados it was created with.
                        ModuloSistemaBO.DefinirBDados(BDados)
                        ModuloSistemaBO._salvar()
                    End If
                Next

                ' Marks the batch for commit only after every selected object has saved; the
                ' commit takes effect when the Using block disposes the scope.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, on both success and failure, so the
            ' connection never outlives the call.
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Salva em DAO de Objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuarioBO">Objeto de Negocio a ser Salvo</param>
    Public Sub Salvar(ByRef GrupoUsuarioBO As GrupoUsuarioBO)

        Try

            BDados.AbrirConexao()

            ' Same IcUsuarioAlterar gate as the list overload.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so that it can be reopened inside the transaction scope below.
            BDados.FecharConexao()

            ' Unlike the list overload there is no FoiAtualizado test: the object is saved every
            ' time this is called, still inside its own RequiresNew transaction, which rolls back
            ' if _salvar throws.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinding ensures the save goes through the connection opened inside the scope.
                GrupoUsuarioBO.DefinirBDados(BDados)
                GrupoUsuarioBO._salvar()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region " Novo "

    ''' <summary>
    ''' Instancia e retorna um novo objeto GrupoUsuario
    ''' </summary>
    ''' <returns>Objeto GrupoUsuario()</returns>
    Public Function Novo() As GrupoUsuarioBO

        Try
            ' Opened only so that _acessoPermitido can read the user and the group.
            BDados.AbrirConexao()
            ' Creating a blank object requires IcUsuarioAlterar, not IcUsuarioIncluir.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new object keeps a reference to BDados, which the Finally block closes right
            ' after this Return is evaluated. The object therefore leaves with the connection
            ' closed; Salvar and Incluir both rebind it with DefinirBDados before writing.
            Return New GrupoUsuarioBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inclui em DAO objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuario">Objeto de Negocio a ser incluso</param>
    Public Function Incluir(ByRef GrupoUsuario As GrupoUsuarioBO) As Integer


        Try
            BDados.AbrirConexao()
            ' Inclusion is the only write in this class gated by IcUsuarioIncluir.
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' No TransactionScope is created here, unlike Salvar and Excluir; _incluir runs
            ' directly on the connection opened above.
            GrupoUsuario.DefinirBDados(BDados)
            ' Returns whatever Integer _incluir yields. The Finally block closes the connection
            ' after that value is computed and before it reaches the caller.
            Return GrupoUsuario._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Altera em DAO objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuario">Objeto de Negocio a ser Alterado</param>
    Public Sub Alterar(ByRef GrupoUsuario As GrupoUsuarioBO)

        Try
            BDados.AbrirConexao()
            ' Updating is gated by IcUsuarioAlterar, the same flag Salvar and Novo use.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' As in Incluir, the write runs without its own TransactionScope, on the connection
            ' opened above, so a failure part-way through _alterar is not rolled back by this
            ' method.
            GrupoUsuario.DefinirBDados(BDados)
            GrupoUsuario._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether _alterar succeeded or threw.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Exclui em DAO objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuarioBO">Objeto de Negocio a ser excluso</param>
    Public Sub Excluir(ByRef GrupoUsuarioBO As List(Of GrupoUsuarioBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            ' Deletion is gated by IcUsuarioExcluir.
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Same close-and-reopen pattern as Salvar, so the deletes run on a connection opened
            ' inside the new transaction.
            BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every object in the list is deleted, with no FoiAtualizado filter. A failure on
                ' any one skips Complete, and disposing the scope rolls back the deletes already
                ' made in this batch.
                For Each GrupoUsuario As GrupoUsuarioBO In GrupoUsuarioBO
                    GrupoUsuario.DefinirBDados(BDados)
                    GrupoUsuario._excluir()
                Next

                ' Commit is requested only after all deletes have succeeded.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui em DAO objeto GrupoUsuario
    ''' </summary>
    ''' <param name="GrupoUsuarioBO">Objeto de Negocio a ser excluso</param>
    Public Sub Excluir(ByRef GrupoUsuarioBO As GrupoUsuarioBO, Optional ByVal IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                ' The single-object delete needs the same IcUsuarioExcluir flag as the batch.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' The delete of a single object still gets its own RequiresNew transaction, opened
            ' after the connection was closed above, matching the list overload.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebound first so _excluir writes through the connection opened inside the scope.
                GrupoUsuarioBO.DefinirBDados(BDados)
                GrupoUsuarioBO._excluir()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub
#End Region

#Region " _acessoPermitido "


    ''' <summary>
    ''' Decides whether the current user may perform dsMetodo. It loads the user through Contexto
    ''' from usuarioVO, then that user's group by IdGrupoUsuario, and returns the group's flag for
    ''' the operation. It reads through BDados, so the public callers open the connection before
    ''' calling it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False; each recognised case overwrites it and any other value throws, so the
        ' initial value is never what is returned.
        Dim acessoLiberado As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, Me._usuarioVO)
        ' The group is looked up by the IdGrupoUsuario stored on the user, and that group's flags
        ' decide the answer.
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, UsuarioBO.IdGrupoUsuario)

        ' The callers in this class pass only "Consultar", "Incluir", "Alterar" and "Excluir", and
        ' each maps to the IcUsuario flag of the same name on the caller's group.
        Select Case dsMetodo
            Case "Consultar"
                acessoLiberado = GrupoUsuarioBO.IcUsuarioConsultar

            Case "Incluir"
                acessoLiberado = GrupoUsuarioBO.IcUsuarioIncluir

            Case "Alterar"
                acessoLiberado = GrupoUsuarioBO.IcUsuarioAlterar

            Case "Excluir"
                acessoLiberado = GrupoUsuarioBO.IcUsuarioExcluir

            ' Imprimir is granted without looking at the group's flags.
            Case "Imprimir"
                acessoLiberado = True

            Case Else

                ' Any other name throws instead of returning False. For dsMetodo "Listar" the
                ' message reads "O usuário não tem permissão para modulo  : Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' The value of the one group flag chosen above, or True for Imprimir.
        Return acessoLiberado

    End Function

#End Region

End Class
