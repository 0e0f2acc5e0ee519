' Holds one sale type configuration row, keyed by a user code and a sale type code, and persists
' it through a DAL built by FabricaDeDados. Property setters flag only real changes. _consultar
' loads the first matching row and then clears that flag. _salvar chooses insert or update from
' NoEdicaoObjeto, or from a DAL existence check when the mode is neither. An insert with a zero
' sale type code first fetches a new code from the DAL. Updates run only when a clone reloaded
' from the database differs from this object; _incluir returns the code, and _alterar returns it
' after a write.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class TipoVendaBO

    '''<summary>
    ''' Dados do Usuário
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    '''<summary>
    ''' Código do tipo de venda 
    ''' </summary>
    '''<remarks>Se não informado, o sistema registra com o próximo número indice entre os Tipos de venda, digitados pelo usuário do Valor Caixa</remarks>
    Private _cdTipoVenda As Integer
    '''<summary>
    ''' Breve descrição
    ''' </summary>
    Private _dsTipoVenda As String
    Private _icAtivo As Boolean
    '''<summary>
    ''' Exigir cliente e CPF não nulo
    ''' </summary>
    Private _icExigirCliente As Boolean
    '''<summary>
    ''' Durante a venda, gerar nota fiscal
    ''' </summary>
    Private _icGerarNfNaVenda As Boolean
    '''<summary>
    ''' Registro foi ou não sincronizado com o Controle.exe, que distribui os registros das tabelas de configuração 
    ''' para os demais computadores.
    ''' </summary>
    Private _icSincronizado As Boolean
    '''<summary>
    ''' Forma padrão do recebimento da parcela, com boleto, em dinheiro, cartão de débito ou crédito, etc
    ''' </summary>
    Private _noFormaRecebimento As Integer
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
    ''' Database handle given to every DAL call; the clone used for change detection receives the
    ''' same handle.
    ''' </summary>
    Private _BDados As BancoDeDados

    '''<summary>
    ''' Campo para definir se o objeto já foi atualizado no banco, ou se a carga foi feita agora
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    ''' <summary>
    ''' TipoVendaBO
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Every tracked setter follows this pattern: an equal value leaves _icFoiAtualizado
            ' untouched, so only a real change marks the object.
            If Not Me._cdPessoaUsuaria = value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoVenda() As Integer
        Get
            Return Me._cdTipoVenda
        End Get
        Set(value As Integer)
            If Not Me._cdTipoVenda = value Then
                Me._cdTipoVenda = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoVenda() As String
        Get
            Return Me._dsTipoVenda
        End Get
        Set(value As String)
            ' VB's string = treats Nothing and "" as equal, so swapping one for the other does not
            ' mark the object.
            If Not Me._dsTipoVenda = value Then
                Me._dsTipoVenda = value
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

    Public Property IcExigirCliente() As Boolean
        Get
            Return Me._icExigirCliente
        End Get
        Set(value As Boolean)
            If Not Me._icExigirCliente = value Then
                Me._icExigirCliente = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGerarNfNaVenda() As Boolean
        Get
            Return Me._icGerarNfNaVenda
        End Get
        Set(value As Boolean)
            If Not Me._icGerarNfNaVenda = value Then
                Me._icGerarNfNaVenda = value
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

    Public Property NoFormaRecebimento() As Integer
        Get
            Return Me._noFormaRecebimento
        End Get
        Set(value As Integer)
            If Not Me._noFormaRecebimento = value Then
                Me._noFormaRecebimento = value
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
            ' The checksum is written without raising the changed flag, so loading it from the
            ' database never marks the object.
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
            ' This mode is not loaded from the database; _salvar reads it to pick insert, update
            ' or an existence check.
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

        ' Fields are reset directly, bypassing the setters, so the changed flag keeps its value.
        ' CdTipoRecebimento, NmTipoRecebimento, the edit mode and IcSincronizando are left as they
        ' are.
        Me._cdPessoaUsuaria = 0
        Me._cdTipoVenda = 0
        Me._dsTipoVenda = String.Empty
        Me._icAtivo = False
        Me._icExigirCliente = False
        Me._icGerarNfNaVenda = False
        Me._icSincronizado = False
        Me._noFormaRecebimento = 0
        Me._noCheckSum = 0


    End Sub

    ''' <summary>
    ''' True once a tracked setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function


    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Método para retornar o objeto intenamente sem validações
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero. For example, CdPessoaUsuaria 7 with CdTipoVenda 0
        ' throws here, before the DAL is built.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdTipoVenda = 0 Then
            Throw New Exception("Erro na consulta da TipoVenda, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
        Dim dr As DbDataReader = Nothing
        Try
            ' The key comes from the current fields; the three -1 values and SelectAux.DataReader
            ' are the same on every lookup.
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoVenda, -1, -1, -1, BriviLio.Valor.Comum.Enumerador.SelectAux.DataReader)

            ' Only the first row is read. With no match, the fields keep their current values and
            ' no error is raised.
            If dr.Read() Then

                ' Each column below maps DBNull to 0, False or an empty string; other values go
                ' through CType, which throws if the value cannot be converted.
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not dr("Cd_TipoVenda") Is DBNull.Value Then
                    Me.CdTipoVenda = CType(dr("Cd_TipoVenda"), Integer)
                Else
                    Me.CdTipoVenda = 0
                End If

                If Not dr("Ds_TipoVenda") Is DBNull.Value Then
                    Me.DsTipoVenda = CType(dr("Ds_TipoVenda"), String)
                Else
                    Me.DsTipoVenda = String.Empty
                End If

                If Not dr("Ic_Ativo") Is DBNull.Value Then
                    Me.IcAtivo = CType(dr("Ic_Ativo"), Boolean)
                Else
                    Me.IcAtivo = False
                End If

                If Not dr("Ic_ExigirCliente") Is DBNull.Value Then
                    Me.IcExigirCliente = CType(dr("Ic_ExigirCliente"), Boolean)
                Else
                    Me.IcExigirCliente = False
                End If

                If Not dr("Ic_GerarNfNaVenda") Is DBNull.Value Then
                    Me.IcGerarNfNaVenda = CType(dr("Ic_GerarNfNaVenda"), Boolean)
                Else
                    Me.IcGerarNfNaVenda = False
                End If

                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If Not dr("No_FormaRecebimento") Is DBNull.Value Then
                    Me.NoFormaRecebimento = CType(dr("No_FormaRecebimento"), Integer)
                Else
                    Me.NoFormaRecebimento = 0
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loading went through the setters and may have raised the changed flag. Clearing it
            ' here makes a just-loaded object report FoiAtualizado as False, even when no row
            ' matched.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            ' The error goes back to the caller. Finally still closes the reader, and skips the
            ' close when the DAL call failed before returning one.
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
            ' Padrao always inserts and Alteracao always updates, without checking what is stored.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Padrao Then
                'Registra uma nova instância do objeto
                Me._incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                ' For other modes, an existing key pair leads to an update and a missing one to an
                ' insert. For example, key (7, 2) present means _alterar.
                Dim dalTemp As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL()
                If dalTemp._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoVenda) Then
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
            Dim dal As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
            ' A zero code means none has been chosen yet, so the DAL supplies the next identifier.
            ' It is assigned through the setter, which marks the object as changed. A non-zero
            ' code is inserted as given.
            If Me.CdTipoVenda = 0 Then
                Me.CdTipoVenda = _consultarIdentificadorTipoVenda(dal)
            End If
            ' Validation runs after any generated code is assigned, so it and its error text see
            ' the final code.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' The code is returned so that the caller learns an identifier generated above.
        Return Me.CdTipoVenda
    End Function

    ''' <summary>
    ''' Método para atualizar o objeto
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
            ' The DAL update runs only when the reloaded row differs. Otherwise Exit Function
            ' leaves, and because _alterar declares no return type, the caller receives Nothing
            ' rather than the code.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only after a write, so the caller receives the code of the updated row.
        Return Me.CdTipoVenda
    End Function

    ''' <summary>
    ''' Método para apagar um object do banco de dados
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
            ' Deletes by the key pair only; the other fields are ignored.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoVenda)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone keeps this key, so _consultar overwrites only the clone with the stored row.
        ' If no row matches, the clone keeps the copied values and no change is reported.
        Dim registroAtual As TipoVendaBO = Me._clonarObjeto
        registroAtual._consultar()
        Return Not Me._objetoEIgual(registroAtual)
    End Function

    Friend Function _clonarObjeto() As TipoVendaBO
        ' Copies exactly the fields that _objetoEIgual compares; NoCheckSum, CdTipoRecebimento,
        ' NmTipoRecebimento and the edit mode are not copied.
        Dim clone As New TipoVendaBO(Me.BDados)
        With clone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoVenda = Me.CdTipoVenda
            .DsTipoVenda = Me.DsTipoVenda
            .IcAtivo = Me.IcAtivo
            .IcExigirCliente = Me.IcExigirCliente
            .IcGerarNfNaVenda = Me.IcGerarNfNaVenda
            .IcSincronizado = Me.IcSincronizado
            .NoFormaRecebimento = Me.NoFormaRecebimento
        End With
        Return clone
    End Function

    Friend Function _objetoEIgual(TipoVendaBO As TipoVendaBO) As Boolean
        With TipoVendaBO
            ' Checks stop at the first mismatch. For example, stored NoFormaRecebimento 1 against
            ' local 2 returns False at that test. NoCheckSum is not compared.
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoVenda = CdTipoVenda Then
                Return False
            ElseIf Not .DsTipoVenda = DsTipoVenda Then
                Return False
            ElseIf Not .IcAtivo = IcAtivo Then
                Return False
            ElseIf Not .IcExigirCliente = IcExigirCliente Then
                Return False
            ElseIf Not .IcGerarNfNaVenda = IcGerarNfNaVenda Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NoFormaRecebimento = NoFormaRecebimento Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Lets _incluir reuse the DAL instance it already created to obtain the next identifier.
    ''' </summary>
    Private Function _consultarIdentificadorTipoVenda(ByRef dal As ITipoVendaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private _cdTipoRecebimento As Integer
    Private _nmTipoRecebimento As String

    ''' <summary>
    ''' _consultar does not load this value or NmTipoRecebimento, and _objetoEIgual does not compare
    ''' them, so changing only these two does not make _alterar write.
    ''' </summary>
    Public Property CdTipoRecebimento() As Integer
        Get
            Return Me._cdTipoRecebimento
        End Get
        Set(value As Integer)
            If Not Me._cdTipoRecebimento = value Then
                Me._cdTipoRecebimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTipoRecebimento() As String
        Get
            Return Me._nmTipoRecebimento
        End Get
        Set(value As String)
            If Not Me._nmTipoRecebimento = value Then
                Me._nmTipoRecebimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private Sub _validar()
        Dim dal As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
        Dim listExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim isValido As Boolean = False
        ' Returns before any checks while the object is marked as synchronizing.
        If Me.IcSincronizando Then Exit Sub


        If isValido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoVenda.ToString), Nothing, listExceptionValidacao)
        End If
    End Sub

End Class
