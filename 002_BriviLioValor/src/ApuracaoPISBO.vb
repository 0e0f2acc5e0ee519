' Holds one PIS apportionment record, keyed by user code, year and month, and moves it to and from
' storage through the data-access object built by FabricaDeDados. Property setters set a dirty
' flag whenever a value really changes, and _consultar clears that flag after it loads the stored
' row. _salvar picks insert or update from NoEdicaoObjeto, or from an existence query when the
' edit type is neither. Both paths run _validar first. An update is written only when a fresh copy
' read from the database differs from this object.
Imports BriviLio.Valor.Comum

Public Class ApuracaoPISBO

#Region "Atributos"

    ''' <summary>
    ''' First part of the record key, with _noAno and _noMes; a value of 0 counts as missing in
    ''' _consultar and _validar, because an Integer compared with Nothing is compared with 0.
    ''' </summary>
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
    ''' Row version read from storage; _validar compares it with the stored value before an update,
    ''' so it must come from a recent _consultar.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Edit type that decides the path in _salvar and whether _validar runs the checksum
    ''' comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum nor the required-key checks
    ''' run.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag set by the data setters on a real change and reset to False at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(ByVal value As Integer)
            ' Assigning the current value again leaves the dirty flag untouched; only a different
            ' value marks the object as changed. Every data setter follows the same pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get

        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAno() As Integer
        Get
            Return _noAno
        End Get

        Set(ByVal value As Integer)
            If _noAno <> value Then
                _noAno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMes() As Integer
        Get
            Return _noMes
        End Get

        Set(ByVal value As Integer)
            If _noMes <> value Then
                _noMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlARecolher() As Decimal
        Get
            Return _vlARecolher
        End Get

        Set(ByVal value As Decimal)
            If _vlARecolher <> value Then
                _vlARecolher = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBCCreditoOperacoesPropriasComercializacao() As Decimal
        Get
            Return _vlBCCreditoOperacoesPropriasComercializacao
        End Get

        Set(ByVal value As Decimal)
            If _vlBCCreditoOperacoesPropriasComercializacao <> value Then
                _vlBCCreditoOperacoesPropriasComercializacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBCCreditoOperacoesPropriasDespesa() As Decimal
        Get
            Return _vlBCCreditoOperacoesPropriasDespesa
        End Get

        Set(ByVal value As Decimal)
            If _vlBCCreditoOperacoesPropriasDespesa <> value Then
                _vlBCCreditoOperacoesPropriasDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBcDebitoOperacoesProprias() As Decimal
        Get
            Return _vlBcDebitoOperacoesProprias
        End Get

        Set(ByVal value As Decimal)
            If _vlBcDebitoOperacoesProprias <> value Then
                _vlBcDebitoOperacoesProprias = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoOperacoesPropriasComercializacao() As Decimal
        Get
            Return _vlCreditoOperacoesPropriasComercializacao
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoOperacoesPropriasComercializacao <> value Then
                _vlCreditoOperacoesPropriasComercializacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoOperacoesPropriasDespesa() As Decimal
        Get
            Return _vlCreditoOperacoesPropriasDespesa
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoOperacoesPropriasDespesa <> value Then
                _vlCreditoOperacoesPropriasDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoPeriodoAnterior() As Decimal
        Get
            Return _vlCreditoPeriodoAnterior
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoPeriodoAnterior <> value Then
                _vlCreditoPeriodoAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoPeriodoFuturo() As Decimal
        Get
            Return _vlCreditoPeriodoFuturo
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoPeriodoFuturo <> value Then
                _vlCreditoPeriodoFuturo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoDePeriodoAnterior() As Decimal
        Get
            Return _vlCreditoUtilizadoDePeriodoAnterior
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoUtilizadoDePeriodoAnterior <> value Then
                _vlCreditoUtilizadoDePeriodoAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoDessePeriodo() As Decimal
        Get
            Return _vlCreditoUtilizadoDessePeriodo
        End Get

        Set(ByVal value As Decimal)
            If _vlCreditoUtilizadoDessePeriodo <> value Then
                _vlCreditoUtilizadoDessePeriodo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDebitoOperacoesProprias() As Decimal
        Get
            Return _vlDebitoOperacoesProprias
        End Get

        Set(ByVal value As Decimal)
            If _vlDebitoOperacoesProprias <> value Then
                _vlDebitoOperacoesProprias = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlOperacoesMonofasicas() As Decimal
        Get
            Return _vlOperacoesMonofasicas
        End Get

        Set(ByVal value As Decimal)
            If _vlOperacoesMonofasicas <> value Then
                _vlOperacoesMonofasicas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlOperacoesSemIncidencia() As Decimal
        Get
            Return _vlOperacoesSemIncidencia
        End Get

        Set(ByVal value As Decimal)
            If _vlOperacoesSemIncidencia <> value Then
                _vlOperacoesSemIncidencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter and the next two do not touch the dirty flag, so
    ''' changing them alone never makes FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get

        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Connection handle passed to every data-access call; set only by the constructor or
    ''' DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Resets the key, the flag and every value field to zero or False through the fields, so no
    ''' setter runs; the dirty flag, edit type, sincronizando flag and BDados keep their values.
    ''' Assigning 0 to the Boolean field stores False.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = 0
        _noAno = 0
        _noMes = 0
        _vlARecolher = 0
        _vlBCCreditoOperacoesPropriasComercializacao = 0
        _vlBCCreditoOperacoesPropriasDespesa = 0
        _vlBcDebitoOperacoesProprias = 0
        _vlCreditoOperacoesPropriasComercializacao = 0
        _vlCreditoOperacoesPropriasDespesa = 0
        _vlCreditoPeriodoAnterior = 0
        _vlCreditoPeriodoFuturo = 0
        _vlCreditoUtilizadoDePeriodoAnterior = 0
        _vlCreditoUtilizadoDessePeriodo = 0
        _vlDebitoOperacoesProprias = 0
        _vlOperacoesMonofasicas = 0
        _vlOperacoesSemIncidencia = 0
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True once any data setter has stored a different value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
#End Region
    ''' <summary>
    ''' Friend, so outside this assembly instances come from other code; the clone in _clonarObjeto
    ''' shares the same BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Lets a caller point an existing object at another connection before a later query or save.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for the current key into this object through the property setters, then
    ''' clears the dirty flag.
    ''' </summary>
    Friend Sub _consultar()
        ' Integer keys compare with Nothing as 0, so a year or month of 0 stops the query here
        ' with an exception.
        If CdPessoaUsuaria = Nothing OrElse NoAno = Nothing OrElse NoMes = Nothing Then
            Throw New Exception("Erro na consulta da ApuracaoPIS, não foi informado o código para pesquisa")
        End If

        Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()
        Dim DRReader As Common.DbDataReader = Nothing

        Try
            ' The key values are passed to the data-access object, which returns an open reader;
            ' it is closed in the Finally block whether mapping succeeds or fails.
            DRReader = dao._consultar(BDados, CdPessoaUsuaria, NoAno, NoMes)

            ' Only the first row is read. If none is found, every property keeps its previous
            ' value, but the dirty flag is still cleared below.
            If DRReader.Read() Then
                ' A null database value maps to Nothing for the Integer and Boolean columns, which
                ' means 0 or False; the decimal columns below map null to 0 the same way.
                If DRReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(DRReader.Item("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If DRReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(DRReader.Item("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If

                If DRReader.Item("No_Ano") IsNot DBNull.Value Then
                    NoAno = CInt(DRReader.Item("No_Ano"))
                Else
                    NoAno = Nothing
                End If

                If DRReader.Item("No_Mes") IsNot DBNull.Value Then
                    NoMes = CInt(DRReader.Item("No_Mes"))
                Else
                    NoMes = Nothing
                End If

                If DRReader.Item("Vl_ARecolher") IsNot DBNull.Value Then
                    VlARecolher = CDec(DRReader.Item("Vl_ARecolher"))
                Else
                    VlARecolher = 0
                End If

                If DRReader.Item("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                    VlBCCreditoOperacoesPropriasComercializacao = CDec(DRReader.Item("Vl_BCCreditoOperacoesPropriasComercializacao"))
                Else
                    VlBCCreditoOperacoesPropriasComercializacao = 0
                End If

                If DRReader.Item("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                    VlBCCreditoOperacoesPropriasDespesa = CDec(DRReader.Item("Vl_BCCreditoOperacoesPropriasDespesa"))
                Else
                    VlBCCreditoOperacoesPropriasDespesa = 0
                End If

                If DRReader.Item("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then
                    VlBcDebitoOperacoesProprias = CDec(DRReader.Item("Vl_BcDebitoOperacoesProprias"))
                Else
                    VlBcDebitoOperacoesProprias = 0
                End If

                If DRReader.Item("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                    VlCreditoOperacoesPropriasComercializacao = CDec(DRReader.Item("Vl_CreditoOperacoesPropriasComercializacao"))
                Else
                    VlCreditoOperacoesPropriasComercializacao = 0
                End If

                If DRReader.Item("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                    VlCreditoOperacoesPropriasDespesa = CDec(DRReader.Item("Vl_CreditoOperacoesPropriasDespesa"))
                Else
                    VlCreditoOperacoesPropriasDespesa = 0
                End If

                If DRReader.Item("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then
                    VlCreditoPeriodoAnterior = CDec(DRReader.Item("Vl_CreditoPeriodoAnterior"))
                Else
                    VlCreditoPeriodoAnterior = 0
                End If

                If DRReader.Item("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                    VlCreditoPeriodoFuturo = CDec(DRReader.Item("Vl_CreditoPeriodoFuturo"))
                Else
                    VlCreditoPeriodoFuturo = 0
                End If

                If DRReader.Item("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then
                    VlCreditoUtilizadoDePeriodoAnterior = CDec(DRReader.Item("Vl_CreditoUtilizadoDePeriodoAnterior"))
                Else
                    VlCreditoUtilizadoDePeriodoAnterior = 0
                End If

                If DRReader.Item("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then
                    VlCreditoUtilizadoDessePeriodo = CDec(DRReader.Item("Vl_CreditoUtilizadoDessePeriodo"))
                Else
                    VlCreditoUtilizadoDessePeriodo = 0
                End If

                If DRReader.Item("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then
                    VlDebitoOperacoesProprias = CDec(DRReader.Item("Vl_DebitoOperacoesProprias"))
                Else
                    VlDebitoOperacoesProprias = 0
                End If

                If DRReader.Item("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then
                    VlOperacoesMonofasicas = CDec(DRReader.Item("Vl_OperacoesMonofasicas"))
                Else
                    VlOperacoesMonofasicas = 0
                End If

                If DRReader.Item("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then
                    VlOperacoesSemIncidencia = CDec(DRReader.Item("Vl_OperacoesSemIncidencia"))
                Else
                    VlOperacoesSemIncidencia = 0
                End If

                ' The checksum is loaded with the row so a later update can be checked against the
                ' stored version in _validar.
                If DRReader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(DRReader.Item("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' The setters above mark the object dirty while loading, so the flag is reset here to
            ' make a freshly loaded object report no changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader stays Nothing if the data-access call throws, so this check keeps Close
            ' from running on Nothing.
            If DRReader IsNot Nothing Then
                DRReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Chooses how to persist: an explicit Inclusao inserts, an explicit Alteracao updates, and any
    ''' other edit type asks storage whether the key exists and then updates or inserts.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                ' On this path the edit type is not Alteracao, so a following _alterar skips the
                ' checksum comparison in _validar.
                Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()
                If dao._existe(BDados, CdPessoaUsuaria, NoAno, NoMes) Then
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
    ''' Validates, then hands the whole object to the data-access insert; no value is assigned to
    ''' the function result.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()

            ' Runs before the insert, so a missing key throws ErroValidacaoException and nothing
            ' is written.
            Me._validar()

            dao._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only when the stored row differs from this object, which costs one
    ''' extra query per update.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()

            Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()
            ' If the stored row already matches all compared fields, no update statement is sent.
            If Me._registroFoiAlterado() Then
                dao._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key alone; no validation or checksum comparison runs before the delete.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()
            dao._excluir(BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored row for this key into a copy and reports whether any compared field differs
    ''' from this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is used so that _consultar overwrites the copy's fields, not the unsaved values
        ' held here.
        Dim boConsulta = Me._clonarObjeto()
        ' If no stored row is found, the copy keeps the copied values, compares equal and the
        ' method returns False.
        boConsulta._consultar()

        ' Example: VlARecolher is 150 here and 100 in storage; the copy is reloaded with 100, the
        ' comparison fails, and the method returns True.
        Return Not (Me._objetoEIgual(boConsulta))
    End Function

    ''' <summary>
    ''' Copies the key and the value fields through the setters onto a new object sharing BDados.
    ''' NoCheckSum, the edit type and the sincronizando flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ApuracaoPISBO
        Dim boClone As New ApuracaoPISBO(BDados)
        With boClone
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

        Return boClone
    End Function

    ''' <summary>
    ''' Field-by-field comparison of the same fields that _clonarObjeto copies; it returns False at
    ''' the first difference, and NoCheckSum and the edit type are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ApuracaoPISBO As ApuracaoPISBO) As Boolean
        With ApuracaoPISBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NoAno <> Me.NoAno Then
                Return False
            End If
            If .NoMes <> Me.NoMes Then
                Return False
            End If
            If .VlARecolher <> Me.VlARecolher Then
                Return False
            End If
            If .VlBCCreditoOperacoesPropriasComercializacao <> Me.VlBCCreditoOperacoesPropriasComercializacao Then
                Return False
            End If
            If .VlBCCreditoOperacoesPropriasDespesa <> Me.VlBCCreditoOperacoesPropriasDespesa Then
                Return False
            End If
            If .VlBcDebitoOperacoesProprias <> Me.VlBcDebitoOperacoesProprias Then
                Return False
            End If
            If .VlCreditoOperacoesPropriasComercializacao <> Me.VlCreditoOperacoesPropriasComercializacao Then
                Return False
            End If
            If .VlCreditoOperacoesPropriasDespesa <> Me.VlCreditoOperacoesPropriasDespesa Then
                Return False
            End If
            If .VlCreditoPeriodoAnterior <> Me.VlCreditoPeriodoAnterior Then
                Return False
            End If
            If .VlCreditoPeriodoFuturo <> Me.VlCreditoPeriodoFuturo Then
                Return False
            End If
            If .VlCreditoUtilizadoDePeriodoAnterior <> Me.VlCreditoUtilizadoDePeriodoAnterior Then
                Return False
            End If
            If .VlCreditoUtilizadoDessePeriodo <> Me.VlCreditoUtilizadoDessePeriodo Then
                Return False
            End If
            If .VlDebitoOperacoesProprias <> Me.VlDebitoOperacoesProprias Then
                Return False
            End If
            If .VlOperacoesMonofasicas <> Me.VlOperacoesMonofasicas Then
                Return False
            End If
            If .VlOperacoesSemIncidencia <> Me.VlOperacoesSemIncidencia Then
                Return False
            End If

        End With

        ' Reached only when none of the compared fields differs.
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the data-access object to fetch an identifier for the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorApuracaoPIS(ByRef dal As IApuracaoPISDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every validation failure into one list and throws a single ErroValidacaoException,
    ''' so a caller sees all problems at once, not only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dao = FabricaDeDados.FabricarApuracaoPISDAL()
        Dim ListaDeExcption As New List(Of ExceptionValidacaoVO)
        Dim icTemErros As Boolean = False
        Dim noCheckSumBanco As Integer

        ' Sincronizando mode skips all checks below, including the required-key checks.
        If IcSincronizando Then
            Exit Sub
        End If

        'Executar a validação de CheckSum somente se o Objeto for alteração
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' The checksum is fetched by key before the required-key checks run, so on an update
            ' this query is sent even when a key is 0.
            noCheckSumBanco = dao._obterNoCheckSum(BDados, CdPessoaUsuaria, NoAno, NoMes)
            ' A mismatch means the stored row changed after this object's last _consultar; the
            ' update is refused with an error message asking for a new query first.
            If noCheckSumBanco <> Me.NoCheckSum Then
                ListaDeExcption.Add(New ExceptionValidacaoVO("CdPessoaUsuaria ,NoAno ,NoMes", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icTemErros = True
            End If
        End If


        ' Each missing key adds its own entry, and checking continues, so several can be reported
        ' together.
        If CdPessoaUsuaria = Nothing Then
            ListaDeExcption.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icTemErros = True
        End If

        If NoAno = Nothing Then
            ListaDeExcption.Add(New ExceptionValidacaoVO("NoAno", "Obrigatório"))
            icTemErros = True
        End If

        If NoMes = Nothing Then
            ListaDeExcption.Add(New ExceptionValidacaoVO("NoMes", "Obrigatório"))
            icTemErros = True
        End If

        ' Example: key 7, year 0, month 3 gives a message ending "7; 0; 3" and one NoAno entry in
        ' the list.
        If icTemErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Apuração PIS {0}", CdPessoaUsuaria.ToString & "; " & NoAno.ToString & "; " & NoMes.ToString), Nothing, ListaDeExcption)
        End If
    End Sub

End Class
