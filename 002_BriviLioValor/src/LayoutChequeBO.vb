''' <summary>
''' Descrição detalhada em 02/05/2013 às 08:32:01.
''' </summary>
Public Class LayoutChequeBO

#Region "PROPRIEDADES"

    ''' <summary>
    ''' Bank code that identifies the layout record. Every DAL call here uses it as the lookup key,
    ''' and _consultar refuses to run while it is 0.
    ''' </summary>
    Private _cdBanco As Integer
    Public Property CdBanco As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            ' A setter marks the object as changed only when the value actually differs. Assigning
            ' 3 over an existing 3 leaves _icFoiAtualizado untouched, so FoiAtualizado reports
            ' real edits only. The same pattern repeats in every positioning property below.
            If Not _cdBanco = value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sync flag persisted with the record. Unlike IcSincronizando, changing it counts as an edit
    ''' and is compared in _objetoEIgual.
    ''' </summary>
    Private _icSincronizado As Boolean
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The four QtCaracteres properties are plain Integer counts read from and written to the
    ''' Qt_Caracteres* columns. No range is enforced here, so negative or zero values pass through
    ''' to the DAL unchecked.
    ''' </summary>
    Private _qtCaracteresExtenso1 As Integer
    Public Property QtCaracteresExtenso1 As Integer
        Get
            Return _qtCaracteresExtenso1
        End Get
        Set(ByVal value As Integer)
            If Not _qtCaracteresExtenso1 = value Then
                _qtCaracteresExtenso1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtCaracteresExtenso2 As Integer
    Public Property QtCaracteresExtenso2 As Integer
        Get
            Return _qtCaracteresExtenso2
        End Get
        Set(ByVal value As Integer)
            If Not _qtCaracteresExtenso2 = value Then
                _qtCaracteresExtenso2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtCaracteresFavorecido As Integer
    Public Property QtCaracteresFavorecido As Integer
        Get
            Return _qtCaracteresFavorecido
        End Get
        Set(ByVal value As Integer)
            If Not _qtCaracteresFavorecido = value Then
                _qtCaracteresFavorecido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtCaracteresValor As Integer
    Public Property QtCaracteresValor As Integer
        Get
            Return _qtCaracteresValor
        End Get
        Set(ByVal value As Integer)
            If Not _qtCaracteresValor = value Then
                _qtCaracteresValor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The QtDistanciaEsquerda* and QtDistanciaTopo* properties are paired left and top offsets for
    ''' each printed element. Not every element has both: Ano, DiaMes, ExtensoMes and Localidade
    ''' have only a left offset, and Data has only a top offset.
    ''' </summary>
    Private _qtDistanciaEsquerdaAno As Integer
    Public Property QtDistanciaEsquerdaAno As Integer
        Get
            Return _qtDistanciaEsquerdaAno
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaAno = value Then
                _qtDistanciaEsquerdaAno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaDiaMes As Integer
    Public Property QtDistanciaEsquerdaDiaMes As Integer
        Get
            Return _qtDistanciaEsquerdaDiaMes
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaDiaMes = value Then
                _qtDistanciaEsquerdaDiaMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaExtenso1 As Integer
    Public Property QtDistanciaEsquerdaExtenso1 As Integer
        Get
            Return _qtDistanciaEsquerdaExtenso1
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaExtenso1 = value Then
                _qtDistanciaEsquerdaExtenso1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaExtenso2 As Integer
    Public Property QtDistanciaEsquerdaExtenso2 As Integer
        Get
            Return _qtDistanciaEsquerdaExtenso2
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaExtenso2 = value Then
                _qtDistanciaEsquerdaExtenso2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaExtensoMes As Integer
    Public Property QtDistanciaEsquerdaExtensoMes As Integer
        Get
            Return _qtDistanciaEsquerdaExtensoMes
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaExtensoMes = value Then
                _qtDistanciaEsquerdaExtensoMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaFavorecido As Integer
    Public Property QtDistanciaEsquerdaFavorecido As Integer
        Get
            Return _qtDistanciaEsquerdaFavorecido
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaFavorecido = value Then
                _qtDistanciaEsquerdaFavorecido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaIdentificacaoChequeEmitido As Integer
    Public Property QtDistanciaEsquerdaIdentificacaoChequeEmitido As Integer
        Get
            Return _qtDistanciaEsquerdaIdentificacaoChequeEmitido
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaIdentificacaoChequeEmitido = value Then
                _qtDistanciaEsquerdaIdentificacaoChequeEmitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaLocalidade As Integer
    Public Property QtDistanciaEsquerdaLocalidade As Integer
        Get
            Return _qtDistanciaEsquerdaLocalidade
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaLocalidade = value Then
                _qtDistanciaEsquerdaLocalidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaObservacao As Integer
    Public Property QtDistanciaEsquerdaObservacao As Integer
        Get
            Return _qtDistanciaEsquerdaObservacao
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaObservacao = value Then
                _qtDistanciaEsquerdaObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaEsquerdaValor As Integer
    Public Property QtDistanciaEsquerdaValor As Integer
        Get
            Return _qtDistanciaEsquerdaValor
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaValor = value Then
                _qtDistanciaEsquerdaValor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoData As Integer
    Public Property QtDistanciaTopoData As Integer
        Get
            Return _qtDistanciaTopoData
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoData = value Then
                _qtDistanciaTopoData = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoExtenso1 As Integer
    Public Property QtDistanciaTopoExtenso1 As Integer
        Get
            Return _qtDistanciaTopoExtenso1
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoExtenso1 = value Then
                _qtDistanciaTopoExtenso1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoExtenso2 As Integer
    Public Property QtDistanciaTopoExtenso2 As Integer
        Get
            Return _qtDistanciaTopoExtenso2
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoExtenso2 = value Then
                _qtDistanciaTopoExtenso2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoFavorecido As Integer
    Public Property QtDistanciaTopoFavorecido As Integer
        Get
            Return _qtDistanciaTopoFavorecido
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoFavorecido = value Then
                _qtDistanciaTopoFavorecido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoIdentificacaoChequeEmitido As Integer
    Public Property QtDistanciaTopoIdentificacaoChequeEmitido As Integer
        Get
            Return _qtDistanciaTopoIdentificacaoChequeEmitido
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoIdentificacaoChequeEmitido = value Then
                _qtDistanciaTopoIdentificacaoChequeEmitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoObservacao As Integer
    Public Property QtDistanciaTopoObservacao As Integer
        Get
            Return _qtDistanciaTopoObservacao
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoObservacao = value Then
                _qtDistanciaTopoObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtDistanciaTopoValor As Integer
    Public Property QtDistanciaTopoValor As Integer
        Get
            Return _qtDistanciaTopoValor
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoValor = value Then
                _qtDistanciaTopoValor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Concurrency token loaded by _consultar from No_CheckSum. Its setter does not mark the object
    ''' as changed. _validar compares it with the stored value before an Alterar save.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Edit mode that _salvar uses to choose between insert and update. _validar uses it to decide
    ''' whether the checksum test runs. It is not cleared by Limpar and not copied by _clonarObjeto.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor the required-code
    ''' check is applied. Setting it never marks the object as changed.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

