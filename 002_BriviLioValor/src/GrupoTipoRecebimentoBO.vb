' Holds one GrupoTipoRecebimento record in memory and moves it to and from the database through a
' data-access object that FabricaDeDados builds for each operation. _consultar fills the
' properties from the row matching CdGrupoTipoRecebimento. _salvar chooses between _incluir and
' _alterar using NoEdicaoObjeto, or asks whether the key exists, and _excluir deletes by key.
' Before any write, _validar checks the key and, when altering, compares the stored checksum with
' the loaded one. _alterar writes only when a fresh re-read differs from this object, and every
' data call receives the BancoDeDados set at construction or by DefinirBDados.
Imports BriviLio.Valor.DAL
Imports System.Data.Common

Public Class GrupoTipoRecebimentoBO

#Region "Propriedades Private"

    Private _cdGrupoTipoRecebimento As Int32
    Private _dsGrupoTipoRecebimento As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Checksum loaded by _consultar. When altering, _validar compares it with the stored one, so
    ''' it must come from the same load the edits were made on. Its setter does not mark the object
    ''' as updated.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Drives both the branch taken in _salvar and whether _validar runs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips both the checksum check and the key check.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False, so a new object reports no update until a tracked setter
    ''' changes a value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades Públicas"


    Public Property CdGrupoTipoRecebimento As Int32
        Get
            Return _cdGrupoTipoRecebimento
        End Get
        Set(ByVal pValor As Int32)
            ' Only a real change raises the update flag. Assigning the same code again leaves
            ' FoiAtualizado as it was.
            If _cdGrupoTipoRecebimento <> pValor Then
                _cdGrupoTipoRecebimento = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsGrupoTipoRecebimento As String
        Get
            Return _dsGrupoTipoRecebimento
        End Get
        Set(ByVal pValor As String)
            ' VB string comparison treats Nothing and an empty string as equal, so swapping one
            ' for the other is not counted as a change.
            If _dsGrupoTipoRecebimento <> pValor Then
                _dsGrupoTipoRecebimento = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal pValor As Boolean)
            If _icSincronizado <> pValor Then
                _icSincronizado = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal pValor As Int32)
            _noCheckSum = pValor
        End Set
    End Property
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal pValor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = pValor
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal pValor As Boolean)
            _icSincronizando = pValor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the data fields to 0, an empty string and False. The update flag, edit mode, sync
    ''' flag and database reference keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdGrupoTipoRecebimento = Nothing
        _dsGrupoTipoRecebimento = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub


