' Holds one ICMS settlement record, keyed by CdPessoaUsuaria, NoAno and NoMes, with its balances,
' adjustments, reversals and starting book page numbers, and passes every storage call to an
' IApuracaoICMSDAL obtained from FabricaDeDados. _consultar fills the properties from a data
' reader and then clears the change flag. _salvar routes to _incluir or _alterar according to
' NoEdicaoObjeto, or asks the DAL whether the key exists when neither mode is set. _alterar
' validates, reloads a clone from storage and writes only when a compared field differs. _validar
' rejects missing keys and, in edit mode, a stored checksum that no longer matches the loaded one.
Imports System.Data.Common
Imports BriviLio.Valor.Banco
Imports BriviLio.Valor.Banco.VO
Imports BriviLio.Valor.Comum.Exception


''' <summary>
''' Change tracking covers twenty properties; NoCheckSum, NoEdicaoObjeto and IcSincronizando are set
''' without raising _icFoiAtualizado.
''' </summary>
Public Class ApuracaoICMSBO


#Region "Campos"

    ''' <summary>
    ''' _cdPessoaUsuaria, _noAno and _noMes together form the key passed to every DAL lookup,
    ''' existence check, checksum read and delete; a value of 0 counts as missing for each of them.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' _icSincronizado is read from the Ic_Sincronizado column and compared like the other stored
    ''' values, unlike _icSincronizando below, which is never loaded and only switches validation
    ''' off.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _noAno As Integer
    Private _noFolhaInicialRegistroEntrada As Integer
    Private _noFolhaInicialRegistroSaida As Integer
    Private _noMes As Integer
    Private _vlAjusteCredito2ICMS As Decimal
    Private _vlAjusteCreditoICMS As Decimal
    Private _vlAjusteDebito2ICMS As Decimal
    Private _vlAjusteDebitoICMS As Decimal
    Private _vlARecolherICMS As Decimal
    Private _vlDebitoEspecialICMS As Decimal
    Private _vlDebitoICMS As Decimal
    Private _vlDeducoesICMS As Decimal
    Private _vlEstornoCreditoICMS As Decimal
    Private _vlEstornoDebitoICMS As Decimal
    Private _vlSaldoICMS As Decimal
    Private _vlSaldoICMSATransportar As Decimal
    Private _vlSaldoICMSMesAnterior As Decimal
    Private _vlTotalCreditoICMS As Decimal
    ''' <summary>
    ''' Holds the value read from No_CheckSum at load time; _validar compares it with the stored
    ''' value in edit mode, and _clonarObjeto and _objetoEIgual leave it out.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the _salvar path: Novo inserts, Edicao updates, and any other value asks the DAL
    ''' whether the key already exists.
    ''' </summary>
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False (Nothing for Boolean), turns True when a tracked setter receives a different
    ''' value, and is reset only at the end of _consultar; Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The handle is stored as given and passed on to clones made by _clonarObjeto, so both objects
    ''' work against the same BancoDeDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    '- cdPessoaUsuaria
    '- icSincronizado
    '- noAno
    '- noFolhaInicialRegistroEntrada
    '- noFolhaInicialRegistroSaida
    '- noMes
    '- vlAjusteCredito2ICMS
    '- vlAjusteCreditoICMS
    '- vlAjusteDebito2ICMS
    '- vlAjusteDebitoICMS
    '- vlARecolherICMS
    '- vlDebitoEspecialICMS
    '- vlDebitoICMS
    '- vlDeducoesICMS
    '- vlEstornoCreditoICMS
    '- vlEstornoDebitoICMS
    '- vlSaldoICMS
    '- vlSaldoICMSATransportar
    '- vlSaldoICMSMesAnterior
    '- vlTotalCreditoICMS
    '- noCheckSum

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' A change is flagged only when the value differs, so writing 5 over 5 leaves
            ' _icFoiAtualizado as it was; every tracked property below repeats this pattern.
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
        Set(value As Boolean)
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
        Set(value As Integer)
            If _noAno <> value Then
                _noAno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoFolhaInicialRegistroEntrada() As Integer
        Get
            Return _noFolhaInicialRegistroEntrada
        End Get
        Set(value As Integer)
            If _noFolhaInicialRegistroEntrada <> value Then
                _noFolhaInicialRegistroEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoFolhaInicialRegistroSaida() As Integer
        Get
            Return _noFolhaInicialRegistroSaida
        End Get
        Set(value As Integer)
            If _noFolhaInicialRegistroSaida <> value Then
                _noFolhaInicialRegistroSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMes() As Integer
        Get
            Return _noMes
        End Get
        Set(value As Integer)
            If _noMes <> value Then
                _noMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteCredito2ICMS() As Decimal
        Get
            Return _vlAjusteCredito2ICMS
        End Get
        Set(value As Decimal)
            If _vlAjusteCredito2ICMS <> value Then
                _vlAjusteCredito2ICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteCreditoICMS() As Decimal
        Get
            Return _vlAjusteCreditoICMS
        End Get
        Set(value As Decimal)
            If _vlAjusteCreditoICMS <> value Then
                _vlAjusteCreditoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteDebito2ICMS() As Decimal
        Get
            Return _vlAjusteDebito2ICMS
        End Get
        Set(value As Decimal)
            If _vlAjusteDebito2ICMS <> value Then
                _vlAjusteDebito2ICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteDebitoICMS() As Decimal
        Get
            Return _vlAjusteDebitoICMS
        End Get
        Set(value As Decimal)
            If _vlAjusteDebitoICMS <> value Then
                _vlAjusteDebitoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlARecolherICMS() As Decimal
        Get
            Return _vlARecolherICMS
        End Get
        Set(value As Decimal)
            If _vlARecolherICMS <> value Then
                _vlARecolherICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDebitoEspecialICMS() As Decimal
        Get
            Return _vlDebitoEspecialICMS
        End Get
        Set(value As Decimal)
            If _vlDebitoEspecialICMS <> value Then
                _vlDebitoEspecialICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDebitoICMS() As Decimal
        Get
            Return _vlDebitoICMS
        End Get
        Set(value As Decimal)
            If _vlDebitoICMS <> value Then
                _vlDebitoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDeducoesICMS() As Decimal
        Get
            Return _vlDeducoesICMS
        End Get
        Set(value As Decimal)
            If _vlDeducoesICMS <> value Then
                _vlDeducoesICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlEstornoCreditoICMS() As Decimal
        Get
            Return _vlEstornoCreditoICMS
        End Get
        Set(value As Decimal)
            If _vlEstornoCreditoICMS <> value Then
                _vlEstornoCreditoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlEstornoDebitoICMS() As Decimal
        Get
            Return _vlEstornoDebitoICMS
        End Get
        Set(value As Decimal)
            If _vlEstornoDebitoICMS <> value Then
                _vlEstornoDebitoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldoICMS() As Decimal
        Get
            Return _vlSaldoICMS
        End Get
        Set(value As Decimal)
            If _vlSaldoICMS <> value Then
                _vlSaldoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldoICMSATransportar() As Decimal
        Get
            Return _vlSaldoICMSATransportar
        End Get
        Set(value As Decimal)
            If _vlSaldoICMSATransportar <> value Then
                _vlSaldoICMSATransportar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldoICMSMesAnterior() As Decimal
        Get
            Return _vlSaldoICMSMesAnterior
        End Get
        Set(value As Decimal)
            If _vlSaldoICMSMesAnterior <> value Then
                _vlSaldoICMSMesAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalCreditoICMS() As Decimal
        Get
            Return _vlTotalCreditoICMS
        End Get
        Set(value As Decimal)
            If _vlTotalCreditoICMS <> value Then
                _vlTotalCreditoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the tracked setters, this one writes without a comparison and never raises
            ' the change flag, so loading a new checksum alone does not mark the object as
            ' updated.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and skips both the checksum comparison and the
    ''' required-key checks.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to replace the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the twenty stored fields and the checksum to their defaults (0, False, 0D) by writing
    ''' the fields directly, so the change flag keeps its previous value; NoEdicaoObjeto,
    ''' IcSincronizando and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noAno = Nothing
        _noFolhaInicialRegistroEntrada = Nothing
        _noFolhaInicialRegistroSaida = Nothing
        _noMes = Nothing
        _vlAjusteCredito2ICMS = Nothing
        _vlAjusteCreditoICMS = Nothing
        _vlAjusteDebito2ICMS = Nothing
        _vlAjusteDebitoICMS = Nothing
        _vlARecolherICMS = Nothing
        _vlDebitoEspecialICMS = Nothing
        _vlDebitoICMS = Nothing
        _vlDeducoesICMS = Nothing
        _vlEstornoCreditoICMS = Nothing
        _vlEstornoDebitoICMS = Nothing
        _vlSaldoICMS = Nothing
        _vlSaldoICMSATransportar = Nothing
        _vlSaldoICMSMesAnterior = Nothing
        _vlTotalCreditoICMS = Nothing
        _noCheckSum = Nothing

    End Sub


    ''' <summary>
    ''' Reports whether any tracked property has received a different value since the last
    ''' _consultar, or since construction if none has run.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by every later DAL call on this object; clones made earlier keep
    ''' the handle they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Loads the record for the current key into this object. The key must be set first; after a
    ''' successful read every property, including the key itself, is overwritten from the row.
    ''' </summary>
    Friend Sub _consultar()

        'Pré-condições
        If Me.CdPessoaUsuaria = Nothing _
        OrElse Me.NoAno = Nothing _
        OrElse Me.NoMes = Nothing Then
            Throw New Exception("Erro na consulta da ApuracaoICMS, não foi informado o código para pesquisa")
        End If

        'Consulta
        Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()
        Dim drd As DbDataReader = Nothing
        Try
            ' The DAL receives the shared handle and the three key values; the reader it returns
            ' is owned here and closed in Finally.
            drd = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)
            ' Only the first row is read. If the reader has no row, all properties keep their
            ' current values, yet the change flag is still cleared below.
            If drd.Read() Then

                ' Each column follows the same rule: DBNull stores the type's default (0, False or
                ' 0D), otherwise the value goes through CType, which throws if the column value
                ' can't be converted.
                If drd("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(drd("Cd_PessoaUsuaria"), Integer)
                Else Me.CdPessoaUsuaria = Nothing
                End If

                If drd("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(drd("Ic_Sincronizado"), Boolean)
                Else Me.IcSincronizado = Nothing
                End If

                If drd("No_Ano") IsNot DBNull.Value Then
                    Me.NoAno = CType(drd("No_Ano"), Integer)
                Else Me.NoAno = Nothing
                End If

                If drd("No_FolhaInicialRegistroEntrada") IsNot DBNull.Value Then
                    Me.NoFolhaInicialRegistroEntrada = CType(drd("No_FolhaInicialRegistroEntrada"), Integer)
                Else Me.NoFolhaInicialRegistroEntrada = Nothing
                End If

                If drd("No_FolhaInicialRegistroSaida") IsNot DBNull.Value Then
                    Me.NoFolhaInicialRegistroSaida = CType(drd("No_FolhaInicialRegistroSaida"), Integer)
                Else Me.NoFolhaInicialRegistroSaida = Nothing
                End If

                If drd("No_Mes") IsNot DBNull.Value Then
                    Me.NoMes = CType(drd("No_Mes"), Integer)
                Else Me.NoMes = Nothing
                End If

                If drd("Vl_AjusteCredito2ICMS") IsNot DBNull.Value Then
                    Me.VlAjusteCredito2ICMS = CType(drd("Vl_AjusteCredito2ICMS"), Decimal)
                Else Me.VlAjusteCredito2ICMS = Nothing
                End If

                If drd("Vl_AjusteCreditoICMS") IsNot DBNull.Value Then
                    Me.VlAjusteCreditoICMS = CType(drd("Vl_AjusteCreditoICMS"), Decimal)
                Else Me.VlAjusteCreditoICMS = Nothing
                End If

                If drd("Vl_AjusteDebito2ICMS") IsNot DBNull.Value Then
                    Me.VlAjusteDebito2ICMS = CType(drd("Vl_AjusteDebito2ICMS"), Decimal)
                Else Me.VlAjusteDebito2ICMS = Nothing
                End If

                If drd("Vl_AjusteDebitoICMS") IsNot DBNull.Value Then
                    Me.VlAjusteDebitoICMS = CType(drd("Vl_AjusteDebitoICMS"), Decimal)
                Else Me.VlAjusteDebitoICMS = Nothing
                End If

                If drd("Vl_ARecolherICMS") IsNot DBNull.Value Then
                    Me.VlARecolherICMS = CType(drd("Vl_ARecolherICMS"), Decimal)
                Else Me.VlARecolherICMS = Nothing
                End If

                If drd("Vl_DebitoEspecialICMS") IsNot DBNull.Value Then
                    Me.VlDebitoEspecialICMS = CType(drd("Vl_DebitoEspecialICMS"), Decimal)
                Else Me.VlDebitoEspecialICMS = Nothing
                End If

                If drd("Vl_DebitoICMS") IsNot DBNull.Value Then
                    Me.VlDebitoICMS = CType(drd("Vl_DebitoICMS"), Decimal)
                Else Me.VlDebitoICMS = Nothing
                End If

                If drd("Vl_DeducoesICMS") IsNot DBNull.Value Then
                    Me.VlDeducoesICMS = CType(drd("Vl_DeducoesICMS"), Decimal)
                Else Me.VlDeducoesICMS = Nothing
                End If

                If drd("Vl_EstornoCreditoICMS") IsNot DBNull.Value Then
                    Me.VlEstornoCreditoICMS = CType(drd("Vl_EstornoCreditoICMS"), Decimal)
                Else Me.VlEstornoCreditoICMS = Nothing
                End If

                If drd("Vl_EstornoDebitoICMS") IsNot DBNull.Value Then
                    Me.VlEstornoDebitoICMS = CType(drd("Vl_EstornoDebitoICMS"), Decimal)
                Else Me.VlEstornoDebitoICMS = Nothing
                End If

                If drd("Vl_SaldoICMS") IsNot DBNull.Value Then
                    Me.VlSaldoICMS = CType(drd("Vl_SaldoICMS"), Decimal)
                Else Me.VlSaldoICMS = Nothing
                End If

                If drd("Vl_SaldoICMSATransportar") IsNot DBNull.Value Then
                    Me.VlSaldoICMSATransportar = CType(drd("Vl_SaldoICMSATransportar"), Decimal)
                Else Me.VlSaldoICMSATransportar = Nothing
                End If

                If drd("Vl_SaldoICMSMesAnterior") IsNot DBNull.Value Then
                    Me.VlSaldoICMSMesAnterior = CType(drd("Vl_SaldoICMSMesAnterior"), Decimal)
                Else Me.VlSaldoICMSMesAnterior = Nothing
                End If

                If drd("Vl_TotalCreditoICMS") IsNot DBNull.Value Then
                    Me.VlTotalCreditoICMS = CType(drd("Vl_TotalCreditoICMS"), Decimal)
                Else Me.VlTotalCreditoICMS = Nothing
                End If

                If drd("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(drd("No_CheckSum"), Integer)
                Else Me.NoCheckSum = Nothing
                End If
            End If
            ' Cleared after the setters above, which raise the flag for every column that
            ' differed, so a freshly loaded object reports no update.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeds or throws; drd stays Nothing if the
            ' DAL call itself fails, so the check avoids closing a missing reader.
            If drd IsNot Nothing Then
                drd.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Chooses between insert and update. Novo and Edicao are trusted as set; with any other mode,
    ''' _existe decides, so an existing key goes to _alterar and an absent one to _incluir.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Novo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Edicao Then
                Me._alterar()
            Else
                ' In this branch NoEdicaoObjeto is not Edicao, so _validar skips the checksum
                ' comparison even when _alterar is chosen.
                Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes) Then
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
    ''' Validation runs before the DAL insert, so a missing key stops the insert; the whole object
    ''' is handed to the DAL.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, then _registroFoiAlterado reloads the stored row; the DAL update is
    ''' skipped when no compared field differs, so saving an unchanged object costs a read but no
    ''' write.
    ''' </summary>
    Friend Function _alterar()

        Try

            Me._validar()

            Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by key alone without calling _validar; the current key values are passed to the DAL
    ''' as they are.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Compares this object with a copy freshly loaded from storage. The copy starts with this
    ''' object's values, so if no stored row matches the key the copy is unchanged, the comparison
    ''' finds them equal and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim AssistenciaApuracaoICMSBaseOld As ApuracaoICMSBO = Me._clonarObjeto()
        AssistenciaApuracaoICMSBaseOld._consultar()
        Return Not Me._objetoEIgual(AssistenciaApuracaoICMSBaseOld)
    End Function

    ''' <summary>
    ''' Copies the key and the twenty stored fields into a new object on the same BDados;
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied and stay at their defaults in
    ''' the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ApuracaoICMSBO

        Dim Obj As New ApuracaoICMSBO(Me.BDados)

        With Obj
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoAno = Me.NoAno
            .NoFolhaInicialRegistroEntrada = Me.NoFolhaInicialRegistroEntrada
            .NoFolhaInicialRegistroSaida = Me.NoFolhaInicialRegistroSaida
            .NoMes = Me.NoMes
            .VlAjusteCredito2ICMS = Me.VlAjusteCredito2ICMS
            .VlAjusteCreditoICMS = Me.VlAjusteCreditoICMS
            .VlAjusteDebito2ICMS = Me.VlAjusteDebito2ICMS
            .VlAjusteDebitoICMS = Me.VlAjusteDebitoICMS
            .VlARecolherICMS = Me.VlARecolherICMS
            .VlDebitoEspecialICMS = Me.VlDebitoEspecialICMS
            .VlDebitoICMS = Me.VlDebitoICMS
            .VlDeducoesICMS = Me.VlDeducoesICMS
            .VlEstornoCreditoICMS = Me.VlEstornoCreditoICMS
            .VlEstornoDebitoICMS = Me.VlEstornoDebitoICMS
            .VlSaldoICMS = Me.VlSaldoICMS
            .VlSaldoICMSATransportar = Me.VlSaldoICMSATransportar
            .VlSaldoICMSMesAnterior = Me.VlSaldoICMSMesAnterior
            .VlTotalCreditoICMS = Me.VlTotalCreditoICMS
        End With

        Return Obj

    End Function

    ''' <summary>
    ''' Field-by-field equality over the same twenty properties the clone copies, stopping at the
    ''' first difference; NoCheckSum is not compared, so a checksum change alone does not trigger an
    ''' update.
    ''' </summary>
    Friend Function _objetoEIgual(ApuracaoICMSBO As ApuracaoICMSBO) As Boolean
        With ApuracaoICMSBO
            ' Decimal comparisons are by value, so 1.0 and 1.00 count as equal and don't cause a
            ' write.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then : Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then : Return False
            ElseIf .NoAno <> Me.NoAno Then : Return False
            ElseIf .NoFolhaInicialRegistroEntrada <> Me.NoFolhaInicialRegistroEntrada Then : Return False
            ElseIf .NoFolhaInicialRegistroSaida <> Me.NoFolhaInicialRegistroSaida Then : Return False
            ElseIf .NoMes <> Me.NoMes Then : Return False
            ElseIf .VlAjusteCredito2ICMS <> Me.VlAjusteCredito2ICMS Then : Return False
            ElseIf .VlAjusteCreditoICMS <> Me.VlAjusteCreditoICMS Then : Return False
            ElseIf .VlAjusteDebito2ICMS <> Me.VlAjusteDebito2ICMS Then : Return False
            ElseIf .VlAjusteDebitoICMS <> Me.VlAjusteDebitoICMS Then : Return False
            ElseIf .VlARecolherICMS <> Me.VlARecolherICMS Then : Return False
            ElseIf .VlDebitoEspecialICMS <> Me.VlDebitoEspecialICMS Then : Return False
            ElseIf .VlDebitoICMS <> Me.VlDebitoICMS Then : Return False
            ElseIf .VlDeducoesICMS <> Me.VlDeducoesICMS Then : Return False
            ElseIf .VlEstornoCreditoICMS <> Me.VlEstornoCreditoICMS Then : Return False
            ElseIf .VlEstornoDebitoICMS <> Me.VlEstornoDebitoICMS Then : Return False
            ElseIf .VlSaldoICMS <> Me.VlSaldoICMS Then : Return False
            ElseIf .VlSaldoICMSATransportar <> Me.VlSaldoICMSATransportar Then : Return False
            ElseIf .VlSaldoICMSMesAnterior <> Me.VlSaldoICMSMesAnterior Then : Return False
            ElseIf .VlTotalCreditoICMS <> Me.VlTotalCreditoICMS Then : Return False
            Else
                Return True
            End If
        End With
    End Function

