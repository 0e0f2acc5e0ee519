' Holds one user-group record (an integer id, a name and 28 Boolean flags in seven groups of four)
' and moves it between memory and the database through an IGrupoUsuarioDAL built by
' FabricaDeDados, passing the shared BancoDeDados handle to every call. _consultar loads the
' record for the current IdGrupoUsuario and clears the change flag that the property setters
' raise. _salvar chooses between _incluir and _alterar from NoEdicaoObjeto, or, when the mode is
' neither, from whether the id already exists. Both paths run _validar first. In edit mode it also
' compares the stored checksum. _alterar writes only when a freshly loaded copy differs from this
' object. _obter builds a separate object from a row without touching this one.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class GrupoUsuarioBO

#Region " Construtores "

    ''' <summary>
    ''' Friend, so only code in the same assembly creates instances. The handle kept here is reused
    ''' by every DAL call below and handed on to clones made by _clonarObjeto and to objects built
    ''' by _obter.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Atributos "

    ''' <summary>
    ''' Declared alongside the other state, but none of the shown methods read or assign it.
    ''' </summary>
    Dim _conexao As DbConnection
    Dim _clienteAlterar As Boolean
    Dim _clienteConsultar As Boolean
    Dim _clienteExcluir As Boolean
    Dim _clienteIncluir As Boolean
    Dim _computadorAlterar As Boolean
    Dim _computadorConsultar As Boolean
    Dim _computadorExcluir As Boolean
    Dim _computadorIncluir As Boolean
    Dim _conexaoAlterar As Boolean
    Dim _conexaoConsultar As Boolean
    Dim _conexaoExcluir As Boolean
    Dim _conexaoIncluir As Boolean
    Dim _icUsuarioAlterar As Boolean
    Dim _icUsuarioConsultar As Boolean
    Dim _icUsuarioExcluir As Boolean
    Dim _icUsuarioIncluir As Boolean
    ''' <summary>
    ''' Zero doubles as "not set": _consultar, _obter and _validar all reject an id equal to
    ''' Nothing, which for an Integer is 0.
    ''' </summary>
    Dim _idGrupoUsuario As Integer
    Dim _moduloSistemaAlterar As Boolean
    Dim _moduloSistemaConsultar As Boolean
    Dim _moduloSistemaExcluir As Boolean
    Dim _moduloSistemaIncluir As Boolean
    Dim _monitoramentoAlterar As Boolean
    Dim _monitoramentoConsultar As Boolean
    Dim _monitoramentoExcluir As Boolean
    Dim _monitoramentoIncluir As Boolean
    Dim _nmGrupoUsuario As String
    Dim _usuarioClienteAlterar As Boolean
    Dim _usuarioClienteConsultar As Boolean
    Dim _usuarioClienteExcluir As Boolean
    Dim _usuarioClienteIncluir As Boolean
    ''' <summary>
    ''' Filled from the No_CheckSum column by _consultar and compared against the database value by
    ''' _validar in edit mode. It is deliberately left out of clone copying and equality checks.
    ''' </summary>
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Drives the branch in _salvar and decides whether _validar performs the checksum comparison.
    ''' </summary>
    Dim _noEdicaoObjeto As TipoEdicao
    Dim _icSincronizando As Boolean
    ''' <summary>
    ''' Shared with every DAL call and with every object this one creates.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts out unchanged. Only the
    ''' data property setters set it to True, and only _consultar sets it back to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Each data property below follows the same pattern: the setter writes the field and raises
    ''' _icFoiAtualizado only when the new value differs, so assigning the current value again
    ''' leaves the change flag untouched. Example: ClienteAlterar is False and is set to False
    ''' again, so FoiAtualizado stays False; setting it to True makes FoiAtualizado return True.
    ''' </summary>
    Public Property ClienteAlterar() As Boolean
        Get
            Return _clienteAlterar
        End Get
        Set(Valor As Boolean)
            If Not _clienteAlterar = Valor Then
                _clienteAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ClienteConsultar() As Boolean
        Get
            Return _clienteConsultar
        End Get
        Set(Valor As Boolean)
            If Not _clienteConsultar = Valor Then
                _clienteConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ClienteExcluir() As Boolean
        Get
            Return _clienteExcluir
        End Get
        Set(Valor As Boolean)
            If Not _clienteExcluir = Valor Then
                _clienteExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ClienteIncluir() As Boolean
        Get
            Return _clienteIncluir
        End Get
        Set(Valor As Boolean)
            If Not _clienteIncluir = Valor Then
                _clienteIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ComputadorAlterar() As Boolean
        Get
            Return _computadorAlterar
        End Get
        Set(Valor As Boolean)
            If Not _computadorAlterar = Valor Then
                _computadorAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ComputadorConsultar() As Boolean
        Get
            Return _computadorConsultar
        End Get
        Set(Valor As Boolean)
            If Not _computadorConsultar = Valor Then
                _computadorConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ComputadorExcluir() As Boolean
        Get
            Return _computadorExcluir
        End Get
        Set(Valor As Boolean)
            If Not _computadorExcluir = Valor Then
                _computadorExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ComputadorIncluir() As Boolean
        Get
            Return _computadorIncluir
        End Get
        Set(Valor As Boolean)
            If Not _computadorIncluir = Valor Then
                _computadorIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ConexaoAlterar() As Boolean
        Get
            Return _conexaoAlterar
        End Get
        Set(Valor As Boolean)
            If Not _conexaoAlterar = Valor Then
                _conexaoAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ConexaoConsultar() As Boolean
        Get
            Return _conexaoConsultar
        End Get
        Set(Valor As Boolean)
            If Not _conexaoConsultar = Valor Then
                _conexaoConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ConexaoExcluir() As Boolean
        Get
            Return _conexaoExcluir
        End Get
        Set(Valor As Boolean)
            If Not _conexaoExcluir = Valor Then
                _conexaoExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ConexaoIncluir() As Boolean
        Get
            Return _conexaoIncluir
        End Get
        Set(Valor As Boolean)
            If Not _conexaoIncluir = Valor Then
                _conexaoIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUsuarioAlterar() As Boolean
        Get
            Return _icUsuarioAlterar
        End Get
        Set(Valor As Boolean)
            If Not _icUsuarioAlterar = Valor Then
                _icUsuarioAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUsuarioConsultar() As Boolean
        Get
            Return _icUsuarioConsultar
        End Get
        Set(Valor As Boolean)
            If Not _icUsuarioConsultar = Valor Then
                _icUsuarioConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUsuarioExcluir() As Boolean
        Get
            Return _icUsuarioExcluir
        End Get
        Set(Valor As Boolean)
            If Not _icUsuarioExcluir = Valor Then
                _icUsuarioExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUsuarioIncluir() As Boolean
        Get
            Return _icUsuarioIncluir
        End Get
        Set(Valor As Boolean)
            If Not _icUsuarioIncluir = Valor Then
                _icUsuarioIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the id counts as a change like any other field, and _consultar, _excluir and
    ''' _validar all key on this value.
    ''' </summary>
    Public Property IdGrupoUsuario() As Integer
        Get
            Return _idGrupoUsuario
        End Get
        Set(Valor As Integer)
            If Not _idGrupoUsuario = Valor Then
                _idGrupoUsuario = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ModuloSistemaAlterar() As Boolean
        Get
            Return _moduloSistemaAlterar
        End Get
        Set(Valor As Boolean)
            If Not _moduloSistemaAlterar = Valor Then
                _moduloSistemaAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ModuloSistemaConsultar() As Boolean
        Get
            Return _moduloSistemaConsultar
        End Get
        Set(Valor As Boolean)
            If Not _moduloSistemaConsultar = Valor Then
                _moduloSistemaConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ModuloSistemaExcluir() As Boolean
        Get
            Return _moduloSistemaExcluir
        End Get
        Set(Valor As Boolean)
            If Not _moduloSistemaExcluir = Valor Then
                _moduloSistemaExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ModuloSistemaIncluir() As Boolean
        Get
            Return _moduloSistemaIncluir
        End Get
        Set(Valor As Boolean)
            If Not _moduloSistemaIncluir = Valor Then
                _moduloSistemaIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MonitoramentoAlterar() As Boolean
        Get
            Return _monitoramentoAlterar
        End Get
        Set(Valor As Boolean)
            If Not _monitoramentoAlterar = Valor Then
                _monitoramentoAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MonitoramentoConsultar() As Boolean
        Get
            Return _monitoramentoConsultar
        End Get
        Set(Valor As Boolean)
            If Not _monitoramentoConsultar = Valor Then
                _monitoramentoConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MonitoramentoExcluir() As Boolean
        Get
            Return _monitoramentoExcluir
        End Get
        Set(Valor As Boolean)
            If Not _monitoramentoExcluir = Valor Then
                _monitoramentoExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MonitoramentoIncluir() As Boolean
        Get
            Return _monitoramentoIncluir
        End Get
        Set(Valor As Boolean)
            If Not _monitoramentoIncluir = Valor Then
                _monitoramentoIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string equality treats Nothing and String.Empty as equal, so replacing a Nothing name
    ''' with "" (or the reverse) is not seen as a change and does not raise the flag.
    ''' </summary>
    Public Property NmGrupoUsuario() As String
        Get
            Return _nmGrupoUsuario
        End Get
        Set(Valor As String)
            If Not _nmGrupoUsuario = Valor Then
                _nmGrupoUsuario = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property UsuarioClienteAlterar() As Boolean
        Get
            Return _usuarioClienteAlterar
        End Get
        Set(Valor As Boolean)
            If Not _usuarioClienteAlterar = Valor Then
                _usuarioClienteAlterar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property UsuarioClienteConsultar() As Boolean
        Get
            Return _usuarioClienteConsultar
        End Get
        Set(Valor As Boolean)
            If Not _usuarioClienteConsultar = Valor Then
                _usuarioClienteConsultar = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property UsuarioClienteExcluir() As Boolean
        Get
            Return _usuarioClienteExcluir
        End Get
        Set(Valor As Boolean)
            If Not _usuarioClienteExcluir = Valor Then
                _usuarioClienteExcluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property UsuarioClienteIncluir() As Boolean
        Get
            Return _usuarioClienteIncluir
        End Get
        Set(Valor As Boolean)
            If Not _usuarioClienteIncluir = Valor Then
                _usuarioClienteIncluir = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter and the ones after it never raise _icFoiAtualizado,
    ''' so loading or adjusting the checksum, edit mode, sync state or database handle does not
    ''' count as a change to the record.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Valor As Integer)
            _noCheckSum = Valor
        End Set
    End Property

    ''' <summary>
    ''' Set by the caller before _salvar. TipoEdicao.Incluindo forces an insert, TipoEdicao.Editando
    ''' forces an update with the checksum check, and any other value lets _salvar ask the database.
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Valor As TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    ''' <summary>
    ''' Replacing the handle affects later DAL calls and any clone made afterwards. Objects already
    ''' created by _clonarObjeto or _obter keep the handle they were given.
    ''' </summary>
    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(Valor As BancoDeDados)
            _BDados = Valor
        End Set
    End Property

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Resets every data field to its type default: False for the flags, 0 for the id and checksum,
    ''' String.Empty for the name. The fields are written directly rather than through the
    ''' properties, so _icFoiAtualizado is not raised. NoEdicaoObjeto, IcSincronizando, BDados and
    ''' the change flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _clienteAlterar = Nothing
        _clienteConsultar = Nothing
        _clienteExcluir = Nothing
        _clienteIncluir = Nothing
        _computadorAlterar = Nothing
        _computadorConsultar = Nothing
        _computadorExcluir = Nothing
        _computadorIncluir = Nothing
        _conexaoAlterar = Nothing
        _conexaoConsultar = Nothing
        _conexaoExcluir = Nothing
        _conexaoIncluir = Nothing
        _icUsuarioAlterar = Nothing
        _icUsuarioConsultar = Nothing
        _icUsuarioExcluir = Nothing
        _icUsuarioIncluir = Nothing
        _idGrupoUsuario = Nothing
        _moduloSistemaAlterar = Nothing
        _moduloSistemaConsultar = Nothing
        _moduloSistemaExcluir = Nothing
        _moduloSistemaIncluir = Nothing
        _monitoramentoAlterar = Nothing
        _monitoramentoConsultar = Nothing
        _monitoramentoExcluir = Nothing
        _monitoramentoIncluir = Nothing
        _nmGrupoUsuario = String.Empty
        _usuarioClienteAlterar = Nothing
        _usuarioClienteConsultar = Nothing
        _usuarioClienteExcluir = Nothing
        _usuarioClienteIncluir = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Reports True once any data property setter has changed a value since construction or since
    ''' the last _consultar. Limpar and the checksum, mode and handle setters have no effect on it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Same effect as the BDados property setter, exposed as a method.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Métodos Internos "

    ''' <summary>
    ''' Reloads this object from the database by its current IdGrupoUsuario, overwriting every data
    ''' field and the checksum, then clears the change flag. _registroFoiAlterado calls it on a
    ''' clone so that the caller's pending values are not lost.
    ''' </summary>
    Friend Sub _consultar()

        ' Comparing an Integer with Nothing compares it with 0. For example, a freshly constructed
        ' or cleared object has id 0 and fails here before any database access.
        If IdGrupoUsuario = Nothing Then
            Throw New Exception("Erro na consulta da GrupoUsuario, não foi informado o código para pesquisa")
        End If

        Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        Dim CursorDados As DbDataReader = Nothing

        Try

            ' The reader returned by the DAL is owned by this method and closed in Finally below,
            ' whatever happens while reading.
            CursorDados = GrupoUsuarioDAL._consultar(BDados, IdGrupoUsuario, "")

            ' Only the first row is used. If none comes back, every field keeps its previous
            ' value, but the change flag is still cleared below.
            If CursorDados.Read() Then
                ' Each column follows the same rule: a database NULL becomes the type default
                ' (False, 0) instead of failing on conversion. A non-null value is converted
                ' implicitly from the reader's Object value when it is assigned.
                If Not CursorDados("ClienteAlterar") Is DBNull.Value Then
                    ClienteAlterar = CursorDados("ClienteAlterar")
                Else
                    ClienteAlterar = Nothing
                End If
                If Not CursorDados("ClienteConsultar") Is DBNull.Value Then
                    ClienteConsultar = CursorDados("ClienteConsultar")
                Else
                    ClienteConsultar = Nothing
                End If
                If Not CursorDados("ClienteExcluir") Is DBNull.Value Then
                    ClienteExcluir = CursorDados("ClienteExcluir")
                Else
                    ClienteExcluir = Nothing
                End If
                If Not CursorDados("ClienteIncluir") Is DBNull.Value Then
                    ClienteIncluir = CursorDados("ClienteIncluir")
                Else
                    ClienteIncluir = Nothing
                End If
                If Not CursorDados("ComputadorAlterar") Is DBNull.Value Then
                    ComputadorAlterar = CursorDados("ComputadorAlterar")
                Else
                    ComputadorAlterar = Nothing
                End If
                If Not CursorDados("ComputadorConsultar") Is DBNull.Value Then
                    ComputadorConsultar = CursorDados("ComputadorConsultar")
                Else
                    ComputadorConsultar = Nothing
                End If
                If Not CursorDados("ComputadorExcluir") Is DBNull.Value Then
                    ComputadorExcluir = CursorDados("ComputadorExcluir")
                Else
                    ComputadorExcluir = Nothing
                End If
                If Not CursorDados("ComputadorIncluir") Is DBNull.Value Then
                    ComputadorIncluir = CursorDados("ComputadorIncluir")
                Else
                    ComputadorIncluir = Nothing
                End If
                If Not CursorDados("ConexaoAlterar") Is DBNull.Value Then
                    ConexaoAlterar = CursorDados("ConexaoAlterar")
                Else
                    ConexaoAlterar = Nothing
                End If
                If Not CursorDados("ConexaoConsultar") Is DBNull.Value Then
                    ConexaoConsultar = CursorDados("ConexaoConsultar")
                Else
                    ConexaoConsultar = Nothing
                End If
                If Not CursorDados("ConexaoExcluir") Is DBNull.Value Then
                    ConexaoExcluir = CursorDados("ConexaoExcluir")
                Else
                    ConexaoExcluir = Nothing
                End If
                If Not CursorDados("ConexaoIncluir") Is DBNull.Value Then
                    ConexaoIncluir = CursorDados("ConexaoIncluir")
                Else
                    ConexaoIncluir = Nothing
                End If
                If Not CursorDados("IcUsuarioAlterar") Is DBNull.Value Then
                    IcUsuarioAlterar = CursorDados("IcUsuarioAlterar")
                Else
                    IcUsuarioAlterar = Nothing
                End If
                If Not CursorDados("IcUsuarioConsultar") Is DBNull.Value Then
                    IcUsuarioConsultar = CursorDados("IcUsuarioConsultar")
                Else
                    IcUsuarioConsultar = Nothing
                End If
                If Not CursorDados("IcUsuarioExcluir") Is DBNull.Value Then
                    IcUsuarioExcluir = CursorDados("IcUsuarioExcluir")
                Else
                    IcUsuarioExcluir = Nothing
                End If
                If Not CursorDados("IcUsuarioIncluir") Is DBNull.Value Then
                    IcUsuarioIncluir = CursorDados("IcUsuarioIncluir")
                Else
                    IcUsuarioIncluir = Nothing
                End If
                If Not CursorDados("IdGrupoUsuario") Is DBNull.Value Then
                    ' Overwrites the id that was used for the lookup with the value from the row
                    ' itself.
                    IdGrupoUsuario = CursorDados("IdGrupoUsuario")
                Else
                    IdGrupoUsuario = Nothing
                End If
                If Not CursorDados("ModuloSistemaAlterar") Is DBNull.Value Then
                    ModuloSistemaAlterar = CursorDados("ModuloSistemaAlterar")
                Else
                    ModuloSistemaAlterar = Nothing
                End If
                If Not CursorDados("ModuloSistemaConsultar") Is DBNull.Value Then
                    ModuloSistemaConsultar = CursorDados("ModuloSistemaConsultar")
                Else
                    ModuloSistemaConsultar = Nothing
                End If
                If Not CursorDados("ModuloSistemaExcluir") Is DBNull.Value Then
                    ModuloSistemaExcluir = CursorDados("ModuloSistemaExcluir")
                Else
                    ModuloSistemaExcluir = Nothing
                End If
                If Not CursorDados("ModuloSistemaIncluir") Is DBNull.Value Then
                    ModuloSistemaIncluir = CursorDados("ModuloSistemaIncluir")
                Else
                    ModuloSistemaIncluir = Nothing
                End If
                If Not CursorDados("MonitoramentoAlterar") Is DBNull.Value Then
                    MonitoramentoAlterar = CursorDados("MonitoramentoAlterar")
                Else
                    MonitoramentoAlterar = Nothing
                End If
                If Not CursorDados("MonitoramentoConsultar") Is DBNull.Value Then
                    MonitoramentoConsultar = CursorDados("MonitoramentoConsultar")
                Else
                    MonitoramentoConsultar = Nothing
                End If
                If Not CursorDados("MonitoramentoExcluir") Is DBNull.Value Then
                    MonitoramentoExcluir = CursorDados("MonitoramentoExcluir")
                Else
                    MonitoramentoExcluir = Nothing
                End If
                If Not CursorDados("MonitoramentoIncluir") Is DBNull.Value Then
                    MonitoramentoIncluir = CursorDados("MonitoramentoIncluir")
                Else
                    MonitoramentoIncluir = Nothing
                End If
                If Not CursorDados("NmGrupoUsuario") Is DBNull.Value Then
                    NmGrupoUsuario = CursorDados("NmGrupoUsuario")
                Else
                    ' A NULL name becomes String.Empty, the same value Limpar uses, so _validar
                    ' reports the name as missing.
                    NmGrupoUsuario = String.Empty
                End If
                If Not CursorDados("UsuarioClienteAlterar") Is DBNull.Value Then
                    UsuarioClienteAlterar = CursorDados("UsuarioClienteAlterar")
                Else
                    UsuarioClienteAlterar = Nothing
                End If
                If Not CursorDados("UsuarioClienteConsultar") Is DBNull.Value Then
                    UsuarioClienteConsultar = CursorDados("UsuarioClienteConsultar")
                Else
                    UsuarioClienteConsultar = Nothing
                End If
                If Not CursorDados("UsuarioClienteExcluir") Is DBNull.Value Then
                    UsuarioClienteExcluir = CursorDados("UsuarioClienteExcluir")
                Else
                    UsuarioClienteExcluir = Nothing
                End If
                If Not CursorDados("UsuarioClienteIncluir") Is DBNull.Value Then
                    UsuarioClienteIncluir = CursorDados("UsuarioClienteIncluir")
                Else
                    UsuarioClienteIncluir = Nothing
                End If
                ' The checksum is the only non-data column read here. _validar relies on it to
                ' detect that the row changed after this load.
                If Not CursorDados("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CursorDados("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' The setters above raise the change flag whenever a loaded value differs from the
            ' previous one. Clearing it here makes a freshly loaded object report no pending
            ' changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader stays Nothing if the DAL call itself throws, so it is checked before
            ' Close.
            If Not CursorDados Is Nothing Then
                CursorDados.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Persists this object. An explicit edit mode wins. Otherwise the existence of IdGrupoUsuario
    ''' in the database decides, so a caller that leaves the mode unset gets an upsert keyed on the
    ''' id.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Editando Then
                _alterar()
            Else

                'Se o Id não estiver definido valida o que deve ser feito
                Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()

                ' Example: with the mode neither Incluindo nor Editando and id 7 already stored,
                ' the object goes through _alterar. If id 7 is absent, it goes through _incluir.
                If GrupoUsuarioDAL._existe(BDados, IdGrupoUsuario) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validates before writing, so an insert with id 0 or an empty name stops with
    ''' ErroValidacaoException before the DAL is reached. The whole object is passed to the DAL,
    ''' which reads the values it needs from it.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()

            ' When reached from _salvar with TipoEdicao.Incluindo, the checksum step in _validar
            ' is skipped, since that step runs only in edit mode.
            _validar()

            GrupoUsuarioDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validation runs before the database comparison, so a stale checksum or a missing id or name
    ''' raises an error even when nothing would have been written.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()

            Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()

            ' Costs one extra read per save but avoids an update when the stored row already holds
            ' the same values.
            If _registroFoiAlterado() Then
                GrupoUsuarioDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by IdGrupoUsuario alone. No validation, checksum comparison or id check is done
    ''' here, so whatever id the object currently holds, including 0, goes to the DAL.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()

            GrupoUsuarioDAL._excluir(BDados, IdGrupoUsuario)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a clone with the same id, reloads the clone from the database and compares it with
    ''' this object. Any differing data field means an update is needed. If the row is not found,
    ''' the clone keeps the copied values, the comparison finds them equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' A clone is used so that _consultar overwrites the copy and not the unsaved values held
        ' by this object.
        Dim GrupoUsuarioBD As GrupoUsuarioBO = _clonarObjeto()
        GrupoUsuarioBD._consultar()

        Return Not _objetoEIgual(GrupoUsuarioBD)

    End Function

    ''' <summary>
    ''' Copies every data property into a new object that shares the same BancoDeDados. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied and stay at their defaults on the clone.
    ''' Because the values go through the setters, the clone's change flag is raised whenever a
    ''' copied value differs from the default.
    ''' </summary>
    Friend Function _clonarObjeto() As GrupoUsuarioBO

        Dim GrupoUsuario As New GrupoUsuarioBO(BDados)

        With GrupoUsuario
            .ClienteAlterar = ClienteAlterar
            .ClienteConsultar = ClienteConsultar
            .ClienteExcluir = ClienteExcluir
            .ClienteIncluir = ClienteIncluir
            .ComputadorAlterar = ComputadorAlterar
            .ComputadorConsultar = ComputadorConsultar
            .ComputadorExcluir = ComputadorExcluir
            .ComputadorIncluir = ComputadorIncluir
            .ConexaoAlterar = ConexaoAlterar
            .ConexaoConsultar = ConexaoConsultar
            .ConexaoExcluir = ConexaoExcluir
            .ConexaoIncluir = ConexaoIncluir
            .IcUsuarioAlterar = IcUsuarioAlterar
            .IcUsuarioConsultar = IcUsuarioConsultar
            .IcUsuarioExcluir = IcUsuarioExcluir
            .IcUsuarioIncluir = IcUsuarioIncluir
            .IdGrupoUsuario = IdGrupoUsuario
            .ModuloSistemaAlterar = ModuloSistemaAlterar
            .ModuloSistemaConsultar = ModuloSistemaConsultar
            .ModuloSistemaExcluir = ModuloSistemaExcluir
            .ModuloSistemaIncluir = ModuloSistemaIncluir
            .MonitoramentoAlterar = MonitoramentoAlterar
            .MonitoramentoConsultar = MonitoramentoConsultar
            .MonitoramentoExcluir = MonitoramentoExcluir
            .MonitoramentoIncluir = MonitoramentoIncluir
            .NmGrupoUsuario = NmGrupoUsuario
            .UsuarioClienteAlterar = UsuarioClienteAlterar
            .UsuarioClienteConsultar = UsuarioClienteConsultar
            .UsuarioClienteExcluir = UsuarioClienteExcluir
            .UsuarioClienteIncluir = UsuarioClienteIncluir
        End With

        Return GrupoUsuario

    End Function

    ''' <summary>
    ''' Compares the same data properties that _clonarObjeto copies and returns False at the first
    ''' mismatch. NoCheckSum, NoEdicaoObjeto, IcSincronizando and BDados are ignored, so two objects
    ''' with different checksums still compare equal.
    ''' </summary>
    Friend Function _objetoEIgual(GrupoUsuarioBO As GrupoUsuarioBO) As Boolean

        With GrupoUsuarioBO
            If Not .ClienteAlterar = ClienteAlterar Then
                Return False
            ElseIf Not .ClienteConsultar = ClienteConsultar Then
                Return False
            ElseIf Not .ClienteExcluir = ClienteExcluir Then
                Return False
            ElseIf Not .ClienteIncluir = ClienteIncluir Then
                Return False
            ElseIf Not .ComputadorAlterar = ComputadorAlterar Then
                Return False
            ElseIf Not .ComputadorConsultar = ComputadorConsultar Then
                Return False
            ElseIf Not .ComputadorExcluir = ComputadorExcluir Then
                Return False
            ElseIf Not .ComputadorIncluir = ComputadorIncluir Then
                Return False
            ElseIf Not .ConexaoAlterar = ConexaoAlterar Then
                Return False
            ElseIf Not .ConexaoConsultar = ConexaoConsultar Then
                Return False
            ElseIf Not .ConexaoExcluir = ConexaoExcluir Then
                Return False
            ElseIf Not .ConexaoIncluir = ConexaoIncluir Then
                Return False
            ElseIf Not .IcUsuarioAlterar = IcUsuarioAlterar Then
                Return False
            ElseIf Not .IcUsuarioConsultar = IcUsuarioConsultar Then
                Return False
            ElseIf Not .IcUsuarioExcluir = IcUsuarioExcluir Then
                Return False
            ElseIf Not .IcUsuarioIncluir = IcUsuarioIncluir Then
                Return False
            ElseIf Not .IdGrupoUsuario = IdGrupoUsuario Then
                Return False
            ElseIf Not .ModuloSistemaAlterar = ModuloSistemaAlterar Then
                Return False
            ElseIf Not .ModuloSistemaConsultar = ModuloSistemaConsultar Then
                Return False
            ElseIf Not .ModuloSistemaExcluir = ModuloSistemaExcluir Then
                Return False
            ElseIf Not .ModuloSistemaIncluir = ModuloSistemaIncluir Then
                Return False
            ElseIf Not .MonitoramentoAlterar = MonitoramentoAlterar Then
                Return False
            ElseIf Not .MonitoramentoConsultar = MonitoramentoConsultar Then
                Return False
            ElseIf Not .MonitoramentoExcluir = MonitoramentoExcluir Then
                Return False
            ElseIf Not .MonitoramentoIncluir = MonitoramentoIncluir Then
                Return False
            ElseIf Not .NmGrupoUsuario = NmGrupoUsuario Then
                Return False
            ElseIf Not .UsuarioClienteAlterar = UsuarioClienteAlterar Then
                Return False
            ElseIf Not .UsuarioClienteConsultar = UsuarioClienteConsultar Then
                Return False
            ElseIf Not .UsuarioClienteExcluir = UsuarioClienteExcluir Then
                Return False
            ElseIf Not .UsuarioClienteIncluir = UsuarioClienteIncluir Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

#End Region

#Region " Métodos Privados "

#Region " Query "

    ''' <summary>
    ''' Returns whatever identifier the given DAL reports for the current database handle. It does
    ''' not change IdGrupoUsuario.
    ''' </summary>
    Private Function _consultarIdentificadorGrupoUsuario(ByRef dal As IGrupoUsuarioDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

    ''' <summary>
    ''' Collects every failed rule into one list and throws once at the end, so the caller sees all
    ''' problems together instead of only the first. The resulting ErroValidacaoException carries
    ''' that list and no inner exception.
    ''' </summary>
    Private Sub _validar()

        Dim Dal As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()
        Dim Exceptions As New List(Of ExceptionValidacaoVO)
        Dim HaErroNaValidacao As Boolean = False

        ' Optimistic concurrency check: the checksum loaded by _consultar must still match the one
        ' in the database. Example: the object is loaded with checksum 41, another save changes
        ' the row to 42, and this update is then refused as stale. The check runs before the id
        ' check, so an id of 0 is also sent to the DAL here.
        If NoEdicaoObjeto = TipoEdicao.Editando Then
            If Not Dal._obterNoCheckSum(BDados, IdGrupoUsuario) = NoCheckSum Then
                Exceptions.Add(New ExceptionValidacaoVO("IdGrupoUsuario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                HaErroNaValidacao = True
            End If
        End If

        ' An id of 0 counts as missing. This applies to inserts as well, so the caller must supply
        ' the id before _incluir.
        If IdGrupoUsuario = Nothing Then
            Exceptions.Add(New ExceptionValidacaoVO("IdGrupoUsuario", "Obrigatório"))
            HaErroNaValidacao = True
        End If

        ' True for both String.Empty and Nothing under VB string equality. A name made only of
        ' spaces passes.
        If NmGrupoUsuario = String.Empty Then
            Exceptions.Add(New ExceptionValidacaoVO("NmGrupoUsuario", "Obrigatório"))
            HaErroNaValidacao = True
        End If

        If HaErroNaValidacao Then
            ' The message embeds the current id. For example, with id 0 and no name, the list
            ' holds two "Obrigatório" entries and the message reads "Erro na validação da 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdGrupoUsuario.ToString()), Nothing, Exceptions)
        End If

    End Sub

    ''' <summary>
    ''' Returns a new object built from the row for the given id, or Nothing when no row is found.
    ''' This object is left unchanged. The parameter shadows the IdGrupoUsuario property inside this
    ''' method, so every use of the name below refers to the argument.
    ''' </summary>
    Friend Function _obter(ByRef IdGrupoUsuario As Integer) As GrupoUsuarioBO

        Dim GrupoUsuarioDAL As IGrupoUsuarioDAL = FabricaDeDados.FabricarGrupoUsuarioDAL()

        ' An id of 0 is rejected before any database access, as in _consultar.
        If IdGrupoUsuario = Nothing Then
            Throw New Exception("Erro na consulta da GrupoUsuario, não foi informado o código para pesquisa")
        End If

        Dim CursorDados As DbDataReader = Nothing
        Dim GrupoUsuario As GrupoUsuarioBO = Nothing

        Try

            ' The reader comes from the DAL's _obter call, not from the _consultar call used for
            ' reloading, and is closed in Finally below.
            CursorDados = GrupoUsuarioDAL._obter(BDados, IdGrupoUsuario)

            If CursorDados.Read() Then

                ' The new object shares this object's BancoDeDados. Its fields are set through the
                ' properties and the change flag is never cleared afterwards, so FoiAtualizado on
                ' the result returns True whenever any loaded value differs from the default.
                Dim GrupoUsuarioBD As New GrupoUsuarioBO(BDados)

                With GrupoUsuarioBD
                    ' The id is read first here, but each column still follows the NULL-to-default
                    ' rule used in _consultar. No_CheckSum is not read, so NoCheckSum on the
                    ' result stays 0.
                    If Not CursorDados("IdGrupoUsuario") Is DBNull.Value Then
                        .IdGrupoUsuario = CursorDados("IdGrupoUsuario")
                    Else
                        .IdGrupoUsuario = Nothing
                    End If
                    If Not CursorDados("ClienteAlterar") Is DBNull.Value Then
                        .ClienteAlterar = CursorDados("ClienteAlterar")
                    Else
                        .ClienteAlterar = Nothing
                    End If
                    If Not CursorDados("ClienteConsultar") Is DBNull.Value Then
                        .ClienteConsultar = CursorDados("ClienteConsultar")
                    Else
                        .ClienteConsultar = Nothing
                    End If
                    If Not CursorDados("ClienteExcluir") Is DBNull.Value Then
                        .ClienteExcluir = CursorDados("ClienteExcluir")
                    Else
                        .ClienteExcluir = Nothing
                    End If
                    If Not CursorDados("ClienteIncluir") Is DBNull.Value Then
                        .ClienteIncluir = CursorDados("ClienteIncluir")
                    Else
                        .ClienteIncluir = Nothing
                    End If
                    If Not CursorDados("ComputadorAlterar") Is DBNull.Value Then
                        .ComputadorAlterar = CursorDados("ComputadorAlterar")
                    Else
                        .ComputadorAlterar = Nothing
                    End If
                    If Not CursorDados("ComputadorConsultar") Is DBNull.Value Then
                        .ComputadorConsultar = CursorDados("ComputadorConsultar")
                    Else
                        .ComputadorConsultar = Nothing
                    End If
                    If Not CursorDados("ComputadorExcluir") Is DBNull.Value Then
                        .ComputadorExcluir = CursorDados("ComputadorExcluir")
                    Else
                        .ComputadorExcluir = Nothing
                    End If
                    If Not CursorDados("ComputadorIncluir") Is DBNull.Value Then
                        .ComputadorIncluir = CursorDados("ComputadorIncluir")
                    Else
                        .ComputadorIncluir = Nothing
                    End If
                    If Not CursorDados("ConexaoAlterar") Is DBNull.Value Then
                        .ConexaoAlterar = CursorDados("ConexaoAlterar")
                    Else
                        .ConexaoAlterar = Nothing
                    End If
                    If Not CursorDados("ConexaoConsultar") Is DBNull.Value Then
                        .ConexaoConsultar = CursorDados("ConexaoConsultar")
                    Else
                        .ConexaoConsultar = Nothing
                    End If
                    If Not CursorDados("ConexaoExcluir") Is DBNull.Value Then
                        .ConexaoExcluir = CursorDados("ConexaoExcluir")
                    Else
                        .ConexaoExcluir = Nothing
                    End If
                    If Not CursorDados("ConexaoIncluir") Is DBNull.Value Then
                        .ConexaoIncluir = CursorDados("ConexaoIncluir")
                    Else
                        .ConexaoIncluir = Nothing
                    End If
                    If Not CursorDados("IcUsuarioAlterar") Is DBNull.Value Then
                        .IcUsuarioAlterar = CursorDados("IcUsuarioAlterar")
                    Else
                        .IcUsuarioAlterar = Nothing
                    End If
                    If Not CursorDados("IcUsuarioConsultar") Is DBNull.Value Then
                        .IcUsuarioConsultar = CursorDados("IcUsuarioConsultar")
                    Else
                        .IcUsuarioConsultar = Nothing
                    End If
                    If Not CursorDados("IcUsuarioExcluir") Is DBNull.Value Then
                        .IcUsuarioExcluir = CursorDados("IcUsuarioExcluir")
                    Else
                        .IcUsuarioExcluir = Nothing
                    End If
                    If Not CursorDados("IcUsuarioIncluir") Is DBNull.Value Then
                        .IcUsuarioIncluir = CursorDados("IcUsuarioIncluir")
                    Else
                        .IcUsuarioIncluir = Nothing
                    End If
                    If Not CursorDados("ModuloSistemaAlterar") Is DBNull.Value Then
                        .ModuloSistemaAlterar = CursorDados("ModuloSistemaAlterar")
                    Else
                        .ModuloSistemaAlterar = Nothing
                    End If
                    If Not CursorDados("ModuloSistemaConsultar") Is DBNull.Value Then
                        .ModuloSistemaConsultar = CursorDados("ModuloSistemaConsultar")
                    Else
                        .ModuloSistemaConsultar = Nothing
                    End If
                    If Not CursorDados("ModuloSistemaExcluir") Is DBNull.Value Then
                        .ModuloSistemaExcluir = CursorDados("ModuloSistemaExcluir")
                    Else
                        .ModuloSistemaExcluir = Nothing
                    End If
                    If Not CursorDados("ModuloSistemaIncluir") Is DBNull.Value Then
                        .ModuloSistemaIncluir = CursorDados("ModuloSistemaIncluir")
                    Else
                        .ModuloSistemaIncluir = Nothing
                    End If
                    If Not CursorDados("MonitoramentoAlterar") Is DBNull.Value Then
                        .MonitoramentoAlterar = CursorDados("MonitoramentoAlterar")
                    Else
                        .MonitoramentoAlterar = Nothing
                    End If
                    If Not CursorDados("MonitoramentoConsultar") Is DBNull.Value Then
                        .MonitoramentoConsultar = CursorDados("MonitoramentoConsultar")
                    Else
                        .MonitoramentoConsultar = Nothing
                    End If
                    If Not CursorDados("MonitoramentoExcluir") Is DBNull.Value Then
                        .MonitoramentoExcluir = CursorDados("MonitoramentoExcluir")
                    Else
                        .MonitoramentoExcluir = Nothing
                    End If
                    If Not CursorDados("MonitoramentoIncluir") Is DBNull.Value Then
                        .MonitoramentoIncluir = CursorDados("MonitoramentoIncluir")
                    Else
                        .MonitoramentoIncluir = Nothing
                    End If
                    If Not CursorDados("NmGrupoUsuario") Is DBNull.Value Then
                        ' A NULL name becomes String.Empty, as in _consultar.
                        .NmGrupoUsuario = CursorDados("NmGrupoUsuario")
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If
                    If Not CursorDados("UsuarioClienteAlterar") Is DBNull.Value Then
                        .UsuarioClienteAlterar = CursorDados("UsuarioClienteAlterar")
                    Else
                        .UsuarioClienteAlterar = Nothing
                    End If
                    If Not CursorDados("UsuarioClienteConsultar") Is DBNull.Value Then
                        .UsuarioClienteConsultar = CursorDados("UsuarioClienteConsultar")
                    Else
                        .UsuarioClienteConsultar = Nothing
                    End If
                    If Not CursorDados("UsuarioClienteExcluir") Is DBNull.Value Then
                        .UsuarioClienteExcluir = CursorDados("UsuarioClienteExcluir")
                    Else
                        .UsuarioClienteExcluir = Nothing
                    End If
                    If Not CursorDados("UsuarioClienteIncluir") Is DBNull.Value Then
                        .UsuarioClienteIncluir = CursorDados("UsuarioClienteIncluir")
                    Else
                        .UsuarioClienteIncluir = Nothing
                    End If
                End With
                ' Assigned only after every column has been read, so a failure partway through
                ' reading leaves the result as Nothing before the exception propagates.
                GrupoUsuario = GrupoUsuarioBD
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is Nothing if the DAL call threw before returning one.
            If Not CursorDados Is Nothing Then
                CursorDados.Close()
            End If
        End Try

        ' Nothing here means the query returned no row. Callers must check for it before use.
        Return GrupoUsuario

    End Function

#End Region

End Class
