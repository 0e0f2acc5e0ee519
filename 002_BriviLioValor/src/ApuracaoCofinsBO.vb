' Holds one record, keyed by CdPessoaUsuaria, NoAno and NoMes, together with a set of decimal
' amounts, and moves it to and from storage through the DAL that
' FabricaDeDados.FabricarApuracaoCofinsDAL returns. Each data setter raises a shared dirty flag
' only when the value really changes, and _consultar clears that flag after filling the object
' from a reader. _salvar chooses insert or update from NoEdicaoObjeto, and falls back to an
' existence query when neither applies; both paths run _validar before writing. An update is
' written only when _registroFoiAlterado re-reads a clone from the database and finds a field that
' differs. Every DAL call, and every clone, uses the BancoDeDados held by the object.
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Classes

''' <summary>
''' Instances can only be built inside the assembly because the constructor is Friend; the DAL's
''' _incluir and _alterar receive the whole object and read its properties.
''' </summary>
Public Class ApuracaoCofinsBO
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noAno As Integer
    Private _noMes As Integer
    Private _vlARecolher As Decimal
    Private _vlBCCreditoOperacoesPropriasComercializacao As Decimal
    Private _vlBCCreditoOperacoesPropriasDespesa As Decimal
    Private _vlBcDebitoOperacoesProprias As Decimal
    Private _vlCreditoOperacoesPropriasComercializacao As Decimal
    Private _vlCreditoOperacoesPropriasDespesa As Decimal
    Private _vlCreditoPeriodoAnterior As Decimal
    Private _vlCreditoPeriodoFuturo As Decimal
    Private _vlCreditoUtilizadoDePeriodoAnterior As Decimal
    Private _vlCreditoUtilizadoDessePeriodo As Decimal
    Private _vlDebitoOperacoesProprias As Decimal
    Private _vlOperacoesMonofasicas As Decimal
    Private _vlOperacoesSemIncidencia As Decimal
    ''' <summary>
    ''' Concurrency token that _validar compares with the stored value. Unlike the data fields,
    ''' setting it never raises the dirty flag, and _clonarObjeto and _objetoEIgual both leave it
    ''' out.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides which branch _salvar takes and whether _validar runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so no concurrency check and no required-field checks
    ''' run.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing gives a Boolean the value False. Any data setter that receives a different value
    ''' turns it True, and _consultar sets it back to False once loading ends.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Keeps the given BancoDeDados. DAL calls made by this object use this instance, and so do the
    ''' clones that _clonarObjeto builds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Property CdPessoaUsuaria() As Integer
        Set(value As Integer)
            ' Comparing before assigning keeps the dirty flag accurate: assigning 5 over an
            ' existing 5 leaves _icFoiAtualizado unchanged. Every data property down to
            ' VlOperacoesSemIncidencia follows this same pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdPessoaUsuaria
        End Get
    End Property
    Public Property IcSincronizado() As Boolean
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _icSincronizado
        End Get
    End Property
    Public Property NoAno() As Integer
        Set(value As Integer)
            If _noAno <> value Then
                _noAno = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _noAno
        End Get
    End Property
    Public Property NoMes() As Integer
        Set(value As Integer)
            If _noMes <> value Then
                _noMes = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _noMes
        End Get
    End Property
    Public Property VlARecolher() As Decimal
        Set(value As Decimal)
            If _vlARecolher <> value Then
                _vlARecolher = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlARecolher
        End Get
    End Property
    Public Property VlBCCreditoOperacoesPropriasComercializacao() As Decimal
        Set(value As Decimal)
            If _vlBCCreditoOperacoesPropriasComercializacao <> value Then
                _vlBCCreditoOperacoesPropriasComercializacao = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlBCCreditoOperacoesPropriasComercializacao
        End Get
    End Property
    Public Property VlBCCreditoOperacoesPropriasDespesa() As Decimal
        Set(value As Decimal)
            If _vlBCCreditoOperacoesPropriasDespesa <> value Then
                _vlBCCreditoOperacoesPropriasDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlBCCreditoOperacoesPropriasDespesa
        End Get
    End Property
    Public Property VlBcDebitoOperacoesProprias() As Decimal
        Set(value As Decimal)
            If _vlBcDebitoOperacoesProprias <> value Then
                _vlBcDebitoOperacoesProprias = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlBcDebitoOperacoesProprias
        End Get
    End Property
    Public Property VlCreditoOperacoesPropriasComercializacao() As Decimal
        Set(value As Decimal)
            If _vlCreditoOperacoesPropriasComercializacao <> value Then
                _vlCreditoOperacoesPropriasComercializacao = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoOperacoesPropriasComercializacao
        End Get
    End Property
    Public Property VlCreditoOperacoesPropriasDespesa() As Decimal
        Set(value As Decimal)
            If _vlCreditoOperacoesPropriasDespesa <> value Then
                _vlCreditoOperacoesPropriasDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoOperacoesPropriasDespesa
        End Get
    End Property
    Public Property VlCreditoPeriodoAnterior() As Decimal
        Set(value As Decimal)
            If _vlCreditoPeriodoAnterior <> value Then
                _vlCreditoPeriodoAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoPeriodoAnterior
        End Get
    End Property
    Public Property VlCreditoPeriodoFuturo() As Decimal
        Set(value As Decimal)
            If _vlCreditoPeriodoFuturo <> value Then
                _vlCreditoPeriodoFuturo = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoPeriodoFuturo
        End Get
    End Property
    Public Property VlCreditoUtilizadoDePeriodoAnterior() As Decimal
        Set(value As Decimal)
            If _vlCreditoUtilizadoDePeriodoAnterior <> value Then
                _vlCreditoUtilizadoDePeriodoAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoUtilizadoDePeriodoAnterior
        End Get
    End Property
    Public Property VlCreditoUtilizadoDessePeriodo() As Decimal
        Set(value As Decimal)
            If _vlCreditoUtilizadoDessePeriodo <> value Then
                _vlCreditoUtilizadoDessePeriodo = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlCreditoUtilizadoDessePeriodo
        End Get
    End Property
    Public Property VlDebitoOperacoesProprias() As Decimal
        Set(value As Decimal)
            If _vlDebitoOperacoesProprias <> value Then
                _vlDebitoOperacoesProprias = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlDebitoOperacoesProprias
        End Get
    End Property
    Public Property VlOperacoesMonofasicas() As Decimal
        Set(value As Decimal)
            If _vlOperacoesMonofasicas <> value Then
                _vlOperacoesMonofasicas = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlOperacoesMonofasicas
        End Get
    End Property
    Public Property VlOperacoesSemIncidencia() As Decimal
        Set(value As Decimal)
            If _vlOperacoesSemIncidencia <> value Then
                _vlOperacoesSemIncidencia = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlOperacoesSemIncidencia
        End Get
    End Property
    Public Property NoCheckSum() As Integer
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
        Get
            Return _noCheckSum
        End Get
    End Property
    Public Property NoEdicaoObjeto() As TipoEdicao
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
        Get
            Return _noEdicaoObjeto
        End Get
    End Property
    Public Property IcSincronizando() As Boolean
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
        Get
            Return _icSincronizando
        End Get
    End Property
    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to swap the instance after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Resets the key, the amounts and the checksum to 0 or False; assigning Nothing to a Decimal
    ''' or Boolean yields 0 or False. The dirty flag, NoEdicaoObjeto, IcSincronizando and the
    ''' database reference keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = Nothing
        _noAno = 0
        _noMes = 0
        _vlARecolher = Nothing
        _vlBCCreditoOperacoesPropriasComercializacao = Nothing
        _vlBCCreditoOperacoesPropriasDespesa = Nothing
        _vlBcDebitoOperacoesProprias = Nothing
        _vlCreditoOperacoesPropriasComercializacao = Nothing
        _vlCreditoOperacoesPropriasDespesa = Nothing
        _vlCreditoPeriodoAnterior = Nothing
        _vlCreditoPeriodoFuturo = Nothing
        _vlCreditoUtilizadoDePeriodoAnterior = Nothing
        _vlCreditoUtilizadoDessePeriodo = Nothing
        _vlDebitoOperacoesProprias = Nothing
        _vlOperacoesMonofasicas = Nothing
        _vlOperacoesSemIncidencia = Nothing
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True when a data property changed after construction or after the last _consultar. Limpar
    ''' does not clear it, so cleared values can still report True.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Later DAL calls use the new instance. Clones made earlier keep the reference they were built
    ''' with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Throws when any of the three key parts is zero. For example, with CdPessoaUsuaria 5,
        ' NoAno 0 and NoMes 3, the AndAlso gives False, Not makes it True, and the exception is
        ' raised before any database access.
        If Not (Me.CdPessoaUsuaria <> 0 AndAlso Me.NoAno <> 0) OrElse Me.NoMes = 0 Then Throw New Exception("Erro na consulta da ApuracaoCofins, não foi informado o código para pesquisa")
        Dim dal As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        Dim drApuracaoCofins As Common.DbDataReader = Nothing
        Try
            ' The query uses the current key values, so set all three keys before calling this
            ' method.
            drApuracaoCofins = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)
            ' Only the first row is read. When no row matches, every property keeps the value it
            ' had before the call.
            If drApuracaoCofins.Read Then
                ' Each column assigned through its property also raises the dirty flag, which is
                ' why the flag is cleared after the block. A DBNull column turns into 0, 0D or
                ' False, so a null in storage reads the same as a stored zero.
                If drApuracaoCofins("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = drApuracaoCofins("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If drApuracaoCofins("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = drApuracaoCofins("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If drApuracaoCofins("No_Ano") IsNot DBNull.Value Then Me.NoAno = drApuracaoCofins("No_Ano") Else Me.NoAno = Nothing
                If drApuracaoCofins("No_Mes") IsNot DBNull.Value Then Me.NoMes = drApuracaoCofins("No_Mes") Else Me.NoMes = Nothing
                If drApuracaoCofins("Vl_ARecolher") IsNot DBNull.Value Then Me.VlARecolher = drApuracaoCofins("Vl_ARecolher") Else Me.VlARecolher = Nothing
                If drApuracaoCofins("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then Me.VlBCCreditoOperacoesPropriasComercializacao = drApuracaoCofins("Vl_BCCreditoOperacoesPropriasComercializacao") Else Me.VlBCCreditoOperacoesPropriasComercializacao = Nothing
                If drApuracaoCofins("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then Me.VlBCCreditoOperacoesPropriasDespesa = drApuracaoCofins("Vl_BCCreditoOperacoesPropriasDespesa") Else Me.VlBCCreditoOperacoesPropriasDespesa = Nothing
                If drApuracaoCofins("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then Me.VlBcDebitoOperacoesProprias = drApuracaoCofins("Vl_BcDebitoOperacoesProprias") Else Me.VlBcDebitoOperacoesProprias = Nothing
                If drApuracaoCofins("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then Me.VlCreditoOperacoesPropriasComercializacao = drApuracaoCofins("Vl_CreditoOperacoesPropriasComercializacao") Else Me.VlCreditoOperacoesPropriasComercializacao = Nothing
                If drApuracaoCofins("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then Me.VlCreditoOperacoesPropriasDespesa = drApuracaoCofins("Vl_CreditoOperacoesPropriasDespesa") Else Me.VlCreditoOperacoesPropriasDespesa = Nothing
                If drApuracaoCofins("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then Me.VlCreditoPeriodoAnterior = drApuracaoCofins("Vl_CreditoPeriodoAnterior") Else Me.VlCreditoPeriodoAnterior = Nothing
                If drApuracaoCofins("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then Me.VlCreditoPeriodoFuturo = drApuracaoCofins("Vl_CreditoPeriodoFuturo") Else Me.VlCreditoPeriodoFuturo = Nothing
                If drApuracaoCofins("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then Me.VlCreditoUtilizadoDePeriodoAnterior = drApuracaoCofins("Vl_CreditoUtilizadoDePeriodoAnterior") Else Me.VlCreditoUtilizadoDePeriodoAnterior = Nothing
                If drApuracaoCofins("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then Me.VlCreditoUtilizadoDessePeriodo = drApuracaoCofins("Vl_CreditoUtilizadoDessePeriodo") Else Me.VlCreditoUtilizadoDessePeriodo = Nothing
                If drApuracaoCofins("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then Me.VlDebitoOperacoesProprias = drApuracaoCofins("Vl_DebitoOperacoesProprias") Else Me.VlDebitoOperacoesProprias = Nothing
                If drApuracaoCofins("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then Me.VlOperacoesMonofasicas = drApuracaoCofins("Vl_OperacoesMonofasicas") Else Me.VlOperacoesMonofasicas = Nothing
                If drApuracaoCofins("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then Me.VlOperacoesSemIncidencia = drApuracaoCofins("Vl_OperacoesSemIncidencia") Else Me.VlOperacoesSemIncidencia = Nothing
                ' Loading the stored checksum here lets a later _validar detect that the record
                ' changed after this read.
                If drApuracaoCofins("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = drApuracaoCofins("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If
            ' The flag is cleared even when no row was found, so FoiAtualizado returns False after
            ' any _consultar that does not throw.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in both cases, after a successful load and when reading throws.
            If drApuracaoCofins IsNot Nothing Then drApuracaoCofins.Close()
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Incluindo always inserts and Alterando always updates, with no existence query in
            ' either case.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
                Me._alterar()
            Else
                ' When the edit mode is neither value, the existence of the key decides the
                ' action. On this path NoEdicaoObjeto is not Alterando, so _validar skips the
                ' checksum comparison even when _alterar runs.
                If FabricaDeDados.FabricarApuracaoCofinsDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim dalApuracaoCofins As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL

            ' Validation runs before the DAL call, so a failed check throws and nothing is
            ' inserted.
            Me._validar()
            dalApuracaoCofins._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            ' Validation runs before the comparison. While the mode is Alterando, that includes
            ' the checksum query, so a record changed since it was loaded is rejected before any
            ' write.
            Me._validar()
            Dim dalApuracaoCofins As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL

            ' Skips the update when the stored row already holds the same values, which avoids a
            ' write that would change nothing.
            If Me._registroFoiAlterado Then
                dalApuracaoCofins._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dalApuracaoCofins As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
            ' Deletes by key only. Neither _validar nor the checksum comparison runs first.
            dalApuracaoCofins._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Works on a copy so that this object's values survive the re-read. For example, if this
    ''' object has VlARecolher 100 and storage holds 90, the clone reloads 90, _objetoEIgual returns
    ''' False, and the method returns True. If the key is missing from storage, the clone keeps the
    ''' copied values and the method returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ApuracaoCofinsBOConsulta As ApuracaoCofinsBO

        ApuracaoCofinsBOConsulta = Me._clonarObjeto
        ApuracaoCofinsBOConsulta._consultar()
        Return Not (Me._objetoEIgual(ApuracaoCofinsBOConsulta))
    End Function
    ''' <summary>
    ''' Copies the key and data values through the setters and shares this object's BDados.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, so the clone starts with
    ''' their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ApuracaoCofinsBO
        Dim ApuracaoCofinsBOClone As ApuracaoCofinsBO

        ApuracaoCofinsBOClone = New ApuracaoCofinsBO(Me.BDados)
        With ApuracaoCofinsBOClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoAno = Me.NoAno
            .NoMes = Me.NoMes
            .VlARecolher = Me.VlARecolher
            .VlBCCreditoOperacoesPropriasComercializacao = Me.VlBCCreditoOperacoesPropriasComercializacao
            .VlBCCreditoOperacoesPropriasDespesa = Me.VlBCCreditoOperacoesPropriasDespesa
            .VlBcDebitoOperacoesProprias = Me.VlBcDebitoOperacoesProprias
            .VlCreditoOperacoesPropriasComercializacao = Me.VlCreditoOperacoesPropriasComercializacao
            .VlCreditoOperacoesPropriasDespesa = Me.VlCreditoOperacoesPropriasDespesa
            .VlCreditoPeriodoAnterior = Me.VlCreditoPeriodoAnterior
            .VlCreditoPeriodoFuturo = Me.VlCreditoPeriodoFuturo
            .VlCreditoUtilizadoDePeriodoAnterior = Me.VlCreditoUtilizadoDePeriodoAnterior
            .VlCreditoUtilizadoDessePeriodo = Me.VlCreditoUtilizadoDessePeriodo
            .VlDebitoOperacoesProprias = Me.VlDebitoOperacoesProprias
            .VlOperacoesMonofasicas = Me.VlOperacoesMonofasicas
            .VlOperacoesSemIncidencia = Me.VlOperacoesSemIncidencia
        End With
        Return ApuracaoCofinsBOClone
    End Function
    ''' <summary>
    ''' Compares the key and data fields in order and returns False at the first mismatch.
    ''' NoCheckSum and the edit-state fields are ignored, so a clone with only a different checksum
    ''' still counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ApuracaoCofinsBO As ApuracaoCofinsBO) As Boolean
        With ApuracaoCofinsBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoAno = Me.NoAno Then Return False
            If Not .NoMes = Me.NoMes Then Return False
            If Not .VlARecolher = Me.VlARecolher Then Return False
            If Not .VlBCCreditoOperacoesPropriasComercializacao = Me.VlBCCreditoOperacoesPropriasComercializacao Then Return False
            If Not .VlBCCreditoOperacoesPropriasDespesa = Me.VlBCCreditoOperacoesPropriasDespesa Then Return False
            If Not .VlBcDebitoOperacoesProprias = Me.VlBcDebitoOperacoesProprias Then Return False
            If Not .VlCreditoOperacoesPropriasComercializacao = Me.VlCreditoOperacoesPropriasComercializacao Then Return False
            If Not .VlCreditoOperacoesPropriasDespesa = Me.VlCreditoOperacoesPropriasDespesa Then Return False
            If Not .VlCreditoPeriodoAnterior = Me.VlCreditoPeriodoAnterior Then Return False
            If Not .VlCreditoPeriodoFuturo = Me.VlCreditoPeriodoFuturo Then Return False
            If Not .VlCreditoUtilizadoDePeriodoAnterior = Me.VlCreditoUtilizadoDePeriodoAnterior Then Return False
            If Not .VlCreditoUtilizadoDessePeriodo = Me.VlCreditoUtilizadoDessePeriodo Then Return False
            If Not .VlDebitoOperacoesProprias = Me.VlDebitoOperacoesProprias Then Return False
            If Not .VlOperacoesMonofasicas = Me.VlOperacoesMonofasicas Then Return False
            If Not .VlOperacoesSemIncidencia = Me.VlOperacoesSemIncidencia Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Asks the DAL for an identifier, using this object's BDados.
    ''' </summary>
    Private Function _consultarIdentificadorApuracaoCofins(ByRef dal As IApuracaoCofinsDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim dalApuracaoCofins As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        Dim listaExceptionValidacao As New Generic.List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = False

        ' While IcSincronizando is True, every check below is skipped, including the required
        ' keys.
        If Me.IcSincronizando Then Exit Sub
        'Validação Concorrência
        If Me.NoEdicaoObjeto = TipoEdicao.Alterando AndAlso dalApuracaoCofins._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes) <> Me.NoCheckSum Then
            ' Added only while the mode is Alterando and the stored checksum for the key differs
            ' from the one loaded earlier. For example, a loaded value of 7 against a stored value
            ' of 8 adds this entry.
            listaExceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria ,NoAno ,NoMes", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            erroValidacao = True
        End If
        'Validação dos atributos não-nulos, que não possuem valor padrão e não são auto-incremento:
        If Me.CdPessoaUsuaria = Nothing Then
            ' Comparing an Integer with Nothing tests for 0, so a zero key counts as missing.
            ' Errors are collected, not thrown one by one, and then raised together in a single
            ' exception. A record with all three keys at zero therefore reports three entries
            ' under the message "Erro na validação da Apuração Cofins 0; 0; 0".
            listaExceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.NoAno = Nothing Then
            listaExceptionValidacao.Add(New ExceptionValidacaoVO("NoAno", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.NoMes = Nothing Then
            listaExceptionValidacao.Add(New ExceptionValidacaoVO("NoMes", "Obrigatório"))
            erroValidacao = True
        End If
        'Ao final, verificar se algum erro de validação ocorreu, e então interromper a execução:
        If erroValidacao Then Throw New ErroValidacaoException(String.Format("Erro na validação da Apuração Cofins {0}", Me.CdPessoaUsuaria.ToString & "; " & Me.NoAno.ToString & "; " & Me.NoMes.ToString), Nothing, listaExceptionValidacao)
    End Sub
End Class
