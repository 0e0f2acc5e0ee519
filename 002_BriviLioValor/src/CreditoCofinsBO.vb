' Holds one credit record identified by five keys: the user, the calculation year and month, and
' the credit year and month. The record moves to and from storage through an ICreditoCofinsDAL
' that FabricaDeDados builds anew for each operation. Setters raise a changed flag only when a
' value really differs, and _consultar loads a row and then clears that flag. _salvar chooses
' insert or update from NoEdicaoObjeto, or by asking the DAL whether the key exists. Updates first
' reload a clone and compare it field by field, so an unchanged row is never rewritten. Every DAL
' call receives the BancoDeDados handle.
Imports System.Data.Common
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador

Public Class CreditoCofinsBO

    ''' <summary>
    ''' CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao and NoMesCredito together form
    ''' the key passed to the DAL's _consultar, _existe and _excluir.
    ''' </summary>
    Private _cdPessoaUsuaria As Int32
    Private _icSincronizado As Boolean
    Private _noAnoApuracao As Int32
    Private _noAnoCredito As Int32
    Private _noMesApuracao As Int32
    Private _noMesCredito As Int32
    Private _vlCredito As Decimal
    Private _vlCreditoDisponivelParaUtilizacao As Decimal
    Private _vlCreditoExtemporaneo As Decimal
    Private _vlCreditoPeriodoFuturo As Decimal
    Private _vlCreditoUtilizadoEmPeriodosAnteriores As Decimal
    Private _vlCreditoUtilizadoNessePeriodo As Decimal
    ''' <summary>
    ''' Not part of change tracking: its setter leaves _icFoiAtualizado alone, and neither the clone
    ''' nor the equality check looks at it.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Read by _salvar to choose insert or update; any value other than Inclusao or Alteracao makes
    ''' _salvar ask storage instead.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once without running any checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BriviLio.Valor.Comum.BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new instance reports no change until a
    ''' tracked setter receives a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' The handle is stored as given and is the same one passed to every DAL call and to clones
    ''' made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        MyBase.New()
        _BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(ByVal Value As Int32)
            ' Assigning the current value again does not mark the object as changed; for example,
            ' setting 5 when the field already holds 5 leaves FoiAtualizado unchanged.
            If Not (_cdPessoaUsuaria = Value) Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get

        Set(ByVal Value As Boolean)
            If Not (_icSincronizado = Value) Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAnoApuracao() As Int32
        Get
            Return _noAnoApuracao
        End Get

        Set(ByVal Value As Int32)
            If Not (_noAnoApuracao = Value) Then
                _noAnoApuracao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAnoCredito() As Int32
        Get
            Return _noAnoCredito
        End Get

        Set(ByVal Value As Int32)
            If Not (_noAnoCredito = Value) Then
                _noAnoCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMesApuracao() As Int32
        Get
            Return _noMesApuracao
        End Get

        Set(ByVal Value As Int32)
            If Not (_noMesApuracao = Value) Then
                _noMesApuracao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMesCredito() As Int32
        Get
            Return _noMesCredito
        End Get

        Set(ByVal Value As Int32)
            If Not (_noMesCredito = Value) Then
                _noMesCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredito() As Decimal
        Get
            Return _vlCredito
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCredito = Value) Then
                _vlCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoDisponivelParaUtilizacao() As Decimal
        Get
            Return _vlCreditoDisponivelParaUtilizacao
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCreditoDisponivelParaUtilizacao = Value) Then
                _vlCreditoDisponivelParaUtilizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoExtemporaneo() As Decimal
        Get
            Return _vlCreditoExtemporaneo
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCreditoExtemporaneo = Value) Then
                _vlCreditoExtemporaneo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoPeriodoFuturo() As Decimal
        Get
            Return _vlCreditoPeriodoFuturo
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCreditoPeriodoFuturo = Value) Then
                _vlCreditoPeriodoFuturo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoEmPeriodosAnteriores() As Decimal
        Get
            Return _vlCreditoUtilizadoEmPeriodosAnteriores
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCreditoUtilizadoEmPeriodosAnteriores = Value) Then
                _vlCreditoUtilizadoEmPeriodosAnteriores = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoNessePeriodo() As Decimal
        Get
            Return _vlCreditoUtilizadoNessePeriodo
        End Get

        Set(ByVal Value As Decimal)
            If Not (_vlCreditoUtilizadoNessePeriodo = Value) Then
                _vlCreditoUtilizadoNessePeriodo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the next two never touch _icFoiAtualizado, so loading or setting the
    ''' checksum, edit mode or sync state never counts as a change.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get

        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return _BDados
        End Get

    End Property

    ''' <summary>
    ''' Writes the fields directly, so no setter runs and _icFoiAtualizado keeps whatever value it
    ''' had; NoEdicaoObjeto, IcSincronizando and the database handle are also kept.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = Nothing
        _noAnoApuracao = 0
        _noAnoCredito = 0
        _noMesApuracao = 0
        _noMesCredito = 0
        _vlCredito = 0
        _vlCreditoDisponivelParaUtilizacao = 0
        _vlCreditoExtemporaneo = 0
        _vlCreditoPeriodoFuturo = 0
        _vlCreditoUtilizadoEmPeriodosAnteriores = 0
        _vlCreditoUtilizadoNessePeriodo = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' successful _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle that later DAL calls and clones use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for the current five-part key into this object through the setters,
    ''' then resets the changed flag.
    ''' </summary>
    Friend Sub _consultar()

        ' Nothing for an Int32 is 0, so each pair of tests comes down to one rule: all five key
        ' fields must be nonzero. For example, NoMesCredito = 0 throws before any DAL is created.
        If (Me.CdPessoaUsuaria = Nothing) OrElse (Me.CdPessoaUsuaria = 0) OrElse _
           (Me.NoAnoApuracao = Nothing) OrElse (Me.NoAnoApuracao = 0) OrElse _
           (Me.NoAnoCredito = Nothing) OrElse (Me.NoAnoCredito = 0) OrElse _
           (Me.NoMesApuracao = Nothing) OrElse (Me.NoMesApuracao = 0) OrElse _
           (Me.NoMesCredito = Nothing) OrElse (Me.NoMesCredito = 0) Then
            Throw New Exception("Erro na consulta da CreditoCofins, não foi informado o código para pesquisa")
        End If

        Dim CreditoCofinsDAL As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()

        Dim objDBD As DbDataReader = Nothing
        Try
            objDBD = CreditoCofinsDAL._consultar(BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

            ' Only the first row is read. When no row matches, every property keeps its current
            ' value, but the changed flag is still cleared below.
            If objDBD.Read Then
                ' DBNull columns become Nothing, which is 0 for the numeric fields and False for
                ' IcSincronizado.
                If Not (objDBD("Cd_PessoaUsuaria")) Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = objDBD("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not (objDBD("Ic_Sincronizado")) Is System.DBNull.Value Then
                    Me.IcSincronizado = objDBD("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not (objDBD("No_AnoApuracao")) Is System.DBNull.Value Then
                    Me.NoAnoApuracao = objDBD("No_AnoApuracao")
                Else
                    Me.NoAnoApuracao = Nothing
                End If
                If Not (objDBD("No_AnoCredito")) Is System.DBNull.Value Then
                    Me.NoAnoCredito = objDBD("No_AnoCredito")
                Else
                    Me.NoAnoCredito = Nothing
                End If
                If Not (objDBD("No_MesApuracao")) Is System.DBNull.Value Then
                    Me.NoMesApuracao = objDBD("No_MesApuracao")
                Else
                    Me.NoMesApuracao = Nothing
                End If
                If Not (objDBD("No_MesCredito")) Is System.DBNull.Value Then
                    Me.NoMesCredito = objDBD("No_MesCredito")
                Else
                    Me.NoMesCredito = Nothing
                End If
                If Not (objDBD("Vl_Credito")) Is System.DBNull.Value Then
                    Me.VlCredito = objDBD("Vl_Credito")
                Else
                    Me.VlCredito = Nothing
                End If
                If Not (objDBD("Vl_CreditoDisponivelParaUtilizacao")) Is System.DBNull.Value Then
                    Me.VlCreditoDisponivelParaUtilizacao = objDBD("Vl_CreditoDisponivelParaUtilizacao")
                Else
                    Me.VlCreditoDisponivelParaUtilizacao = Nothing
                End If
                If Not (objDBD("Vl_CreditoExtemporaneo")) Is System.DBNull.Value Then
                    Me.VlCreditoExtemporaneo = objDBD("Vl_CreditoExtemporaneo")
                Else
                    Me.VlCreditoExtemporaneo = Nothing
                End If
                If Not (objDBD("Vl_CreditoPeriodoFuturo")) Is System.DBNull.Value Then
                    Me.VlCreditoPeriodoFuturo = objDBD("Vl_CreditoPeriodoFuturo")
                Else
                    Me.VlCreditoPeriodoFuturo = Nothing
                End If
                If Not (objDBD("Vl_CreditoUtilizadoEmPeriodosAnteriores")) Is System.DBNull.Value Then
                    Me.VlCreditoUtilizadoEmPeriodosAnteriores = objDBD("Vl_CreditoUtilizadoEmPeriodosAnteriores")
                Else
                    Me.VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                End If
                If Not (objDBD("Vl_CreditoUtilizadoNessePeriodo")) Is System.DBNull.Value Then
                    Me.VlCreditoUtilizadoNessePeriodo = objDBD("Vl_CreditoUtilizadoNessePeriodo")
                Else
                    Me.VlCreditoUtilizadoNessePeriodo = Nothing
                End If
                If Not (objDBD("No_CheckSum")) Is System.DBNull.Value Then
                    Me.NoCheckSum = objDBD("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Runs after the setters above, so a fresh load never counts as a user change, even
            ' though assigning the stored values may have set the flag.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally

            ' Closes the reader on success or failure; if the DAL call itself threw, objDBD is
            ' still Nothing and nothing is closed.
            If Not objDBD Is Nothing Then objDBD.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Insert or update dispatcher. An explicit edit mode wins; otherwise the DAL's _existe check
    ''' on the five-part key decides. A matching row leads to _alterar, and no match leads to
    ''' _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim CreditoCofinsDAL As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()

                If (CreditoCofinsDAL._existe(BDados, Me.CdPessoaUsuaria, Me.NoAnoApuracao, Me.NoAnoCredito, Me.NoMesApuracao, Me.NoMesCredito)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Validates first, then hands the whole object to the DAL, so the validation rules apply
    ''' before any insert.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim CreditoCofinsDAL As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()

            _validar()

            CreditoCofinsDAL._incluir(BDados, Me)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' The DAL update is skipped when the stored row already equals this object. Validation still
    ''' runs either way, so a no-op save can still throw.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            ' verifica se os dados foram modificados para atualizar-los
            Dim CreditoCofinsDAL As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()
            If (_registroFoiAlterado) Then
                CreditoCofinsDAL._alterar(BDados, Me)
            End If
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim CreditoCofinsDAL As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()

            ' Deletes by key only; none of the value fields are consulted.
            CreditoCofinsDAL._excluir(BDados, Me.CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy from storage and compares it with this object. If the stored VlCredito is 100
    ''' and this object holds 120, the copy is overwritten with 100 and the result is True. If no
    ''' stored row exists, the copy keeps this object's values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A clone is used so the reload does not overwrite this object's pending values.
        Dim CreditoCofinsBO As CreditoCofinsBO = _clonarObjeto()
        CreditoCofinsBO._consultar()

        Return Not (_objetoEIgual(CreditoCofinsBO))
    End Function

    ''' <summary>
    ''' Copies the five key fields and the seven value fields into a new instance that shares the
    ''' same database handle. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults
    ''' in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As CreditoCofinsBO
        Dim CreditoCofinsBO As CreditoCofinsBO = New CreditoCofinsBO(BDados)
        With CreditoCofinsBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoAnoApuracao = Me.NoAnoApuracao
            .NoAnoCredito = Me.NoAnoCredito
            .NoMesApuracao = Me.NoMesApuracao
            .NoMesCredito = Me.NoMesCredito
            .VlCredito = Me.VlCredito
            .VlCreditoDisponivelParaUtilizacao = Me.VlCreditoDisponivelParaUtilizacao
            .VlCreditoExtemporaneo = Me.VlCreditoExtemporaneo
            .VlCreditoPeriodoFuturo = Me.VlCreditoPeriodoFuturo
            .VlCreditoUtilizadoEmPeriodosAnteriores = Me.VlCreditoUtilizadoEmPeriodosAnteriores
            .VlCreditoUtilizadoNessePeriodo = Me.VlCreditoUtilizadoNessePeriodo
        End With

        Return CreditoCofinsBO
    End Function

    ''' <summary>
    ''' Stops at the first difference. It covers the same twelve fields that _clonarObjeto copies,
    ''' so the checksum and the edit and sync state never affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CreditoCofinsBO As CreditoCofinsBO) As Boolean
        With CreditoCofinsBO
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
            If Not (.IcSincronizado = Me.IcSincronizado) Then Return False
            If Not (.NoAnoApuracao = Me.NoAnoApuracao) Then Return False
            If Not (.NoAnoCredito = Me.NoAnoCredito) Then Return False
            If Not (.NoMesApuracao = Me.NoMesApuracao) Then Return False
            If Not (.NoMesCredito = Me.NoMesCredito) Then Return False
            If Not (.VlCredito = Me.VlCredito) Then Return False
            If Not (.VlCreditoDisponivelParaUtilizacao = Me.VlCreditoDisponivelParaUtilizacao) Then Return False
            If Not (.VlCreditoExtemporaneo = Me.VlCreditoExtemporaneo) Then Return False
            If Not (.VlCreditoPeriodoFuturo = Me.VlCreditoPeriodoFuturo) Then Return False
            If Not (.VlCreditoUtilizadoEmPeriodosAnteriores = Me.VlCreditoUtilizadoEmPeriodosAnteriores) Then Return False
            If Not (.VlCreditoUtilizadoNessePeriodo = Me.VlCreditoUtilizadoNessePeriodo) Then Return False

            Return True
        End With
    End Function

    ''' <summary>
    ''' Passes the shared handle to the given DAL and returns its identifier unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorCreditoCofins(ByRef dal As ICreditoCofinsDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Builds a DAL and a list for validation errors. The list would travel inside the
    ''' ErroValidacaoException thrown when existeErro is True.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ICreditoCofinsDAL = BriviLio.Valor.FabricaDeDados.FabricarCreditoCofinsDAL()
        Dim excecoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        ' The message includes CdPessoaUsuaria so that a failure can be traced back to the user
        ' whose record caused it.
        If (existeErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, excecoes)
        End If

    End Sub

End Class
