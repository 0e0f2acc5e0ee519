' Holds one loyalty-program administrator record in memory, keyed by the pair CdPessoaUsuaria plus
' CdProgramaFidelidadeAdministradora, and moves it to and from storage through the data-access
' object that FabricaDeDados builds. _consultar loads the record into this instance, and
' _obterProgramaFidelidadeAdministradora loads a match by name into a new instance. _salvar
' chooses between insert and update from NoEdicaoObjeto or, when neither is set, from an existence
' check. Every write path runs _validar first; for Alterar it checks that the stored checksum
' still matches the one loaded. An update reaches storage only if a freshly reloaded copy differs
' from this instance in at least one compared field.
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' The shared BancoDeDados is passed to every DAL call. Data-reader values are assigned to typed
''' properties without explicit casts, so a column whose value can't be converted to the property's
''' type fails at run time with a cast error.
''' </summary>
Public Class ProgramaFidelidadeAdministradoraBO

    Private _conexao As System.Data.Common.DbConnection
    Private _cdAdministradoraFidelidade As Int32
    Private _cdConPag As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdProgramaFidelidadeAdministradora As Int32
    Private _cdTipoRecebimento As Byte
    Private _dsChaveLoja As String
    Private _dsIP As String
    Private _dsSenhaEmpresaUsuariaCripto As String
    Private _dsUrl As String
    Private _icSincronizado As Boolean
    Private _icUtilizaAcumulo As Boolean
    Private _icUtilizaResgateComoRecebimento As Boolean
    Private _nmProgramaFidelidadeAdministradora As String
    Private _noAtualizacao As Int32
    Private _noBDFezAtualizacao As Int32
    Private _noPorta As Int32
    Private _noProtocoloAutorizacao As Int32
    Private _txCustoAcumuloFidelidadeAdministradora As Decimal
    Private _txCustoResgateFidelidadeAdministradora As Decimal
    Private _qtAcumuloPermitidoPorDia As Int32
    Private _qtAcumuloPermitidoPorMes As Int32
    Private _qtMaximaDeItemPermitido As Int32
    ''' <summary>
    ''' Holds the checksum read from No_CheckSum. _validar compares it with the value currently
    ''' stored when NoEdicaoObjeto is Alterar. Its setter never raises the change flag, and
    ''' _clonarObjeto doesn't copy it.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' The edit mode is set by the caller. _salvar uses it to pick insert or update, and _validar
    ''' runs the checksum check only when it is Alterar. Limpar leaves it unchanged.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor any later validation
    ''' runs. Limpar doesn't reset it.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' This is the database handle given to every DAL call. It is set by the constructor and can be
    ''' replaced later with DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This is the dirty flag. Each business-field setter raises it only when the new value differs
    ''' from the old one. _consultar clears it after loading, and Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' The instance starts empty, with all numbers at zero, strings at Nothing, the flag False and
    ''' the edit mode at its enum default, until _consultar or the setters fill it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdAdministradoraFidelidade() As Int32
        Get
            Return Me._cdAdministradoraFidelidade
        End Get
        Set(value As Int32)
            ' The comparison means that assigning the value a field already holds, such as setting
            ' 5 over 5, leaves the dirty flag as it was.
            If Not Me._cdAdministradoraFidelidade = value Then
                Me._cdAdministradoraFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConPag() As Int32
        Get
            Return Me._cdConPag
        End Get
        Set(value As Int32)
            If Not Me._cdConPag = value Then
                Me._cdConPag = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If Not Me._cdPessoaUsuaria = value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProgramaFidelidadeAdministradora() As Int32
        Get
            Return Me._cdProgramaFidelidadeAdministradora
        End Get
        Set(value As Int32)
            If Not Me._cdProgramaFidelidadeAdministradora = value Then
                Me._cdProgramaFidelidadeAdministradora = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoRecebimento() As Byte
        Get
            Return Me._cdTipoRecebimento
        End Get
        Set(value As Byte)
            If Not Me._cdTipoRecebimento = value Then
                Me._cdTipoRecebimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveLoja() As String
        Get
            Return Me._dsChaveLoja
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal. Assigning "" to a field
            ' that is still Nothing therefore doesn't count as a change and doesn't raise the
            ' flag.
            If Not Me._dsChaveLoja = value Then
                Me._dsChaveLoja = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIP() As String
        Get
            Return Me._dsIP
        End Get
        Set(value As String)
            If Not Me._dsIP = value Then
                Me._dsIP = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSenhaEmpresaUsuariaCripto() As String
        Get
            Return Me._dsSenhaEmpresaUsuariaCripto
        End Get
        Set(value As String)
            If Not Me._dsSenhaEmpresaUsuariaCripto = value Then
                Me._dsSenhaEmpresaUsuariaCripto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUrl() As String
        Get
            Return Me._dsUrl
        End Get
        Set(value As String)
            If Not Me._dsUrl = value Then
                Me._dsUrl = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(value As Boolean)
            If Not Me._icSincronizado = value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizaAcumulo() As Boolean
        Get
            Return Me._icUtilizaAcumulo
        End Get
        Set(value As Boolean)
            If Not Me._icUtilizaAcumulo = value Then
                Me._icUtilizaAcumulo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizaResgateComoRecebimento() As Boolean
        Get
            Return Me._icUtilizaResgateComoRecebimento
        End Get
        Set(value As Boolean)
            If Not Me._icUtilizaResgateComoRecebimento = value Then
                Me._icUtilizaResgateComoRecebimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProgramaFidelidadeAdministradora() As String
        Get
            Return Me._nmProgramaFidelidadeAdministradora
        End Get
        Set(value As String)
            If Not Me._nmProgramaFidelidadeAdministradora = value Then
                Me._nmProgramaFidelidadeAdministradora = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change here raises the dirty flag, but _objetoEIgual doesn't compare this field. A change
    ''' to it alone doesn't make _alterar write.
    ''' </summary>
    Public Property NoAtualizacao() As Int32
        Get
            Return Me._noAtualizacao
        End Get
        Set(value As Int32)
            If Not Me._noAtualizacao = value Then
                Me._noAtualizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with NoAtualizacao, this field marks the object dirty but is left out of the equality
    ''' check used before an update.
    ''' </summary>
    Public Property NoBDFezAtualizacao() As Int32
        Get
            Return Me._noBDFezAtualizacao
        End Get
        Set(value As Int32)
            If Not Me._noBDFezAtualizacao = value Then
                Me._noBDFezAtualizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPorta() As Int32
        Get
            Return Me._noPorta
        End Get
        Set(value As Int32)
            If Not Me._noPorta = value Then
                Me._noPorta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoProtocoloAutorizacao() As Int32
        Get
            Return Me._noProtocoloAutorizacao
        End Get
        Set(value As Int32)
            If Not Me._noProtocoloAutorizacao = value Then
                Me._noProtocoloAutorizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxCustoAcumuloFidelidadeAdministradora() As Decimal
        Get
            Return Me._txCustoAcumuloFidelidadeAdministradora
        End Get
        Set(value As Decimal)
            If Not Me._txCustoAcumuloFidelidadeAdministradora = value Then
                Me._txCustoAcumuloFidelidadeAdministradora = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxCustoResgateFidelidadeAdministradora() As Decimal
        Get
            Return Me._txCustoResgateFidelidadeAdministradora
        End Get
        Set(value As Decimal)
            If Not Me._txCustoResgateFidelidadeAdministradora = value Then
                Me._txCustoResgateFidelidadeAdministradora = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAcumuloPermitidoPorDia() As Int32
        Get
            Return Me._qtAcumuloPermitidoPorDia
        End Get
        Set(value As Int32)
            If Not Me._qtAcumuloPermitidoPorDia = value Then
                Me._qtAcumuloPermitidoPorDia = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAcumuloPermitidoPorMes() As Int32
        Get
            Return Me._qtAcumuloPermitidoPorMes
        End Get
        Set(value As Int32)
            If Not Me._qtAcumuloPermitidoPorMes = value Then
                Me._qtAcumuloPermitidoPorMes = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtMaximaDeItemPermitido() As Int32
        Get
            Return Me._qtMaximaDeItemPermitido
        End Get
        Set(value As Int32)
            If Not Me._qtMaximaDeItemPermitido = value Then
                Me._qtMaximaDeItemPermitido = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the business fields, this setter doesn't check for a change or raise the dirty flag.
    ''' Loading a new checksum therefore never makes FoiAtualizado report True on its own.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Int32)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' This setter writes the field directly and never marks the object dirty. Callers set it to
    ''' skip _validar for the next save.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the same handle the DAL receives, so clones and objects built by lookup
    ''' share it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


    ''' <summary>
    ''' Resets every stored record field to zero, False or String.Empty, including the checksum. The
    ''' edit mode, the sync flag, the database handle and the dirty flag are left as they are.
    ''' </summary>
    Public Sub Limpar()

        Me._cdAdministradoraFidelidade = 0
        Me._cdConPag = 0
        Me._cdPessoaUsuaria = 0
        Me._cdProgramaFidelidadeAdministradora = 0
        Me._cdTipoRecebimento = 0
        Me._dsChaveLoja = String.Empty
        Me._dsIP = String.Empty
        Me._dsSenhaEmpresaUsuariaCripto = String.Empty
        Me._dsUrl = String.Empty
        ' Assigning the integer 0 to a Boolean field converts it to False.
        Me._icSincronizado = 0
        Me._icUtilizaAcumulo = 0
        Me._icUtilizaResgateComoRecebimento = 0
        Me._nmProgramaFidelidadeAdministradora = String.Empty
        Me._noAtualizacao = 0
        Me._noBDFezAtualizacao = 0
        Me._noPorta = 0
        Me._noProtocoloAutorizacao = 0
        Me._txCustoAcumuloFidelidadeAdministradora = 0
        Me._txCustoResgateFidelidadeAdministradora = 0
        Me._qtAcumuloPermitidoPorDia = 0
        Me._qtAcumuloPermitidoPorMes = 0
        Me._qtMaximaDeItemPermitido = 0
        Me._noCheckSum = 0

    End Sub

    ''' <summary>
    ''' This returns True when any business-field setter changed a value since construction or since
    ''' the last _consultar. Setting only NoCheckSum, NoEdicaoObjeto or IcSincronizando never makes
    ''' it True.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls from this instance use the new handle. Objects already cloned or built from
    ''' this one keep the handle they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Reloads this instance in place from storage using its own two key fields. Values edited but
    ''' not saved are overwritten by the stored ones.
    ''' </summary>
    Friend Sub _consultar()

        ' Both parts of the key are required. If either is zero, the query is never sent.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProgramaFidelidadeAdministradora = 0 Then
            Throw New Exception("Erro na consulta da ProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If


        Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing

        Try

            ' Only the third and fourth arguments carry this object's keys. The other filters are
            ' passed as zero or empty, in the same order that
            ' _obterProgramaFidelidadeAdministradora uses.
            DR = dal._consultar(Me.BDados, 0, 0, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora, 0, "", "", 0)

            ' Only the first row is read. If no row comes back, every field keeps the value it had
            ' before the call, and the dirty flag is still cleared below.
            If DR.Read Then

                ' Each column follows the same rule: a database NULL becomes 0, False or
                ' String.Empty, and any other value goes through the property setter, which may
                ' raise the dirty flag until the reset below.
                If Not DR("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                    Me.CdAdministradoraFidelidade = DR("Cd_AdministradoraFidelidade")
                Else
                    Me.CdAdministradoraFidelidade = 0
                End If

                If Not DR("Cd_ConPag") Is DBNull.Value Then
                    Me.CdConPag = DR("Cd_ConPag")
                Else
                    Me.CdConPag = 0
                End If

                If Not DR("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not DR("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                    Me.CdProgramaFidelidadeAdministradora = DR("Cd_ProgramaFidelidadeAdministradora")
                Else
                    Me.CdProgramaFidelidadeAdministradora = 0
                End If

                If Not DR("Cd_TipoRecebimento") Is DBNull.Value Then
                    Me.CdTipoRecebimento = DR("Cd_TipoRecebimento")
                Else
                    Me.CdTipoRecebimento = 0
                End If

                If Not DR("Ds_ChaveLoja") Is DBNull.Value Then
                    Me.DsChaveLoja = DR("Ds_ChaveLoja")
                Else
                    Me.DsChaveLoja = String.Empty
                End If

                If Not DR("Ds_IP") Is DBNull.Value Then
                    Me.DsIP = DR("Ds_IP")
                Else
                    Me.DsIP = String.Empty
                End If

                If Not DR("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                    Me.DsSenhaEmpresaUsuariaCripto = DR("Ds_SenhaEmpresaUsuariaCripto")
                Else
                    Me.DsSenhaEmpresaUsuariaCripto = String.Empty
                End If

                If Not DR("Ds_Url") Is DBNull.Value Then
                    Me.DsUrl = DR("Ds_Url")
                Else
                    Me.DsUrl = String.Empty
                End If

                If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = DR("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                If Not DR("Ic_UtilizaAcumulo") Is DBNull.Value Then
                    Me.IcUtilizaAcumulo = DR("Ic_UtilizaAcumulo")
                Else
                    Me.IcUtilizaAcumulo = False
                End If

                If Not DR("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                    Me.IcUtilizaResgateComoRecebimento = DR("Ic_UtilizaResgateComoRecebimento")
                Else
                    Me.IcUtilizaResgateComoRecebimento = False
                End If

                If Not DR("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                    Me.NmProgramaFidelidadeAdministradora = DR("Nm_ProgramaFidelidadeAdministradora")
                Else
                    Me.NmProgramaFidelidadeAdministradora = String.Empty
                End If

                If Not DR("No_Atualizacao") Is DBNull.Value Then
                    Me.NoAtualizacao = DR("No_Atualizacao")
                Else
                    Me.NoAtualizacao = 0
                End If

                If Not DR("No_BDFezAtualizacao") Is DBNull.Value Then
                    Me.NoBDFezAtualizacao = DR("No_BDFezAtualizacao")
                Else
                    Me.NoBDFezAtualizacao = 0
                End If

                If Not DR("No_Porta") Is DBNull.Value Then
                    Me.NoPorta = DR("No_Porta")
                Else
                    Me.NoPorta = 0
                End If

                If Not DR("No_ProtocoloAutorizacao") Is DBNull.Value Then
                    Me.NoProtocoloAutorizacao = DR("No_ProtocoloAutorizacao")
                Else
                    Me.NoProtocoloAutorizacao = 0
                End If

                If Not DR("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                    Me.TxCustoAcumuloFidelidadeAdministradora = DR("Tx_CustoAcumuloFidelidadeAdministradora")
                Else
                    Me.TxCustoAcumuloFidelidadeAdministradora = 0
                End If

                If Not DR("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                    Me.TxCustoResgateFidelidadeAdministradora = DR("Tx_CustoResgateFidelidadeAdministradora")
                Else
                    Me.TxCustoResgateFidelidadeAdministradora = 0
                End If

                If Not DR("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                    Me.QtAcumuloPermitidoPorDia = DR("Qt_AcumuloPermitidoPorDia")
                Else
                    Me.QtAcumuloPermitidoPorDia = 0
                End If

                If Not DR("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                    Me.QtAcumuloPermitidoPorMes = DR("Qt_AcumuloPermitidoPorMes")
                Else
                    Me.QtAcumuloPermitidoPorMes = 0
                End If

                If Not DR("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                    Me.QtMaximaDeItemPermitido = DR("Qt_MaximaDeItemPermitido")
                Else
                    Me.QtMaximaDeItemPermitido = 0
                End If

                If Not DR("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = DR("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above may have raised the flag while loading, so it is cleared here. The
            ' freshly loaded state then counts as unchanged. _registroFoiAlterado relies on this
            ' when it reloads its clone.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            ' Any exception from the query or a conversion is thrown again to the caller. The
            ' Finally block still closes the reader first.
            Throw ex

        Finally
            ' DR stays Nothing if the query itself threw, so the reader is closed only when one
            ' was actually returned.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The caller's edit mode decides the path. Incluir always inserts and Alterar always updates,
    ''' with no existence check in either case. Any other mode asks storage whether the key pair
    ''' already exists.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then

                ' Vai incluir
                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then

                ' Vai alterar
                Me._alterar()

            Else

                ' Verifica pelo _existe
                Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()

                ' In this branch NoEdicaoObjeto is not Alterar, so the _validar run by _alterar
                ' skips the checksum comparison. An existing row found here is updated without
                ' that staleness check.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' This validates first and then hands the whole object to the DAL for insertion. A validation
    ''' exception stops it before any insert.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()

            ' Validation runs before the DAL call, so a checksum mismatch in Alterar mode, or
            ' anything else _validar rejects, prevents the write.
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The update has two checks. _validar may reject a stale record, and then _registroFoiAlterado
    ''' compares against storage, so the DAL update runs only when a compared field really differs.
    ''' </summary>
    Friend Function _alterar()

        Try

            Me._validar()

            Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()

            ' If storage already holds the same values, nothing is written. For example, if only
            ' NoAtualizacao changed, the comparison finds the objects equal and the update is
            ' skipped.
            If Me._registroFoiAlterado() Then

                dal._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' This deletes by the two key fields only. Neither _validar nor the checksum is consulted, and
    ''' an exception from the DAL is thrown again to the caller.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()

            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' This result is derived from storage, not from the dirty flag. A copy of this object is
    ''' reloaded from the database and compared with this one field by field. If storage has no row
    ''' for the key, the copy keeps the values it was cloned with and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' A clone is reloaded instead of this instance, because _consultar overwrites every field
        ' and would lose the unsaved edits being compared. If either key is zero, _consultar on
        ' the clone throws.
        Dim ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO = Me._clonarObjeto()
        ProgramaFidelidadeAdministradoraBO._consultar()

        Return Not Me._objetoEIgual(ProgramaFidelidadeAdministradoraBO)

    End Function


    ''' <summary>
    ''' Builds a new object that shares the database handle and copies the business fields through
    ''' their setters. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The copy's
    ''' dirty flag ends up True whenever a copied value differs from its default.
    ''' </summary>
    Friend Function _clonarObjeto() As ProgramaFidelidadeAdministradoraBO

        Dim ProgramaFidelidadeAdministradora As ProgramaFidelidadeAdministradoraBO
        ProgramaFidelidadeAdministradora = New ProgramaFidelidadeAdministradoraBO(Me.BDados)

        With ProgramaFidelidadeAdministradora

            .CdAdministradoraFidelidade = Me.CdAdministradoraFidelidade
            .CdConPag = Me.CdConPag
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProgramaFidelidadeAdministradora = Me.CdProgramaFidelidadeAdministradora
            .CdTipoRecebimento = Me.CdTipoRecebimento
            .DsChaveLoja = Me.DsChaveLoja
            .DsIP = Me.DsIP
            .DsSenhaEmpresaUsuariaCripto = Me.DsSenhaEmpresaUsuariaCripto
            .DsUrl = Me.DsUrl
            .IcSincronizado = Me.IcSincronizado
            .IcUtilizaAcumulo = Me.IcUtilizaAcumulo
            .IcUtilizaResgateComoRecebimento = Me.IcUtilizaResgateComoRecebimento
            .NmProgramaFidelidadeAdministradora = Me.NmProgramaFidelidadeAdministradora
            .NoAtualizacao = Me.NoAtualizacao
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoPorta = Me.NoPorta
            .NoProtocoloAutorizacao = Me.NoProtocoloAutorizacao
            .TxCustoAcumuloFidelidadeAdministradora = Me.TxCustoAcumuloFidelidadeAdministradora
            .TxCustoResgateFidelidadeAdministradora = Me.TxCustoResgateFidelidadeAdministradora
            .QtAcumuloPermitidoPorDia = Me.QtAcumuloPermitidoPorDia
            .QtAcumuloPermitidoPorMes = Me.QtAcumuloPermitidoPorMes
            .QtMaximaDeItemPermitido = Me.QtMaximaDeItemPermitido

        End With

        Return ProgramaFidelidadeAdministradora

    End Function

    ''' <summary>
    ''' Returns False at the first differing field and True only when all compared fields match.
    ''' NoAtualizacao, NoBDFezAtualizacao and NoCheckSum are not compared, so two objects differing
    ''' only in those fields count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO) As Boolean

        With ProgramaFidelidadeAdministradoraBO

            If Not .CdAdministradoraFidelidade = Me.CdAdministradoraFidelidade Then
                Return False
            End If


            If Not .CdConPag = Me.CdConPag Then
                Return False
            End If


            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If


            If Not .CdProgramaFidelidadeAdministradora = Me.CdProgramaFidelidadeAdministradora Then
                Return False
            End If


            If Not .CdTipoRecebimento = Me.CdTipoRecebimento Then
                Return False
            End If


            ' String comparison uses VB equality, so a Nothing field and an empty-string field
            ' compare as equal here.
            If Not .DsChaveLoja = Me.DsChaveLoja Then
                Return False
            End If


            If Not .DsIP = Me.DsIP Then
                Return False
            End If


            If Not .DsSenhaEmpresaUsuariaCripto = Me.DsSenhaEmpresaUsuariaCripto Then
                Return False
            End If


            If Not .DsUrl = Me.DsUrl Then
                Return False
            End If


            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If


            If Not .IcUtilizaAcumulo = Me.IcUtilizaAcumulo Then
                Return False
            End If


            If Not .IcUtilizaResgateComoRecebimento = Me.IcUtilizaResgateComoRecebimento Then
                Return False
            End If


            If Not .NmProgramaFidelidadeAdministradora = Me.NmProgramaFidelidadeAdministradora Then
                Return False
            End If


            If Not .NoPorta = Me.NoPorta Then
                Return False
            End If


            If Not .NoProtocoloAutorizacao = Me.NoProtocoloAutorizacao Then
                Return False
            End If


            If Not .TxCustoAcumuloFidelidadeAdministradora = Me.TxCustoAcumuloFidelidadeAdministradora Then
                Return False
            End If


            If Not .TxCustoResgateFidelidadeAdministradora = Me.TxCustoResgateFidelidadeAdministradora Then
                Return False
            End If


            If Not .QtAcumuloPermitidoPorDia = Me.QtAcumuloPermitidoPorDia Then
                Return False
            End If


            If Not .QtAcumuloPermitidoPorMes = Me.QtAcumuloPermitidoPorMes Then
                Return False
            End If


            If Not .QtMaximaDeItemPermitido = Me.QtMaximaDeItemPermitido Then
                Return False
            End If


        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL reports for the current database handle. Nothing here
    ''' stores the result into the key fields.
    ''' </summary>
    Private Function _consultarIdentificadorProgramaFidelidadeAdministradora(ByRef dal As IProgramaFidelidadeAdministradoraDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function


    ''' <summary>
    ''' Problems are gathered into a list and thrown together as one ErroValidacaoException. At
    ''' present the only rule is the checksum check.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()

        Dim listaDeProblema As New List(Of ExceptionValidacaoVO)
        Dim ocorreuErro As Boolean = False
        Dim noCheckSumBanco As Integer

        ' Skipping happens before any check or DAL query, so a sync write goes through even when
        ' the checksum is stale.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' The stored checksum is read only in Alterar mode. Inserts, and updates chosen by the
        ' existence check in _salvar, skip it.
        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then

            noCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProgramaFidelidadeAdministradora)

            ' For example, if the record was loaded with NoCheckSum 7 and another write has since
            ' changed the stored value to 8, the mismatch is recorded and the update is refused
            ' until the record is queried again.
            If Not noCheckSumBanco = Me.NoCheckSum Then
                listaDeProblema.Add(New ExceptionValidacaoVO("CdProgramaFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuErro = True
            End If

        End If


        ' The exception message names the record by CdProgramaFidelidadeAdministradora, and the
        ' list carries the field-level problem. No inner exception is attached.
        If ocorreuErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdProgramaFidelidadeAdministradora.ToString()), Nothing, listaDeProblema)
        End If

    End Sub

    ''' <summary>
    ''' Looks a record up by CdPessoaUsuaria and name, and returns it as a new object. This instance
    ''' is never modified. The lookup doesn't use CdProgramaFidelidadeAdministradora, so it can find
    ''' a record whose key is not yet known.
    ''' </summary>
    Friend Function _obterProgramaFidelidadeAdministradora() As ProgramaFidelidadeAdministradoraBO

        If Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ProgramaFidelidadeAdministradora, não foi informado o CdPessoaUsuaria para pesquisa")
        End If

        ' In VB a Nothing string also equals String.Empty, so a name that was never set is
        ' rejected here as well.
        If Me.NmProgramaFidelidadeAdministradora = String.Empty Then
            Throw New Exception("Erro na consulta da ProgramaFidelidadeAdministradora, não foi informado o NmProgramaFidelidadeAdministradora para pesquisa")
        End If

        Dim dal As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL()
        Dim DR As System.Data.Common.DbDataReader = Nothing

        Dim ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO

        Try

            ' The name goes in the eighth argument, and the program key is passed as zero. Only
            ' the first row returned is used.
            DR = dal._consultar(Me.BDados, 0, 0, Me.CdPessoaUsuaria, 0, 0, "", Me.NmProgramaFidelidadeAdministradora, 0)

            If DR.Read Then

                ' The result gets the same database handle as this instance. Its edit mode and
                ' sync flag stay at their defaults.
                ProgramaFidelidadeAdministradoraBO = New ProgramaFidelidadeAdministradoraBO(Me.BDados)

                With ProgramaFidelidadeAdministradoraBO
                    If Not DR("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                        .CdAdministradoraFidelidade = DR("Cd_AdministradoraFidelidade")
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If

                    If Not DR("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = DR("Cd_ConPag")
                    Else
                        .CdConPag = 0
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DR("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = DR("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If Not DR("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = DR("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If

                    If Not DR("Ds_ChaveLoja") Is DBNull.Value Then
                        .DsChaveLoja = DR("Ds_ChaveLoja")
                    Else
                        .DsChaveLoja = String.Empty
                    End If

                    If Not DR("Ds_IP") Is DBNull.Value Then
                        .DsIP = DR("Ds_IP")
                    Else
                        .DsIP = String.Empty
                    End If

                    If Not DR("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                        .DsSenhaEmpresaUsuariaCripto = DR("Ds_SenhaEmpresaUsuariaCripto")
                    Else
                        .DsSenhaEmpresaUsuariaCripto = String.Empty
                    End If

                    If Not DR("Ds_Url") Is DBNull.Value Then
                        .DsUrl = DR("Ds_Url")
                    Else
                        .DsUrl = String.Empty
                    End If

                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR("Ic_UtilizaAcumulo") Is DBNull.Value Then
                        .IcUtilizaAcumulo = DR("Ic_UtilizaAcumulo")
                    Else
                        .IcUtilizaAcumulo = False
                    End If

                    If Not DR("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                        .IcUtilizaResgateComoRecebimento = DR("Ic_UtilizaResgateComoRecebimento")
                    Else
                        .IcUtilizaResgateComoRecebimento = False
                    End If

                    If Not DR("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .NmProgramaFidelidadeAdministradora = DR("Nm_ProgramaFidelidadeAdministradora")
                    Else
                        .NmProgramaFidelidadeAdministradora = String.Empty
                    End If

                    If Not DR("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = DR("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If

                    If Not DR("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = DR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = 0
                    End If

                    If Not DR("No_Porta") Is DBNull.Value Then
                        .NoPorta = DR("No_Porta")
                    Else
                        .NoPorta = 0
                    End If

                    If Not DR("No_ProtocoloAutorizacao") Is DBNull.Value Then
                        .NoProtocoloAutorizacao = DR("No_ProtocoloAutorizacao")
                    Else
                        .NoProtocoloAutorizacao = 0
                    End If

                    If Not DR("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoAcumuloFidelidadeAdministradora = DR("Tx_CustoAcumuloFidelidadeAdministradora")
                    Else
                        .TxCustoAcumuloFidelidadeAdministradora = 0
                    End If

                    If Not DR("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoResgateFidelidadeAdministradora = DR("Tx_CustoResgateFidelidadeAdministradora")
                    Else
                        .TxCustoResgateFidelidadeAdministradora = 0
                    End If

                    If Not DR("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorDia = DR("Qt_AcumuloPermitidoPorDia")
                    Else
                        .QtAcumuloPermitidoPorDia = 0
                    End If

                    If Not DR("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorMes = DR("Qt_AcumuloPermitidoPorMes")
                    Else
                        .QtAcumuloPermitidoPorMes = 0
                    End If

                    If Not DR("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = DR("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If

                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Unlike _consultar, this path doesn't clear the dirty flag. FoiAtualizado on the
                ' result is True whenever any loaded value differs from its default. If no row was
                ' read, execution reaches the end of the function and it returns Nothing, so
                ' callers must check for that.
                Return ProgramaFidelidadeAdministradoraBO

            End If

        Catch ex As Exception

            Throw ex

        Finally
            ' The reader is closed whether the function returns the object, returns Nothing or
            ' throws.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try

    End Function


End Class
