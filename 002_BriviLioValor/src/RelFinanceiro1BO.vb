' Holds one financial report record (observation, sync flag, description, group and a decimal sum)
' and moves it between memory and the database through the IRelFinanceiro1DAL that FabricaDeDados
' supplies. The data setters raise a shared change flag only when a value really differs, and
' _consultar loads the first row returned and then clears that flag. _salvar chooses insert or
' update from NoEdicaoObjeto, or asks the DAL whether a row exists. An update runs _validar first,
' then compares against a freshly read copy, so nothing is written when the stored row already
' matches. No key is passed to the DAL for reading, saving or deleting, only the BancoDeDados
' instance.
Imports BriviLio.Valor.Comum

Public Class RelFinanceiro1BO
    Private _dsObservacao As String = String.Empty
    Private _icSincronizado As Boolean
    Private _nmDescricao As String = String.Empty
    Private _nmGrupo As String = String.Empty
    Private _vlSoma1 As Decimal
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag shared by every data setter. It is set only when an assigned value differs from
    ''' the current one, and _consultar clears it after a row loads, so loading does not count as an
    ''' edit.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property DsObservacao As String
        Get
            Return _dsObservacao
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning
            ' Nothing over an empty value neither changes the field nor raises the flag.
            If _dsObservacao <> value Then
                _dsObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NmDescricao As String
        Get
            Return _nmDescricao
        End Get
        Set(value As String)
            If _nmDescricao <> value Then
                _nmDescricao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmGrupo As String
        Get
            Return _nmGrupo
        End Get
        Set(value As String)
            If _nmGrupo <> value Then
                _nmGrupo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSoma1 As Decimal
        Get
            Return _vlSoma1
        End Get
        Set(value As Decimal)
            If _vlSoma1 <> value Then
                _vlSoma1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Edit mode that _salvar reads to choose insert or update; setting it never touches the change
    ''' flag.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns at once, so inserts and updates made during synchronization
    ''' skip validation.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so the change flag keeps its
    ''' current value; assigning Nothing to a Decimal gives 0.
    ''' </summary>
    Public Sub Limpar()
        _dsObservacao = String.Empty
        _icSincronizado = False
        _nmDescricao = String.Empty
        _nmGrupo = String.Empty
        _vlSoma1 = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Copies the first row of the reader into the matching properties, mapping database nulls to
    ''' an empty string, False or 0. If the reader has no row, the properties and the change flag
    ''' are left as they were. The reader is closed in Finally whether the read succeeds or throws.
    ''' </summary>
    Friend Sub _consultar()
        Dim DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim reader As Common.DbDataReader = Nothing

        Try
            reader = DAL._consultar(Me.BDados)

            If reader.Read Then
                If reader.Item("Ds_Observacao") IsNot DBNull.Value Then
                    Me.DsObservacao = reader.Item("Ds_Observacao")
                Else
                    Me.DsObservacao = String.Empty
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If reader.Item("Nm_Descricao") IsNot DBNull.Value Then
                    Me.NmDescricao = reader.Item("Nm_Descricao")
                Else
                    Me.NmDescricao = String.Empty
                End If
                If reader.Item("Nm_Grupo") IsNot DBNull.Value Then
                    Me.NmGrupo = reader.Item("Nm_Grupo")
                Else
                    Me.NmGrupo = String.Empty
                End If
                If reader.Item("Vl_Soma1") IsNot DBNull.Value Then
                    Me.VlSoma1 = reader.Item("Vl_Soma1")
                Else
                    Me.VlSoma1 = 0
                End If
                ' The assignments above go through the setters and may raise the flag, so it is
                ' cleared here to mark the object as matching the stored row.
                Me._icFoiAtualizado = False
            End If
        Catch ex As Exception

            Throw ex

        Finally

            If reader IsNot Nothing Then reader.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Mode teInclusao always inserts and teAlteracao always updates; any other mode asks
    ''' DAL._existe and updates when a row exists, otherwise inserts.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.teInclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.teAlteracao Then
                _alterar()
            Else
                Dim DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
                If DAL._existe(Me.BDados) Then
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
    ''' Validation runs before the insert, so any exception from _validar stops the DAL call.
    ''' </summary>
    Friend Sub _incluir()
        Try
            Dim DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
            Me._validar()
            DAL._incluir(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    ''' <summary>
    ''' Validates, then skips the DAL update when _registroFoiAlterado finds the stored row
    ''' identical to this object. For example, if NmGrupo is "B" in memory but "A" in the database,
    ''' the comparison fails on NmGrupo and the update runs.
    ''' </summary>
    Friend Sub _alterar()
        Try
            Me._validar()
            Dim DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
            If Not Me._registroFoiAlterado Then Exit Sub

            DAL._alterar(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Friend Sub _excluir()
        Dim gerarLog As Boolean = False
        Try
            Dim DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
            DAL._excluir(Me.BDados)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    ''' <summary>
    ''' Copies this object, lets the copy overwrite its fields with the stored row, and reports
    ''' whether they differ. If the database returns no row, the copy keeps this object's values,
    ''' the comparison finds them equal and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As RelFinanceiro1BO = Me._clonarObjeto

        objeto._consultar()

        Return Not Me._objetoEIgual(objeto)
    End Function

    ''' <summary>
    ''' The copy shares BDados and gets the five data fields; its edit mode and sync flags stay at
    ''' their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As RelFinanceiro1BO
        Dim objeto As RelFinanceiro1BO = New RelFinanceiro1BO(Me.BDados)
        With objeto
            .DsObservacao = DsObservacao
            .IcSincronizado = IcSincronizado
            .NmDescricao = NmDescricao
            .NmGrupo = NmGrupo
            .VlSoma1 = VlSoma1
        End With

        Return objeto
    End Function

    ''' <summary>
    ''' Returns False at the first of the five data fields that differs; edit mode, sync state and
    ''' the change flag are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(RelFinanceiro1BO As RelFinanceiro1BO) As Boolean
        With RelFinanceiro1BO
            If .DsObservacao <> Me.DsObservacao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmDescricao <> Me.NmDescricao Then Return False
            If .NmGrupo <> Me.NmGrupo Then Return False
            If .VlSoma1 <> Me.VlSoma1 Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorRelFinanceiro1(ByRef dal As IRelFinanceiro1DAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Returns early while IcSincronizando is True; otherwise it throws an ErroValidacaoException
    ''' carrying Erros when icErro is set.
    ''' </summary>
    Private Sub _validar()
        Dim _Dal As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim Erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        If Me.IcSincronizando Then Exit Sub

        If icErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NmGrupo.ToString), Nothing, Erros)
    End Sub

End Class