#End Region

#Region "CONTROLE"


    ''' <summary>
    ''' Database context handed to every DAL call in this class. _clonarObjeto passes it on to the
    ''' copy, so a clone talks to the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Será utilizado como base para execução interna.
    ''' </summary>
    ''' <value>O objeto BancoDeDados em execução.</value>
    ''' <returns>O objeto BancoDeDados em execução.</returns>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag raised by the change-aware setters. In the code shown it is reset to False only
    ''' at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' The constructor is Friend, so instances can only be created inside this assembly. The
    ''' reference is only stored; ByRef has no further effect here because the parameter is never
    ''' reassigned.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Atribui valores padrões ao objeto LayoutCheque
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly rather than through the properties, so clearing does not
        ' raise the dirty flag. NoEdicaoObjeto, IcSincronizando and the connection are left as
        ' they are.
        _cdBanco = 0
        _icSincronizado = False
        _qtCaracteresExtenso1 = 0
        _qtCaracteresExtenso2 = 0
        _qtCaracteresFavorecido = 0
        _qtCaracteresValor = 0
        _qtDistanciaEsquerdaAno = 0
        _qtDistanciaEsquerdaDiaMes = 0
        _qtDistanciaEsquerdaExtenso1 = 0
        _qtDistanciaEsquerdaExtenso2 = 0
        _qtDistanciaEsquerdaExtensoMes = 0
        _qtDistanciaEsquerdaFavorecido = 0
        _qtDistanciaEsquerdaIdentificacaoChequeEmitido = 0
        _qtDistanciaEsquerdaLocalidade = 0
        _qtDistanciaEsquerdaObservacao = 0
        _qtDistanciaEsquerdaValor = 0
        _qtDistanciaTopoData = 0
        _qtDistanciaTopoExtenso1 = 0
        _qtDistanciaTopoExtenso2 = 0
        _qtDistanciaTopoFavorecido = 0
        _qtDistanciaTopoIdentificacaoChequeEmitido = 0
        _qtDistanciaTopoObservacao = 0
        _qtDistanciaTopoValor = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Informa se o objeto possui alterações. (Ainda não salvas ou sincronizadas)
    ''' </summary>
    ''' <remarks>Caso o objeto ainda não possui alterações retornará um False</remarks>
    Public Function FoiAtualizado() As Boolean
        ' Returns True after any property setter changed a value since construction or since the
        ' last successful _consultar. Saving does not reset it in the code shown.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Usado para trocar o BancoDeDados as serem utilizados no objeto.
    ''' (A ser utilizado em ambientes com multi-thread)
    ''' </summary>
    ''' <remarks>Caso seu sistema não possua multi-thread, NUNCA UTILIZE esse método.</remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Swaps only the context reference. Later DAL calls and any clone made afterwards use the
        ' new context, while clones made earlier keep the old one.
        _BDados = BDados
    End Sub


