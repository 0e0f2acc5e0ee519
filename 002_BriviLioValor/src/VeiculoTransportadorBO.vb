' Holds one vehicle-transport record in memory and moves it to and from the database through a DAL
' object obtained from FabricaDeDados. Data property setters raise a change flag when a value
' differs, and _consultar fills the fields from a data reader and then clears that flag. _salvar
' picks _incluir or _alterar from NoEdicaoObjeto, or asks the DAL whether the key exists when
' neither mode is set. _alterar writes only when a copy reloaded from the database differs in the
' compared fields. _validar rejects edits whose NoCheckSum no longer matches the stored one, and
' the UF object is cached per Contexto.IdConexao.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Public Class VeiculoTransportadorBO

#Region "DECLARAÇÕES"

    Private _conexao As DbConnection
    Private _cdUF As Integer
    Private _cdVeiculoTransportador As Integer
    Private _dsPlaca As String
    Private _dsRenavam As String
    Private _icSincronizado As Boolean
    Private _noPropriedade As Integer
    Private _noTipoCarroceria As Integer
    Private _noTipoRodado As Integer
    Private _noTipoVeiculo As Integer
    Private _qtCapacidadeKg As Integer
    Private _qtCapacidadeM3 As Integer
    Private _qtTaraKg As Integer
    Private _dsPropriedade As String
    Private _dsTipoCarroceria As String
    Private _dsTipoRodado As String
    Private _dsTipoVeiculo As String
    ''' <summary>
    ''' Checksum read with the record; when editing, _validar compares it with the value currently
    ''' stored to detect a stale copy.
    ''' </summary>
    Private _noCheckSum As Integer


    ''' <summary>
    ''' Edit mode: selects the path taken by _salvar and is the only case in which _validar runs the
    ''' checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so no checksum check is made during synchronisation.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False; each data setter sets it to True on a real
    ''' change, and _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Connection id in force when _ufBO was built; _obterUF rebuilds the cache when
    ''' Contexto.IdConexao no longer equals it.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    Friend _ufBO As UFBO

    ''' <summary>
    ''' The same BancoDeDados is passed to every DAL call and to the clones and UFBO objects this
    ''' class creates.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "PROPRIEDADES"

    Public Property CdUF() As Integer
        Get
            Return _cdUF
        End Get
        Set(ByVal value As Integer)
            ' Setters raise the change flag only when the value differs, so assigning the current
            ' value leaves FoiAtualizado as it was.
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculoTransportador() As Integer
        Get
            Return _cdVeiculoTransportador
        End Get
        Set(ByVal value As Integer)
            If _cdVeiculoTransportador <> value Then
                _cdVeiculoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPlaca() As String
        Get
            Return _dsPlaca
        End Get
        Set(ByVal value As String)
            ' VB string <> treats Nothing and String.Empty as equal, so changing Nothing to ""
            ' does not raise the change flag.
            If _dsPlaca <> value Then
                _dsPlaca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsRenavam() As String
        Get
            Return _dsRenavam
        End Get
        Set(ByVal value As String)
            If _dsRenavam <> value Then
                _dsRenavam = value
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

    Public Property NoPropriedade() As Integer
        Get
            Return _noPropriedade
        End Get
        Set(ByVal value As Integer)
            If _noPropriedade <> value Then
                _noPropriedade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoCarroceria() As Integer
        Get
            Return _noTipoCarroceria
        End Get
        Set(ByVal value As Integer)
            If _noTipoCarroceria <> value Then
                _noTipoCarroceria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoRodado() As Integer
        Get
            Return _noTipoRodado
        End Get
        Set(ByVal value As Integer)
            If _noTipoRodado <> value Then
                _noTipoRodado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoVeiculo() As Integer
        Get
            Return _noTipoVeiculo
        End Get
        Set(ByVal value As Integer)
            If _noTipoVeiculo <> value Then
                _noTipoVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtCapacidadeKg() As Integer
        Get
            Return _qtCapacidadeKg
        End Get
        Set(ByVal value As Integer)
            If _qtCapacidadeKg <> value Then
                _qtCapacidadeKg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtCapacidadeM3() As Integer
        Get
            Return _qtCapacidadeM3
        End Get
        Set(ByVal value As Integer)
            If _qtCapacidadeM3 <> value Then
                _qtCapacidadeM3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTaraKg() As Integer
        Get
            Return _qtTaraKg
        End Get
        Set(ByVal value As Integer)
            If _qtTaraKg <> value Then
                _qtTaraKg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPropriedade() As String
        Get
            Return _dsPropriedade
        End Get
        Set(ByVal value As String)
            If _dsPropriedade <> value Then
                _dsPropriedade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoCarroceria() As String
        Get
            Return _dsTipoCarroceria
        End Get
        Set(ByVal value As String)
            If _dsTipoCarroceria <> value Then
                _dsTipoCarroceria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoRodado() As String
        Get
            Return _dsTipoRodado
        End Get
        Set(ByVal value As String)
            If _dsTipoRodado <> value Then
                _dsTipoRodado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoVeiculo() As String
        Get
            Return _dsTipoVeiculo
        End Get
        Set(ByVal value As String)
            If _dsTipoVeiculo <> value Then
                _dsTipoVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter and the next two do not raise the change flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "MÉTODOS PÚBLICOS"

    ''' <summary>
    ''' Writes the fields directly, so the change flag, edit mode, synchronising flag and cached UF
    ''' are all left as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdUF = 0
        _cdVeiculoTransportador = 0
        _dsPlaca = String.Empty
        _dsRenavam = String.Empty
        ' Nothing assigned to a Boolean field stores False.
        _icSincronizado = Nothing
        _noPropriedade = 0
        _noTipoCarroceria = 0
        _noTipoRodado = 0
        _noTipoVeiculo = 0
        _qtCapacidadeKg = 0
        _qtCapacidadeM3 = 0
        _qtTaraKg = 0
        _dsPropriedade = String.Empty
        _dsTipoCarroceria = String.Empty
        _dsTipoRodado = String.Empty
        _dsTipoVeiculo = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any data setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls and clones use the new handle; an existing _ufBO keeps the handle it was
    ''' built with until _obterUF rebuilds it.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "MÉTODOS INTERNOS"

    Friend Sub _consultar()
        ' Comparing an Integer with Nothing tests for 0, so a record with code 0 cannot be
        ' queried.
        If CdVeiculoTransportador = Nothing Then Throw New Exception("Erro na consulta da VeiculoTransportador, não foi informado o código para pesquisa")
        Dim dal As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
        Dim dr As DbDataReader = Nothing
        Try
            ' Only the first row the reader returns is used; when no row comes back, every field
            ' keeps its current value.
            dr = dal._consultar(BDados, CdVeiculoTransportador, "")
            If dr.Read Then

                ' DBNull maps to 0, String.Empty or False. Assigning through the setters raises
                ' the change flag, which is cleared after the row is read.
                If Not dr("Cd_UF") Is System.DBNull.Value Then CdUF = dr("Cd_UF") Else CdUF = 0
                If Not dr("Cd_VeiculoTransportador") Is System.DBNull.Value Then CdVeiculoTransportador = dr("Cd_VeiculoTransportador") Else CdVeiculoTransportador = 0
                If Not dr("Ds_Placa") Is System.DBNull.Value Then DsPlaca = dr("Ds_Placa") Else DsPlaca = String.Empty
                If Not dr("Ds_Renavam") Is System.DBNull.Value Then DsRenavam = dr("Ds_Renavam") Else DsRenavam = String.Empty
                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
                If Not dr("No_Propriedade") Is System.DBNull.Value Then NoPropriedade = dr("No_Propriedade") Else NoPropriedade = 0
                If Not dr("No_TipoCarroceria") Is System.DBNull.Value Then NoTipoCarroceria = dr("No_TipoCarroceria") Else NoTipoCarroceria = 0
                If Not dr("No_TipoRodado") Is System.DBNull.Value Then NoTipoRodado = dr("No_TipoRodado") Else NoTipoRodado = 0
                If Not dr("No_TipoVeiculo") Is System.DBNull.Value Then NoTipoVeiculo = dr("No_TipoVeiculo") Else NoTipoVeiculo = 0
                If Not dr("Qt_CapacidadeKg") Is System.DBNull.Value Then QtCapacidadeKg = dr("Qt_CapacidadeKg") Else QtCapacidadeKg = 0
                If Not dr("Qt_CapacidadeM3") Is System.DBNull.Value Then QtCapacidadeM3 = dr("Qt_CapacidadeM3") Else QtCapacidadeM3 = 0
                If Not dr("Qt_TaraKg") Is System.DBNull.Value Then QtTaraKg = dr("Qt_TaraKg") Else QtTaraKg = 0
                If Not dr("Ds_Propriedade") Is System.DBNull.Value Then DsPropriedade = dr("Ds_Propriedade") Else DsPropriedade = String.Empty
                If Not dr("Ds_TipoCarroceria") Is System.DBNull.Value Then DsTipoCarroceria = dr("Ds_TipoCarroceria") Else DsTipoCarroceria = String.Empty
                If Not dr("Ds_TipoRodado") Is System.DBNull.Value Then DsTipoRodado = dr("Ds_TipoRodado") Else DsTipoRodado = String.Empty
                If Not dr("Ds_TipoVeiculo") Is System.DBNull.Value Then DsTipoVeiculo = dr("Ds_TipoVeiculo") Else DsTipoVeiculo = String.Empty
                If Not dr("No_CheckSum") Is System.DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0

            End If
            ' Cleared even when no row was read, so a failed lookup still looks unmodified.
            _icFoiAtualizado = Nothing
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                ' The reader is closed on success and on error alike.
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then
                _alterar()
            Else
                Dim dAL As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
                If dAL._existe(BDados, CdVeiculoTransportador) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try

            Dim dal As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL

            ' A zero code is replaced by a new identifier from the DAL before validation, so the
            ' object keeps that code even if validation or the insert then throws.
            If CdVeiculoTransportador = 0 Then
                CdVeiculoTransportador = _consultarIdentificadorVeiculoTransportador(dal)
            End If

            ' When Incluindo, and in the upsert path of _salvar, the mode is not Editando, so the
            ' checksum check is skipped.
            _validar()

            dal._incluir(BDados, Me)
            Return CdVeiculoTransportador

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the comparison, so a stale checksum throws even when no field
            ' differs from the database.
            _validar()
            Dim dAL As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
            ' Example: if the database holds Qt_TaraKg 5000 and this object holds 5200, the
            ' comparison fails on QtTaraKg and the update runs; with all compared fields equal,
            ' nothing is written.
            If _registroFoiAlterado() Then
                dAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
            ' Deletes by key alone; no validation or checksum check is made.
            dal._excluir(BDados, CdVeiculoTransportador)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the same key and handle. Reloading it leaves this object untouched,
        ' and if the row is missing the clone keeps the copied values and compares equal.
        Dim VeiculoTransportadorBOConsulta As VeiculoTransportadorBO = _clonarObjeto()
        VeiculoTransportadorBOConsulta._consultar()
        Return Not _objetoEIgual(VeiculoTransportadorBOConsulta)
    End Function

    Friend Function _clonarObjeto() As VeiculoTransportadorBO
        ' Only the twelve stored data fields are copied; the descriptions, NoCheckSum and edit
        ' mode keep their defaults.
        _clonarObjeto = New VeiculoTransportadorBO(BDados) With {
            .CdUF = CdUF,
            .CdVeiculoTransportador = CdVeiculoTransportador,
            .DsPlaca = DsPlaca,
            .DsRenavam = DsRenavam,
            .IcSincronizado = IcSincronizado,
            .NoPropriedade = NoPropriedade,
            .NoTipoCarroceria = NoTipoCarroceria,
            .NoTipoRodado = NoTipoRodado,
            .NoTipoVeiculo = NoTipoVeiculo,
            .QtCapacidadeKg = QtCapacidadeKg,
            .QtCapacidadeM3 = QtCapacidadeM3,
            .QtTaraKg = QtTaraKg
        }
    End Function

    ''' <summary>
    ''' Compares the same twelve fields that _clonarObjeto copies. A change only to a description or
    ''' to NoCheckSum is therefore not seen as a change to the record.
    ''' </summary>
    Friend Function _objetoEIgual(VeiculoTransportadorBO As VeiculoTransportadorBO) As Boolean
        With VeiculoTransportadorBO
            If .CdUF <> CdUF Then Return False
            If .CdVeiculoTransportador <> CdVeiculoTransportador Then Return False
            If .DsPlaca <> DsPlaca Then Return False
            If .DsRenavam <> DsRenavam Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoPropriedade <> NoPropriedade Then Return False
            If .NoTipoCarroceria <> NoTipoCarroceria Then Return False
            If .NoTipoRodado <> NoTipoRodado Then Return False
            If .NoTipoVeiculo <> NoTipoVeiculo Then Return False
            If .QtCapacidadeKg <> QtCapacidadeKg Then Return False
            If .QtCapacidadeM3 <> QtCapacidadeM3 Then Return False
            If .QtTaraKg <> QtTaraKg Then Return False
            Return True
        End With
    End Function

