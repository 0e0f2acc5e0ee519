' Models one tank gauge model record (code, description, sync flag and checksum) and persists it
' with an IModeloMedidorDeTanqueDAL from FabricaDeDados. The DAL works on the BancoDeDados set by
' the constructor or DefinirBDados. Changes made through the data setters flip a dirty flag that
' _consultar resets. _salvar uses NoEdicaoObjeto to choose _incluir or _alterar, or asks the DAL
' whether the code exists when no mode is set. _alterar validates, reloads the stored row into a
' clone and calls the DAL only when the compared fields disagree.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ModeloMedidorDeTanqueBO

#Region " Propriedades "

    Dim _cdModeloMedidorDeTanque As Int32
    Public Property CdModeloMedidorDeTanque() As Int32
        Get
            Return Me._cdModeloMedidorDeTanque
        End Get
        Set(value As Int32)
            ' The flag is raised only on a different value, so rewriting the current value counts
            ' as no edit.
            If Not Me._cdModeloMedidorDeTanque = value Then
                Me._cdModeloMedidorDeTanque = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _dsModeloMedidorDeTanque As String
    Public Property DsModeloMedidorDeTanque() As String
        Get
            Return Me._dsModeloMedidorDeTanque
        End Get
        Set(value As String)
            ' Nothing and String.Empty compare equal in VB, so moving between them does not raise
            ' the flag.
            If Not Me._dsModeloMedidorDeTanque = value Then
                Me._dsModeloMedidorDeTanque = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _icSincronizado As Boolean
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

    Dim _noCheckSum As Int32
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Int32)
            ' Assigning the checksum never marks the object as edited.
            Me._noCheckSum = value
        End Set
    End Property

    Dim _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            ' Read by _salvar to choose a path and by _validar to decide on the checksum test.
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Dim _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            ' Set to True to bypass every rule in _validar.
            Me._icSincronizando = value
        End Set
    End Property

    Dim _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Resets only the data fields, and does so directly, so FoiAtualizado, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values. Int32 and Boolean fields become 0 and False.
    ''' </summary>
    Public Sub Limpar()
        Me._cdModeloMedidorDeTanque = Nothing
        Me._dsModeloMedidorDeTanque = String.Empty
        Me._icSincronizado = Nothing
        Me._noCheckSum = Nothing
    End Sub

    ' campos de controle
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Reports whether any flagged property changed since creation or since the last successful
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Dim _idConexaoCarregada As Int32
    ''' <summary>
    ''' Swaps the connection that every subsequent DAL call uses.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend constructor, so outside assemblies cannot create instances directly. A connection is
    ''' required from the start.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Fetches the row whose key is CdModeloMedidorDeTanque. A key of 0 is treated as not informed
    ''' and throws immediately.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdModeloMedidorDeTanque = Nothing Then
            Throw New Exception("Erro na consulta da ModeloMedidorDeTanque, não foi informado o código para pesquisa")
        Else
            Dim _dal As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
            Dim reader As DbDataReader = Nothing
            Try
                reader = _dal._consultar(Me.BDados, Me.CdModeloMedidorDeTanque)
                ' A missing row leaves all fields unchanged, while the flag is still reset
                ' afterwards.
                If reader.Read Then
                    ' Each value passes through its setter, with DBNull turned into 0, False or an
                    ' empty string. The flag this may raise is cleared after the read.
                    If Not reader("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then Me.CdModeloMedidorDeTanque = reader("Cd_ModeloMedidorDeTanque") Else Me.CdModeloMedidorDeTanque = Nothing
                    If Not reader("Ds_ModeloMedidorDeTanque") Is DBNull.Value Then Me.DsModeloMedidorDeTanque = reader("Ds_ModeloMedidorDeTanque") Else Me.DsModeloMedidorDeTanque = String.Empty
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If Not reader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0
                End If
                ' Clearing the flag here makes a freshly loaded object report no edits.
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed on every exit from the Try block.
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try
        End If
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                ' With neither mode set, existence of the code picks update or insert, and the
                ' checksum test in _validar is skipped because the mode is not Alteracao.
                Dim _ModeloMedidorDeTanqueDAL As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
                If _ModeloMedidorDeTanqueDAL._existe(Me.BDados, Me.CdModeloMedidorDeTanque) = True Then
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
    ''' _validar runs before the DAL insert, so an invalid object is never handed to it. The DAL
    ''' receives the whole object.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _ModeloMedidorDeTanqueDAL As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
            Me._validar()
            _ModeloMedidorDeTanqueDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation comes first, then a comparison with the stored row decides whether the DAL update
    ''' is called at all.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim _ModeloMedidorDeTanqueDAL As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
            If Me._registroFoiAlterado Then
                _ModeloMedidorDeTanqueDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _ModeloMedidorDeTanqueDAL As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
            _ModeloMedidorDeTanqueDAL._excluir(Me.BDados, Me.CdModeloMedidorDeTanque)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Example: the description is 'A' in memory and 'B' in storage. The clone is reloaded with
    ''' 'B', the comparison fails, and the result is True, so the update proceeds. Identical values
    ''' give False and no write.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ModeloMedidorDeTanqueOld As ModeloMedidorDeTanqueBO = Me._clonarObjeto()
        ModeloMedidorDeTanqueOld._consultar()
        Return Not Me._objetoEIgual(ModeloMedidorDeTanqueOld)
    End Function

    ''' <summary>
    ''' Only the three compared fields are copied. The code is what lets _consultar locate the
    ''' stored row.
    ''' </summary>
    Friend Function _clonarObjeto() As ModeloMedidorDeTanqueBO
        Dim _ModeloMedidorDeTanqueBO = New ModeloMedidorDeTanqueBO(Me.BDados)
        With _ModeloMedidorDeTanqueBO
            .CdModeloMedidorDeTanque = Me.CdModeloMedidorDeTanque
            .DsModeloMedidorDeTanque = Me.DsModeloMedidorDeTanque
            .IcSincronizado = Me.IcSincronizado
        End With
        Return _ModeloMedidorDeTanqueBO
    End Function

    ''' <summary>
    ''' The checksum is not compared, so it alone never triggers an update.
    ''' </summary>
    Friend Function _objetoEIgual(ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO) As Boolean
        With ModeloMedidorDeTanqueBO
            If Not .CdModeloMedidorDeTanque = Me.CdModeloMedidorDeTanque Then
                Return False
            ElseIf Not .DsModeloMedidorDeTanque = Me.DsModeloMedidorDeTanque Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorModeloMedidorDeTanque(ByRef dal As IModeloMedidorDeTanqueDAL) As Int32
        ' Requests an identifier from the DAL over this object's connection.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Failures are gathered in a list and reported together by a single ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim _dal As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL()
        Dim listExceptionVO As New List(Of ExceptionValidacaoVO)
        Dim ocorreuErro As Boolean = False

        ' Synchronization in progress turns off every rule below.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Refuses an update when the stored checksum no longer matches the one loaded into
            ' this object.
            If Not _dal._obterNoCheckSum(Me.BDados, Me.CdModeloMedidorDeTanque) = Me.NoCheckSum Then
                listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloMedidorDeTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuErro = True
            End If
        End If

        ' 0 stands for an absent code and is reported as mandatory.
        If Me.CdModeloMedidorDeTanque = Nothing Then
            listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloMedidorDeTanque", "Obrigatório"))
            ocorreuErro = True
        End If

        If ocorreuErro = True Then
            ' The code is formatted into the message, so an absent code appears as 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Modelo Medidor Tanque {0}", Me.CdModeloMedidorDeTanque.ToString()), Nothing, listExceptionVO)
        End If
    End Sub

#End Region

End Class