#End Region

#Region "CRUD"

    ''' <summary>
    ''' Loads the row for CdBanco into this instance. Assignments go through the public setters,
    ''' which raise the dirty flag along the way; the flag is then cleared at the end so a freshly
    ''' loaded object reads as unchanged.
    ''' </summary>
    Friend Sub _consultar()
        ' A zero code is rejected before any database access, because 0 is also the value a
        ' cleared object carries.
        If (Me.CdBanco = 0) Then Throw New Exception("Erro na consulta da LayoutCheque, não foi informado o código para pesquisa")
        Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
        Dim drLayoutCheque As IDataReader = Nothing
        Try
            ' The DAL returns an open reader. It must be closed in Finally, or the underlying
            ' connection stays busy for the next command on BDados.
            drLayoutCheque = dal._consultar(Me.BDados, Me.CdBanco)
            ' Only the first row is read. If no row matches, every field keeps its prior value,
            ' yet the dirty flag is still cleared below.
            If drLayoutCheque.Read Then
                ' Each column maps DBNull to 0 (or False for Ic_Sincronizado). A stored NULL is
                ' therefore indistinguishable from a stored zero once loaded. The value is
                ' converted implicitly from Object to the property type.
                If Not drLayoutCheque("Cd_Banco") Is DBNull.Value Then Me.CdBanco = drLayoutCheque("Cd_Banco") Else : Me.CdBanco = 0
                If Not drLayoutCheque("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = drLayoutCheque("Ic_Sincronizado") Else : Me.IcSincronizado = False
                If Not drLayoutCheque("Qt_CaracteresExtenso1") Is DBNull.Value Then Me.QtCaracteresExtenso1 = drLayoutCheque("Qt_CaracteresExtenso1") Else : Me.QtCaracteresExtenso1 = 0
                If Not drLayoutCheque("Qt_CaracteresExtenso2") Is DBNull.Value Then Me.QtCaracteresExtenso2 = drLayoutCheque("Qt_CaracteresExtenso2") Else : Me.QtCaracteresExtenso2 = 0
                If Not drLayoutCheque("Qt_CaracteresFavorecido") Is DBNull.Value Then Me.QtCaracteresFavorecido = drLayoutCheque("Qt_CaracteresFavorecido") Else : Me.QtCaracteresFavorecido = 0
                If Not drLayoutCheque("Qt_CaracteresValor") Is DBNull.Value Then Me.QtCaracteresValor = drLayoutCheque("Qt_CaracteresValor") Else : Me.QtCaracteresValor = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaAno") Is DBNull.Value Then Me.QtDistanciaEsquerdaAno = drLayoutCheque("Qt_DistanciaEsquerdaAno") Else : Me.QtDistanciaEsquerdaAno = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaDiaMes") Is DBNull.Value Then Me.QtDistanciaEsquerdaDiaMes = drLayoutCheque("Qt_DistanciaEsquerdaDiaMes") Else : Me.QtDistanciaEsquerdaDiaMes = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaExtenso1") Is DBNull.Value Then Me.QtDistanciaEsquerdaExtenso1 = drLayoutCheque("Qt_DistanciaEsquerdaExtenso1") Else : Me.QtDistanciaEsquerdaExtenso1 = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaExtenso2") Is DBNull.Value Then Me.QtDistanciaEsquerdaExtenso2 = drLayoutCheque("Qt_DistanciaEsquerdaExtenso2") Else : Me.QtDistanciaEsquerdaExtenso2 = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaExtensoMes") Is DBNull.Value Then Me.QtDistanciaEsquerdaExtensoMes = drLayoutCheque("Qt_DistanciaEsquerdaExtensoMes") Else : Me.QtDistanciaEsquerdaExtensoMes = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaFavorecido") Is DBNull.Value Then Me.QtDistanciaEsquerdaFavorecido = drLayoutCheque("Qt_DistanciaEsquerdaFavorecido") Else : Me.QtDistanciaEsquerdaFavorecido = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") Is DBNull.Value Then Me.QtDistanciaEsquerdaIdentificacaoChequeEmitido = drLayoutCheque("Qt_DistanciaEsquerdaIdentificacaoChequeEmitido") Else : Me.QtDistanciaEsquerdaIdentificacaoChequeEmitido = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaLocalidade") Is DBNull.Value Then Me.QtDistanciaEsquerdaLocalidade = drLayoutCheque("Qt_DistanciaEsquerdaLocalidade") Else : Me.QtDistanciaEsquerdaLocalidade = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaObservacao") Is DBNull.Value Then Me.QtDistanciaEsquerdaObservacao = drLayoutCheque("Qt_DistanciaEsquerdaObservacao") Else : Me.QtDistanciaEsquerdaObservacao = 0
                If Not drLayoutCheque("Qt_DistanciaEsquerdaValor") Is DBNull.Value Then Me.QtDistanciaEsquerdaValor = drLayoutCheque("Qt_DistanciaEsquerdaValor") Else : Me.QtDistanciaEsquerdaValor = 0
                If Not drLayoutCheque("Qt_DistanciaTopoData") Is DBNull.Value Then Me.QtDistanciaTopoData = drLayoutCheque("Qt_DistanciaTopoData") Else : Me.QtDistanciaTopoData = 0
                If Not drLayoutCheque("Qt_DistanciaTopoExtenso1") Is DBNull.Value Then Me.QtDistanciaTopoExtenso1 = drLayoutCheque("Qt_DistanciaTopoExtenso1") Else : Me.QtDistanciaTopoExtenso1 = 0
                If Not drLayoutCheque("Qt_DistanciaTopoExtenso2") Is DBNull.Value Then Me.QtDistanciaTopoExtenso2 = drLayoutCheque("Qt_DistanciaTopoExtenso2") Else : Me.QtDistanciaTopoExtenso2 = 0
                If Not drLayoutCheque("Qt_DistanciaTopoFavorecido") Is DBNull.Value Then Me.QtDistanciaTopoFavorecido = drLayoutCheque("Qt_DistanciaTopoFavorecido") Else : Me.QtDistanciaTopoFavorecido = 0
                If Not drLayoutCheque("Qt_DistanciaTopoIdentificacaoChequeEmitido") Is DBNull.Value Then Me.QtDistanciaTopoIdentificacaoChequeEmitido = drLayoutCheque("Qt_DistanciaTopoIdentificacaoChequeEmitido") Else : Me.QtDistanciaTopoIdentificacaoChequeEmitido = 0
                If Not drLayoutCheque("Qt_DistanciaTopoObservacao") Is DBNull.Value Then Me.QtDistanciaTopoObservacao = drLayoutCheque("Qt_DistanciaTopoObservacao") Else : Me.QtDistanciaTopoObservacao = 0
                If Not drLayoutCheque("Qt_DistanciaTopoValor") Is DBNull.Value Then Me.QtDistanciaTopoValor = drLayoutCheque("Qt_DistanciaTopoValor") Else : Me.QtDistanciaTopoValor = 0
                ' Loading No_CheckSum here is what lets a later Alterar save detect that someone
                ' else changed the row in between, by comparing it in _validar.
                If Not drLayoutCheque("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = drLayoutCheque("No_CheckSum") Else : Me.NoCheckSum = 0
            End If
            ' Runs even when no row was found, so FoiAtualizado returns False after a lookup that
            ' matched nothing.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is Nothing when the DAL call itself threw, so the check avoids a second
            ' exception masking the first.
            If Not drLayoutCheque Is Nothing Then
                drLayoutCheque.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Chooses insert or update. An explicit Incluir or Alterar mode is obeyed without asking the
    ''' database. Any other mode falls back to an existence check on CdBanco.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Call Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Call Me._alterar()
            Else
                ' Fallback path: for example, with CdBanco 341 already stored, _existe returns
                ' True and an update runs. Because NoEdicaoObjeto is not Alterar on this path,
                ' _validar skips the checksum comparison.
                Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
                If dal._existe(Me.BDados, Me.CdBanco) Then
                    Call Me._alterar()
                Else
                    Call Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validates first, so a zero CdBanco, or a stale checksum in Alterar mode, stops the insert
    ''' before the DAL is reached. The DAL receives the whole object and reads its properties
    ''' itself.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation precedes the change check, so a stale or invalid object fails even when nothing
    ''' would be written.
    ''' </summary>
    Friend Function _alterar()
        Try
            Call Me._validar()
            Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
            ' Costs an extra database read. The update is sent only when at least one of the
            ' compared fields differs from the stored row; otherwise the call completes without
            ' writing.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by CdBanco alone, with no validation, checksum test or existence check beforehand.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
            dal._excluir(Me.BDados, Me.CdBanco)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region

