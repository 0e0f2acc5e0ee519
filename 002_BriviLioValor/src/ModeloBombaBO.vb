' Holds one pump model record and moves it to and from storage. The record's fields are
' manufacturer code, model code, description, sync flag, pump type number, manufacturer name and
' checksum. Storage is reached through an IModeloBombaDAL obtained from FabricaDeDados, using the
' BancoDeDados given to the constructor. The data setters raise a dirty flag only on a real
' change, and _consultar clears that flag after loading. _salvar picks insert or update from
' NoEdicaoObjeto, and asks the DAL whether the code exists when neither mode is set. Both paths
' run _validar first, and an update also reloads the stored row into a clone and writes only when
' the compared fields differ.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ModeloBombaBO

#Region " Propriedades "

    Dim _cdFabricanteBomba As Int32
    Public Property CdFabricanteBomba() As Int32
        Get
            Return Me._cdFabricanteBomba
        End Get
        Set(value As Int32)
            ' The comparison before assigning keeps the dirty flag False when the same value is
            ' written again, as happens when _consultar loads values that already match.
            If Not Me._cdFabricanteBomba = value Then
                Me._cdFabricanteBomba = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _cdModeloBomba As Int32
    Public Property CdModeloBomba() As Int32
        Get
            Return Me._cdModeloBomba
        End Get
        Set(value As Int32)
            If Not Me._cdModeloBomba = value Then
                Me._cdModeloBomba = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _dsModeloBomba As String
    Public Property DsModeloBomba() As String
        Get
            Return Me._dsModeloBomba
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so setting an unset
            ' description to an empty string does not mark the object as changed.
            If Not Me._dsModeloBomba = value Then
                Me._dsModeloBomba = value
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

    Dim _noTipoBomba As Int32
    Public Property NoTipoBomba() As Int32
        Get
            Return Me._noTipoBomba
        End Get
        Set(value As Int32)
            If Not Me._noTipoBomba = value Then
                Me._noTipoBomba = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _nmFabricanteBomba As String
    Public Property NmFabricanteBomba() As String
        Get
            Return Me._nmFabricanteBomba
        End Get
        Set(value As String)
            If Not Me._nmFabricanteBomba = value Then
                Me._nmFabricanteBomba = value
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
            ' Unlike the data properties, the checksum setter never raises the dirty flag, so
            ' loading or assigning a checksum leaves FoiAtualizado as it was.
            Me._noCheckSum = value
        End Set
    End Property

    Dim _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            ' This value selects the branch taken in _salvar and decides whether _validar runs the
            ' checksum test. It never touches the dirty flag.
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Dim _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            ' While this is True, _validar returns at once and none of its rules apply.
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
    ''' The fields are written directly rather than through the properties, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and the connection keep their values. Nothing on Int32 and
    ''' Boolean fields yields 0 and False.
    ''' </summary>
    Public Sub Limpar()
        Me._cdFabricanteBomba = Nothing
        Me._cdModeloBomba = Nothing
        Me._dsModeloBomba = String.Empty
        Me._icSincronizado = Nothing
        Me._noTipoBomba = Nothing
        Me._nmFabricanteBomba = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    ' campos de controle
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Returns True once any flagged property has changed since creation or since the last
    ''' _consultar, and Limpar does not reset it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Dim _idConexaoCarregada As Int32
    ''' <summary>
    ''' Replaces the connection used by every later DAL call. The ByRef parameter is only read here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend, so instances are created only from inside this assembly, each already bound to a
    ''' connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for CdModeloBomba. A code of 0 equals Nothing and is refused before any
    ''' DAL call.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdModeloBomba = Nothing Then
            Throw New Exception("Erro na consulta da ModeloBomba, não foi informado o código para pesquisa")
        Else
            Dim _dal As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
            Dim reader As DbDataReader = Nothing
            Try
                reader = _dal._consultar(Me.BDados, Me.CdModeloBomba)
                ' If no row matches, every field keeps its current value, yet the dirty flag is
                ' still cleared below.
                If reader.Read Then
                    ' Each column goes through its property, so DBNull becomes 0, False or an
                    ' empty string. This reload can raise the flag, which is why the flag is reset
                    ' after the read.
                    If Not reader("Cd_FabricanteBomba") Is DBNull.Value Then Me.CdFabricanteBomba = reader("Cd_FabricanteBomba") Else Me.CdFabricanteBomba = Nothing
                    If Not reader("Cd_ModeloBomba") Is DBNull.Value Then Me.CdModeloBomba = reader("Cd_ModeloBomba") Else Me.CdModeloBomba = Nothing
                    If Not reader("Ds_ModeloBomba") Is DBNull.Value Then Me.DsModeloBomba = reader("Ds_ModeloBomba") Else Me.DsModeloBomba = String.Empty
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If Not reader("No_TipoBomba") Is DBNull.Value Then Me.NoTipoBomba = reader("No_TipoBomba") Else Me.NoTipoBomba = Nothing
                    If Not reader("Nm_FabricanteBomba") Is DBNull.Value Then Me.NmFabricanteBomba = reader("Nm_FabricanteBomba") Else Me.NmFabricanteBomba = String.Empty
                    If Not reader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0
                End If
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed whether the read succeeded or threw.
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
                ' With neither Inclusao nor Alteracao set, the existence of CdModeloBomba decides
                ' the path. On this path _validar skips the checksum test, because that test needs
                ' NoEdicaoObjeto to be Alteracao.
                Dim _ModeloBombaDAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
                If _ModeloBombaDAL._existe(Me.BDados, Me.CdModeloBomba) = True Then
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
    ''' Validates before inserting, so an object with code 0 is rejected before the DAL sees it. The
    ''' whole object is passed for the DAL to read.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _ModeloBombaDAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
            Me._validar()
            _ModeloBombaDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum or a missing code throws before the stored row is
    ''' read for comparison.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim _ModeloBombaDAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
            ' The write is skipped when the stored and in-memory compared fields already match.
            If Me._registroFoiAlterado Then
                _ModeloBombaDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _ModeloBombaDAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
            _ModeloBombaDAL._excluir(Me.BDados, Me.CdModeloBomba)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Example: the description is 'X' in memory and 'Y' in the stored row. The clone carries code
    ''' 5, _consultar overwrites its description with 'Y', the comparison fails and the result is
    ''' True. If no row has code 5, the clone keeps the copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ModeloBombaOld As ModeloBombaBO = Me._clonarObjeto()
        ModeloBombaOld._consultar()
        Return Not Me._objetoEIgual(ModeloBombaOld)
    End Function

    ''' <summary>
    ''' Copies the five compared fields onto a new object that shares the same connection. The code
    ''' is what _consultar needs, and the other fields matter only when no stored row is found.
    ''' </summary>
    Friend Function _clonarObjeto() As ModeloBombaBO
        Dim _ModeloBombaBO = New ModeloBombaBO(Me.BDados)
        With _ModeloBombaBO
            .CdFabricanteBomba = Me.CdFabricanteBomba
            .CdModeloBomba = Me.CdModeloBomba
            .DsModeloBomba = Me.DsModeloBomba
            .IcSincronizado = Me.IcSincronizado
            .NoTipoBomba = Me.NoTipoBomba
        End With
        Return _ModeloBombaBO
    End Function

    ''' <summary>
    ''' Manufacturer name and checksum are not compared, so a change limited to them does not count
    ''' as an alteration.
    ''' </summary>
    Friend Function _objetoEIgual(ModeloBombaBO As ModeloBombaBO) As Boolean
        With ModeloBombaBO
            If Not .CdFabricanteBomba = Me.CdFabricanteBomba Then
                Return False
            ElseIf Not .CdModeloBomba = Me.CdModeloBomba Then
                Return False
            ElseIf Not .DsModeloBomba = Me.DsModeloBomba Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoTipoBomba = Me.NoTipoBomba Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorModeloBomba(ByRef dal As IModeloBombaDAL) As Int32
        ' Asks the DAL for an identifier over this object's connection.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule before throwing, so one ErroValidacaoException lists both a stale
    ''' checksum and a missing code when both apply.
    ''' </summary>
    Private Sub _validar()
        Dim _dal As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
        Dim listExceptionVO As New List(Of ExceptionValidacaoVO)
        Dim ocorreuErro As Boolean = False

        ' obteve sincronizacao, então desconsiderar as regras
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' The checksum kept from load time must equal the one now stored. If the stored
            ' checksum has since changed, the update is refused.
            If Not _dal._obterNoCheckSum(Me.BDados, Me.CdModeloBomba) = Me.NoCheckSum Then
                listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloBomba ", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuErro = True
            End If
        End If

        ' A code of 0 is treated as not given.
        If Me.CdModeloBomba = Nothing Then
            listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloBomba ", "Obrigatório"))
            ocorreuErro = True
        End If

        If ocorreuErro = True Then
            ' The message embeds the code, so a missing code shows as 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Modelo Bamba {0}", Me.CdModeloBomba.ToString()), Nothing, listExceptionVO)
        End If
    End Sub

#End Region

End Class
