' Holds one sangria type configuration row, keyed by a user code and a sangria type code, and
' moves it to and from the database through a DAL that FabricaDeDados builds on each call. Each
' tracked property setter raises a changed flag only when the new value differs. _consultar fills
' the fields from the first row the DAL returns and then clears that flag. _salvar picks insert or
' update from NoEdicaoObjeto, or from a DAL existence check when the mode is neither. An update is
' written only after _registroFoiAlterado reloads a clone from the database and finds a field that
' differs.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Em cada sangria são informados o valor e o tipo de recebimento usado 
''' para pagar o valor retirado do caixa. 
''' Cada tipo de sangria deve ter um identificador único no Valor Caixa.
''' </summary>
''' <remarks>Tip: Use this object with care. Multiuser operations demand careful design</remarks>
Public Class TipoSangriaBO

    ''' <summary>
    ''' Like _cdBanco and _cdConta, this code is loaded as 0 when its database column is null.
    ''' </summary>
    Private _cdAgencia As Integer
    '''<summary>
    ''' Código da Instituição Financeira
    ''' </summary>
    Private _cdBanco As Integer
    Private _cdConta As Integer
    ''' <summary>
    ''' _cdPessoaUsuaria and _cdTipoSangria together form the key passed to the DAL by _consultar,
    ''' _salvar's existence check and _excluir; _consultar refuses to run while either one is 0.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoSangria As Integer
    '''<summary>
    ''' Breve identificação/descrição
    ''' </summary>
    Private _dsIdentificacao As String
    '''<summary>
    ''' Indica se o registro pode ser usado ou só para consulta
    ''' </summary>
    Private _icAtivo As Boolean
    Private _icExigirIdentificacao As Boolean
    '''<summary>
    ''' Indica se permite que a sangria seja feita em cheque
    ''' </summary>
    Private _icPermitidoCheque As Boolean
    '''<summary>
    ''' Indica se permite a sangria em especie
    ''' </summary>
    Private _icPermitidoEspecie As Boolean
    Private _icPermitidoRecebiveis As Boolean
    ''' <summary>
    ''' A stored column that takes part in change detection, unlike _icSincronizando, which
    ''' _consultar does not load, _objetoEIgual does not compare and only _validar reads.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmTipoSangria As String
    Private _noDestinoValoresEmEspecie As Integer
    '''<summary>
    ''' Campo para verificação de conflitos durante o processo de sincronização
    ''' </summary>
    Private _noCheckSum As Integer
    '''<summary>
    ''' Campo para definir se o objeto é apenas consultado ou se pode ter seus valores alterados
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    '''<summary>
    ''' Campo para "marcar" o registro como sincronizando
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle given to every DAL call; clones made for change detection receive the same
    ''' handle.
    ''' </summary>
    Private _BDados As BancoDeDados

    '''<summary>
    ''' Campo para definir se o objeto já foi atualizado no banco, ou se a carga foi feita agora
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    ''' <summary>
    ''' TipoSangriaBO
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' This setter and every other tracked setter down to NoDestinoValoresEmEspecie follow one
    ''' rule: assigning an equal value leaves _icFoiAtualizado untouched, so only a real change
    ''' marks the object.
    ''' </summary>
    Public Property CdAgencia() As Integer
        Get
            Return Me._cdAgencia
        End Get
        Set(value As Integer)
            If Not Me._cdAgencia = value Then
                Me._cdAgencia = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Integer
        Get
            Return Me._cdBanco
        End Get
        Set(value As Integer)
            If Not Me._cdBanco = value Then
                Me._cdBanco = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Integer
        Get
            Return Me._cdConta
        End Get
        Set(value As Integer)
            If Not Me._cdConta = value Then
                Me._cdConta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not Me._cdPessoaUsuaria = value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoSangria() As Integer
        Get
            Return Me._cdTipoSangria
        End Get
        Set(value As Integer)
            If Not Me._cdTipoSangria = value Then
                Me._cdTipoSangria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Strings are compared with VB's =, which treats Nothing and an empty string as equal, so
    ''' assigning "" over Nothing does not mark the object as changed.
    ''' </summary>
    Public Property DsIdentificacao() As String
        Get
            Return Me._dsIdentificacao
        End Get
        Set(value As String)
            If Not Me._dsIdentificacao = value Then
                Me._dsIdentificacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo() As Boolean
        Get
            Return Me._icAtivo
        End Get
        Set(value As Boolean)
            If Not Me._icAtivo = value Then
                Me._icAtivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExigirIdentificacao() As Boolean
        Get
            Return Me._icExigirIdentificacao
        End Get
        Set(value As Boolean)
            If Not Me._icExigirIdentificacao = value Then
                Me._icExigirIdentificacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoCheque() As Boolean
        Get
            Return Me._icPermitidoCheque
        End Get
        Set(value As Boolean)
            If Not Me._icPermitidoCheque = value Then
                Me._icPermitidoCheque = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoEspecie() As Boolean
        Get
            Return Me._icPermitidoEspecie
        End Get
        Set(value As Boolean)
            If Not Me._icPermitidoEspecie = value Then
                Me._icPermitidoEspecie = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoRecebiveis() As Boolean
        Get
            Return Me._icPermitidoRecebiveis
        End Get
        Set(value As Boolean)
            If Not Me._icPermitidoRecebiveis = value Then
                Me._icPermitidoRecebiveis = value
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

    Public Property NmTipoSangria() As String
        Get
            Return Me._nmTipoSangria
        End Get
        Set(value As String)
            If Not Me._nmTipoSangria = value Then
                Me._nmTipoSangria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDestinoValoresEmEspecie() As Integer
        Get
            Return Me._noDestinoValoresEmEspecie
        End Get
        Set(value As Integer)
            If Not Me._noDestinoValoresEmEspecie = value Then
                Me._noDestinoValoresEmEspecie = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo para verificação de conflitos durante o processo de sincronização
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            ' The checksum is written without touching _icFoiAtualizado, so loading or changing it
            ' never marks the object as changed.
            Me._noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Campo para definir se o objeto é apenas consultado ou se pode ter seus valores alterados
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            ' This mode is not loaded from the database; _salvar reads it to choose between
            ' insert, update and an existence check.
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Campo para "marcar" o registro como sincronizando
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            ' While this is True, _validar returns at once.
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Método para definir os valores padrão do objeto
    ''' </summary>
    Public Sub Limpar()

        ' Fields are reset directly rather than through the setters, so _icFoiAtualizado keeps its
        ' value; NoEdicaoObjeto, IcSincronizando and the database handle are left as they are.
        Me._cdAgencia = 0
        Me._cdBanco = 0
        Me._cdConta = 0
        Me._cdPessoaUsuaria = 0
        Me._cdTipoSangria = 0
        Me._dsIdentificacao = String.Empty
        Me._icAtivo = False
        Me._icExigirIdentificacao = False
        Me._icPermitidoCheque = False
        Me._icPermitidoEspecie = False
        Me._icPermitidoRecebiveis = False
        Me._icSincronizado = False
        Me._nmTipoSangria = String.Empty
        Me._noDestinoValoresEmEspecie = 0
        Me._noCheckSum = 0


    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar; Limpar does not clear it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function


    ''' <summary>
    ''' Later DAL calls use the new handle, and so do clones made afterwards, because _clonarObjeto
    ''' reads BDados.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Método para retornar o objeto intenamente sem validações
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero. For example, CdPessoaUsuaria 5 with CdTipoSangria 0
        ' throws here, before any DAL is created.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdTipoSangria = 0 Then
            Throw New Exception("Erro na consulta da TipoSangria, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim dr As DbDataReader = Nothing
        Try
            ' The search key comes from the current fields; the trailing "" and -1 arguments are
            ' the same on every lookup.
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoSangria, "", -1)

            ' Only the first row is read. If no row matches, every field keeps its current value
            ' and no error is raised.
            If dr.Read() Then

                ' Every column below follows the same rule. DBNull becomes 0, False or an empty
                ' string; any other value is cast with CType, which throws if it cannot be
                ' converted.
                If Not dr("Cd_Agencia") Is DBNull.Value Then
                    Me.CdAgencia = CType(dr("Cd_Agencia"), Integer)
                Else
                    Me.CdAgencia = 0
                End If

                If Not dr("Cd_Banco") Is DBNull.Value Then
                    Me.CdBanco = CType(dr("Cd_Banco"), Integer)
                Else
                    Me.CdBanco = 0
                End If

                If Not dr("Cd_Conta") Is DBNull.Value Then
                    Me.CdConta = CType(dr("Cd_Conta"), Integer)
                Else
                    Me.CdConta = 0
                End If

                ' The key columns are also written back through the setters, so they mark the
                ' object only if the stored key differs from the one searched.
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not dr("Cd_TipoSangria") Is DBNull.Value Then
                    Me.CdTipoSangria = CType(dr("Cd_TipoSangria"), Integer)
                Else
                    Me.CdTipoSangria = 0
                End If

                If Not dr("Ds_Identificacao") Is DBNull.Value Then
                    Me.DsIdentificacao = CType(dr("Ds_Identificacao"), String)
                Else
                    Me.DsIdentificacao = String.Empty
                End If

                If Not dr("Ic_Ativo") Is DBNull.Value Then
                    Me.IcAtivo = CType(dr("Ic_Ativo"), Boolean)
                Else
                    Me.IcAtivo = False
                End If

                If Not dr("Ic_ExigirIdentificacao") Is DBNull.Value Then
                    Me.IcExigirIdentificacao = CType(dr("Ic_ExigirIdentificacao"), Boolean)
                Else
                    Me.IcExigirIdentificacao = False
                End If

                If Not dr("Ic_PermitidoCheque") Is DBNull.Value Then
                    Me.IcPermitidoCheque = CType(dr("Ic_PermitidoCheque"), Boolean)
                Else
                    Me.IcPermitidoCheque = False
                End If

                If Not dr("Ic_PermitidoEspecie") Is DBNull.Value Then
                    Me.IcPermitidoEspecie = CType(dr("Ic_PermitidoEspecie"), Boolean)
                Else
                    Me.IcPermitidoEspecie = False
                End If

                If Not dr("Ic_PermitidoRecebiveis") Is DBNull.Value Then
                    Me.IcPermitidoRecebiveis = CType(dr("Ic_PermitidoRecebiveis"), Boolean)
                Else
                    Me.IcPermitidoRecebiveis = False
                End If

                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If Not dr("Nm_TipoSangria") Is DBNull.Value Then
                    Me.NmTipoSangria = CType(dr("Nm_TipoSangria"), String)
                Else
                    Me.NmTipoSangria = String.Empty
                End If

                If Not dr("No_DestinoValoresEmEspecie") Is DBNull.Value Then
                    Me.NoDestinoValoresEmEspecie = CType(dr("No_DestinoValoresEmEspecie"), Integer)
                Else
                    Me.NoDestinoValoresEmEspecie = 0
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The assignments above went through the setters and may have raised the changed flag.
            ' Clearing it here makes a freshly loaded object report FoiAtualizado as False, even
            ' when no row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            ' The failure is passed on to the caller. Finally still closes the reader on both
            ' paths, and skips the close when the DAL call failed before returning one.
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Método para salvar os dados do objeto, determinando automaticamente se é alteração ou inclusão
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Padrao always inserts and Alteracao always updates, without asking the database
            ' whether the row exists.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Padrao Then
                'Registra uma nova instância do objeto
                Me._incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                ' For any other mode, the DAL is asked whether the key pair is already stored. For
                ' example, with key (5, 3) present the object is updated; otherwise it is
                ' inserted.
                Dim dalTemp As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL()
                If dalTemp._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoSangria) Then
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
    ''' Método para registrar uma nova instância do objeto
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
            ' _validar runs before the DAL insert, and the object is inserted with the key it
            ' already holds; no identifier is fetched here.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método para atualizar o objeto
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
            ' The DAL update is skipped when the stored row already matches this object, so an
            ' unchanged record causes no write.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método para apagar um object do banco de dados
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
            ' Deletes by the key pair alone; the other field values play no part.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoSangria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries this object's key, so _consultar replaces the clone's fields with the
        ' stored row and leaves this object untouched. If no row is stored, the clone keeps the
        ' copied values and no change is reported. A zero key part makes _consultar throw.
        Dim registroAtual As TipoSangriaBO = Me._clonarObjeto
        registroAtual._consultar()
        Return Not Me._objetoEIgual(registroAtual)
    End Function

    Friend Function _clonarObjeto() As TipoSangriaBO
        ' Copies exactly the fields that _objetoEIgual compares; NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied.
        Dim clone As New TipoSangriaBO(Me.BDados)
        With clone
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdConta = Me.CdConta
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoSangria = Me.CdTipoSangria
            .DsIdentificacao = Me.DsIdentificacao
            .IcAtivo = Me.IcAtivo
            .IcExigirIdentificacao = Me.IcExigirIdentificacao
            .IcPermitidoCheque = Me.IcPermitidoCheque
            .IcPermitidoEspecie = Me.IcPermitidoEspecie
            .IcPermitidoRecebiveis = Me.IcPermitidoRecebiveis
            .IcSincronizado = Me.IcSincronizado
            .NmTipoSangria = Me.NmTipoSangria
            .NoDestinoValoresEmEspecie = Me.NoDestinoValoresEmEspecie
        End With
        Return clone
    End Function

    Friend Function _objetoEIgual(TipoSangriaBO As TipoSangriaBO) As Boolean
        With TipoSangriaBO
            ' Checks stop at the first field that differs. For example, a stored name "A" against
            ' a local name "B" returns False at the NmTipoSangria test. NoCheckSum is not
            ' compared, so a row that differs only in its checksum counts as equal.
            If Not .CdAgencia = CdAgencia Then
                Return False
            ElseIf Not .CdBanco = CdBanco Then
                Return False
            ElseIf Not .CdConta = CdConta Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoSangria = CdTipoSangria Then
                Return False
            ElseIf Not .DsIdentificacao = DsIdentificacao Then
                Return False
            ElseIf Not .IcAtivo = IcAtivo Then
                Return False
            ElseIf Not .IcExigirIdentificacao = IcExigirIdentificacao Then
                Return False
            ElseIf Not .IcPermitidoCheque = IcPermitidoCheque Then
                Return False
            ElseIf Not .IcPermitidoEspecie = IcPermitidoEspecie Then
                Return False
            ElseIf Not .IcPermitidoRecebiveis = IcPermitidoRecebiveis Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NmTipoSangria = NmTipoSangria Then
                Return False
            ElseIf Not .NoDestinoValoresEmEspecie = NoDestinoValoresEmEspecie Then
                Return False
            Else
                Return True
            End If
        End With
    End Function


    Private Function _consultarIdentificadorTipoSangria(ByRef dal As ITipoSangriaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim listExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim isValido As Boolean = False
        ' Returns before any checks while the object is marked as synchronizing.
        If Me.IcSincronizando Then Exit Sub


        If isValido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoSangria.ToString), Nothing, listExceptionValidacao)
        End If
    End Sub

End Class