#Region "MÉTODOS INTERNOS"
    ''' <summary>
    ''' Builds a copy carrying this object's key and context, then reloads that copy from the
    ''' database. The copy then holds the stored values to compare against. If the row no longer
    ''' exists, the copy keeps the current values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is needed because _consultar overwrites every field of the instance it runs
        ' on. Querying on Me would discard the pending edits.
        Dim objAntigo As LayoutChequeBO = Me._clonarObjeto()
        objAntigo._consultar()
        ' Example: current QtDistanciaTopoValor is 12 and the stored value is 10. The reloaded
        ' copy holds 10, _objetoEIgual returns False at that field, and this returns True, so the
        ' update is sent.
        Return Not Me._objetoEIgual(objAntigo)
    End Function

    ''' <summary>
    ''' Copies the key, the sync flag and all 21 positioning counts through the setters. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied, so the clone starts with 0, the enum
    ''' default and False for them.
    ''' </summary>
    Friend Function _clonarObjeto() As LayoutChequeBO
        ' The new instance starts with the dirty flag off, but each differing assignment below
        ' raises it on the clone. This does not affect Me.
        Dim objClone As New LayoutChequeBO(Me.BDados)
        With objClone
            .CdBanco = Me.CdBanco
            .IcSincronizado = Me.IcSincronizado
            .QtCaracteresExtenso1 = Me.QtCaracteresExtenso1
            .QtCaracteresExtenso2 = Me.QtCaracteresExtenso2
            .QtCaracteresFavorecido = Me.QtCaracteresFavorecido
            .QtCaracteresValor = Me.QtCaracteresValor
            .QtDistanciaEsquerdaAno = Me.QtDistanciaEsquerdaAno
            .QtDistanciaEsquerdaDiaMes = Me.QtDistanciaEsquerdaDiaMes
            .QtDistanciaEsquerdaExtenso1 = Me.QtDistanciaEsquerdaExtenso1
            .QtDistanciaEsquerdaExtenso2 = Me.QtDistanciaEsquerdaExtenso2
            .QtDistanciaEsquerdaExtensoMes = Me.QtDistanciaEsquerdaExtensoMes
            .QtDistanciaEsquerdaFavorecido = Me.QtDistanciaEsquerdaFavorecido
            .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Me.QtDistanciaEsquerdaIdentificacaoChequeEmitido
            .QtDistanciaEsquerdaLocalidade = Me.QtDistanciaEsquerdaLocalidade
            .QtDistanciaEsquerdaObservacao = Me.QtDistanciaEsquerdaObservacao
            .QtDistanciaEsquerdaValor = Me.QtDistanciaEsquerdaValor
            .QtDistanciaTopoData = Me.QtDistanciaTopoData
            .QtDistanciaTopoExtenso1 = Me.QtDistanciaTopoExtenso1
            .QtDistanciaTopoExtenso2 = Me.QtDistanciaTopoExtenso2
            .QtDistanciaTopoFavorecido = Me.QtDistanciaTopoFavorecido
            .QtDistanciaTopoIdentificacaoChequeEmitido = Me.QtDistanciaTopoIdentificacaoChequeEmitido
            .QtDistanciaTopoObservacao = Me.QtDistanciaTopoObservacao
            .QtDistanciaTopoValor = Me.QtDistanciaTopoValor
        End With

        Return objClone
    End Function

    ''' <summary>
    ''' Compares 23 fields in order and stops at the first difference. NoCheckSum and the two
    ''' control fields are ignored, so a changed checksum alone never counts as a modification.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LayoutChequeBO As LayoutChequeBO) As Boolean
        With LayoutChequeBO
            ' The key is compared too. A clone reloaded under the same CdBanco always matches
            ' here, so in practice the decision rests on the other fields.
            If Not .CdBanco = Me.CdBanco Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .QtCaracteresExtenso1 = Me.QtCaracteresExtenso1 Then
                Return False
            ElseIf Not .QtCaracteresExtenso2 = Me.QtCaracteresExtenso2 Then
                Return False
            ElseIf Not .QtCaracteresFavorecido = Me.QtCaracteresFavorecido Then
                Return False
            ElseIf Not .QtCaracteresValor = Me.QtCaracteresValor Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaAno = Me.QtDistanciaEsquerdaAno Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaDiaMes = Me.QtDistanciaEsquerdaDiaMes Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaExtenso1 = Me.QtDistanciaEsquerdaExtenso1 Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaExtenso2 = Me.QtDistanciaEsquerdaExtenso2 Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaExtensoMes = Me.QtDistanciaEsquerdaExtensoMes Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaFavorecido = Me.QtDistanciaEsquerdaFavorecido Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaIdentificacaoChequeEmitido = Me.QtDistanciaEsquerdaIdentificacaoChequeEmitido Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaLocalidade = Me.QtDistanciaEsquerdaLocalidade Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaObservacao = Me.QtDistanciaEsquerdaObservacao Then
                Return False
            ElseIf Not .QtDistanciaEsquerdaValor = Me.QtDistanciaEsquerdaValor Then
                Return False
            ElseIf Not .QtDistanciaTopoData = Me.QtDistanciaTopoData Then
                Return False
            ElseIf Not .QtDistanciaTopoExtenso1 = Me.QtDistanciaTopoExtenso1 Then
                Return False
            ElseIf Not .QtDistanciaTopoExtenso2 = Me.QtDistanciaTopoExtenso2 Then
                Return False
            ElseIf Not .QtDistanciaTopoFavorecido = Me.QtDistanciaTopoFavorecido Then
                Return False
            ElseIf Not .QtDistanciaTopoIdentificacaoChequeEmitido = Me.QtDistanciaTopoIdentificacaoChequeEmitido Then
                Return False
            ElseIf Not .QtDistanciaTopoObservacao = Me.QtDistanciaTopoObservacao Then
                Return False
            ElseIf Not .QtDistanciaTopoValor = Me.QtDistanciaTopoValor Then
                Return False
            Else
                ' Reached only when all 23 compared values are equal.
                Return True
            End If
        End With
    End Function

#End Region

#Region "MÉTODOS PRIVADOS"

    ''' <summary>
    ''' Asks the DAL for an identifier using only the context, independent of any field of this
    ''' instance.
    ''' </summary>
    Private Function _consultarIdentificadorLayoutCheque(ByRef dal As ILayoutChequeDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failure into a list and throws once, so the caller sees all problems
    ''' together. Each entry names the field it concerns; here both possible entries are keyed to
    ''' CdBanco.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ILayoutChequeDAL = FabricaDeDados.FabricarLayoutChequeDAL()
        Dim listaErrosValidacao As New List(Of ExceptionValidacaoVO)
        Dim existeErros As Boolean = False
        ' Early exit for synchronization. The DAL instance above is created even though it goes
        ' unused on this path.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        Dim checkSumAtual As Integer
        ' The concurrency test runs only in explicit Alterar mode. Inserts and the _salvar
        ' fallback path skip it.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: the object was loaded when No_CheckSum was 5, and another save since then
            ' moved the stored value to 6. The mismatch is recorded and the update is refused.
            checkSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdBanco)
            If Not checkSumAtual = Me.NoCheckSum Then
                listaErrosValidacao.Add(New ExceptionValidacaoVO("CdBanco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErros = True
            End If
        End If
        ' Checked after the checksum test, so an object in Alterar mode with code 0 can report
        ' both errors in one exception.
        If Me.CdBanco = 0 Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório"))
            existeErros = True
        End If
        If existeErros Then
            ' The message embeds the code, for example "Erro na validação da LayoutCheque 0" when
            ' the code is missing. The list travels inside ErroValidacaoException with no inner
            ' exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da LayoutCheque {0}", Me.CdBanco.ToString), Nothing, listaErrosValidacao)
        End If
    End Sub


#End Region


End Class