#End Region

#Region "Métodos Privados"


    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador yields for the current BDados;
    ''' the key fields are not passed.
    ''' </summary>
    Private Function _consultarIdentificadorApuracaoICMS(ByRef dal As IApuracaoICMSDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every problem into ListaErros before throwing once, so the caller sees all missing
    ''' keys together rather than only the first one.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL()

        Dim ListaErros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim IcErro As Boolean = False

        ' Sync mode bypasses all validation, including the concurrency check.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Optimistic concurrency check: the checksum read by _consultar must still match the
        ' stored one. Example: 41 was loaded and another write has since stored 42, so the update
        ' is refused until the record is consulted again.
        If NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Edicao Then
            Dim NoCheckSumBase As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoAno, Me.NoMes)

            If NoCheckSumBase <> Me.NoCheckSum Then
                ListaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria ,NoAno ,NoMes", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcErro = True
            End If
        End If

        ' As in _consultar, 0 counts as missing here.
        If Me.CdPessoaUsuaria = Nothing Then
            ListaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            IcErro = True
        End If

        If Me.NoAno = Nothing Then
            ListaErros.Add(New ExceptionValidacaoVO("NoAno", "Obrigatório"))
            IcErro = True
        End If

        If Me.NoMes = Nothing Then
            ListaErros.Add(New ExceptionValidacaoVO("NoMes", "Obrigatório"))
            IcErro = True
        End If

        If IcErro Then
            ' The message lists the key as person; year; month, for example "Erro na validação da
            ' Apuração ICMS 12; 0; 3" when only NoAno is 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Apuração ICMS {0}", Me.CdPessoaUsuaria.ToString() & "; " & Me.NoAno.ToString() & "; " & Me.NoMes.ToString()), Nothing, ListaErros)
        End If

    End Sub

#End Region


End Class