#End Region

#Region "MÉTODOS PRIVADOS"

    Private Function _consultarIdentificadorVeiculoTransportador(ByRef dal As IVeiculoTransportadorDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Friend Function _obterUF(Optional ByVal IcRefresh As Boolean = False) As UFBO
        ' Or evaluates both sides, which is harmless here because the right side does not touch
        ' _ufBO.
        If _ufBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            _ufBO = New UFBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        ' A UF code of 0 cannot be looked up, so the call throws before any query.
        If CdUF = Nothing Then
            Dim Cmp = String.Empty
            Cmp = "Cduf"
            Throw New Exception(" 'Na MotoristaBO' quando foi pesquisar uf não foi informado o código " + Cmp)
        End If
        ' Without IcRefresh, a cached object already holding this code is returned without a
        ' query; IcRefresh forces a reload.
        If Not IcRefresh Then
            If CdUF = _ufBO.CdUF Then Return _ufBO
        End If
        Try
            With _ufBO
                .CdUF = _cdUF
                ._consultar()
            End With
        Catch ex As Exception
            ' The cache is dropped on failure so the next call builds a fresh UFBO instead of
            ' reusing a half-loaded one.
            _ufBO = Nothing
            Throw ex
        End Try
        Return _ufBO
    End Function

    Private Sub _validar()
        Dim dal As IVeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL

        Dim lst As New List(Of ExceptionValidacaoVO)
        Dim algumErroOcorreu As Boolean = False
        If IcSincronizando Then Return

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then

            ' Example: this object was loaded with checksum 17, but the stored value is now 18, so
            ' Ret differs and the edit is rejected.
            Dim Ret = dal._obterNoCheckSum(BDados, CdVeiculoTransportador)

            If Not Ret = NoCheckSum Then
                lst.Add(New ExceptionValidacaoVO("CdVeiculoTransportador", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                algumErroOcorreu = True
            End If
        End If


        ' All collected errors go into one exception whose message includes the record code.
        If algumErroOcorreu Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdVeiculoTransportador.ToString), Nothing, lst)
    End Sub

#End Region

End Class