''' <summary>
''' True once any tracked setter has changed a value since construction or since the last
''' _consultar, which clears it.
''' </summary>
Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
End Function


Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
End Sub

    ''' <summary>
    ''' Efetua a consulta de um objeto GrupoTipoRecebimento existente
    ''' </summary>
    Friend Sub _consultar()

        ' An Int32 compared with Nothing is compared with 0, so code 0 counts as not informed and
        ' the query is refused.
        If Me.CdGrupoTipoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da GrupoTipoRecebimento, não foi informado o código para pesquisa")
        End If
        Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
        Dim dataReader As DbDataReader = Nothing
        Try

            dataReader = DAL._consultar(Me.BDados, Me.CdGrupoTipoRecebimento)
            ' Only the first row is read. If no row comes back, every property keeps its current
            ' value.
            If dataReader.Read Then
                If dataReader("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
                    ' Values are assigned through the property setters, which may raise the update
                    ' flag; the flag is cleared again after loading.
                    Me.CdGrupoTipoRecebimento = dataReader("Cd_GrupoTipoRecebimento")
                Else
                    Me.CdGrupoTipoRecebimento = Nothing
                End If
                If dataReader("Ds_GrupoTipoRecebimento") IsNot DBNull.Value Then
                    Me.DsGrupoTipoRecebimento = dataReader("Ds_GrupoTipoRecebimento")
                Else
                    Me.DsGrupoTipoRecebimento = String.Empty
                End If
                If dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dataReader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dataReader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If
            ' Cleared after loading, even when no row was found, so values just read are not
            ' reported as user changes.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when the query throws.
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Efetua o Salvamento (seja inclusão ou alteração) de um objeto GrupoTipoRecebimento no banco de dados.
    ''' </summary>
    Friend Sub _salvar()

        Try
            ' The edit mode decides the path. Any other mode asks the data layer whether the key
            ' exists and then alters or inserts. Only the explicit Alterando mode makes _validar
            ' check the checksum.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
                If (DAL._existe(Me.BDados, Me.CdGrupoTipoRecebimento)) Then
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
    ''' Efetua a inclusão de um objeto GrupoTipoRecebimento
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
            ' Validation runs before the insert, so a rejected object never reaches the data
            ' layer.
            Me._validar()
            DAL._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Efetua a alteração de um objeto GrupoTipoRecebimento
    ''' </summary>
    Friend Function _alterar()

        Try

            Me._validar()
            Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
            ' Skips the update when a fresh read of the row matches this object, for example when
            ' only NoCheckSum or NoEdicaoObjeto changed.
            If _registroFoiAlterado() Then
                DAL._alterar(Me.BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Efetua a exclusão de um objeto GrupoTipoRecebimento
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
            DAL._excluir(Me.BDados, Me.CdGrupoTipoRecebimento)


        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Verifica se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The copy shares BDados and the key, and _consultar then overwrites its fields with the
        ' stored row. If no row exists, the copy keeps this object's values and compares equal, so
        ' nothing is written.
        Dim objTempGrupoTipoRecebimento As GrupoTipoRecebimentoBO = _clonarObjeto()
        objTempGrupoTipoRecebimento._consultar()

        Return Not (_objetoEIgual(objTempGrupoTipoRecebimento))

    End Function

    ''' <summary>
    ''' Copies the key, the description and the sync flag, which are the fields _objetoEIgual
    ''' compares. The checksum and the edit mode stay at their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As GrupoTipoRecebimentoBO
        Dim GrupoTipoRecebimento As New GrupoTipoRecebimentoBO(Me.BDados)
        With GrupoTipoRecebimento
            .CdGrupoTipoRecebimento = Me.CdGrupoTipoRecebimento
            .DsGrupoTipoRecebimento = Me.DsGrupoTipoRecebimento
            .IcSincronizado = Me.IcSincronizado
        End With

        Return GrupoTipoRecebimento

    End Function

    ''' <summary>
    ''' Verifica se os dados de dois objetos GrupoTipoRecebimento são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) As Boolean

        ' Compares the three persisted fields in order and returns False at the first difference.
        ' Descriptions follow the same rule as the setter, where Nothing equals an empty string.
        With GrupoTipoRecebimentoBO
            If .CdGrupoTipoRecebimento <> CdGrupoTipoRecebimento Then
                Return False
            End If
            If .DsGrupoTipoRecebimento <> DsGrupoTipoRecebimento Then
                Return False
            End If
            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Consulta as chaves do GrupoTipoRecebimento
    ''' </summary>
    Private Function _consultarIdentificadorGrupoTipoRecebimento(ByRef dal As IGrupoTipoRecebimentoDAL) As Int32
        ' Passes the current database to the data layer and returns its result without touching
        ' any property.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Efetua a validação do objeto
    ''' </summary>
    Private Sub _validar()


        Dim DAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False

        ' During synchronisation, validation is skipped entirely, so even code 0 is accepted.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Example: the object was loaded with NoCheckSum 5 and the row now stores 6, so the
        ' alteration is rejected as out of date.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            Dim CheckSum = DAL._obterNoCheckSum(Me.BDados, CdGrupoTipoRecebimento)
            If CheckSum <> Me.NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdGrupoTipoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        ' Errors are collected before throwing, so an out-of-date checksum and a missing code (0)
        ' are reported together in one exception.
        If Me.CdGrupoTipoRecebimento = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("CdGrupoTipoRecebimento", "Obrigatório"))
            possuiErro = True
        End If

        If possuiErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Grupo Tipo Recebimento {0}", Me.CdGrupoTipoRecebimento.ToString), Nothing, listaErros)
        End If

    End Sub

#End Region

End Class
