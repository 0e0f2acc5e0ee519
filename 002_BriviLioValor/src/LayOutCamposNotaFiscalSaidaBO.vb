' Holds one field-layout record, keyed by a user person code and a field name, with its character
' count and left and top offsets in millimetres, and saves it through a DAL obtained from
' FabricaDeDados. _salvar picks the write: by edit mode it calls _incluir or _alterar, or it asks
' the DAL whether the key already exists. _alterar writes only when a freshly loaded clone differs
' from the values in memory. _validar runs before each write and rejects a missing key or, when
' altering, a stale checksum. The BancoDeDados reference is passed to every DAL call and reused by
' clones.
Imports BriviLio.Valor.Comum
Public Class LayOutCamposNotaFiscalSaidaBO

    Private _cdPessoaUsuaria As Integer

    Private _icSincronizado As Boolean

    Private _nmCampo As String

    Private _qtCaracter As Integer

    Private _qtDistanciaEsquerdaEmMilimetro As Integer

    Private _qtDistanciaTopoEmMilimetro As Integer

    ''' <summary>
    ''' Holds the stored checksum read by _consultar; _validar compares it with the database value,
    ''' but _objetoEIgual ignores it and its setter does not mark the object as changed.
    ''' </summary>
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As comum.Enumerador.TipoEdicao

    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set to True by the setters of the six data properties when a value really changes, and
    ''' cleared only by _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly; the reference becomes the
    ''' connection for every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As comum.BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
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
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCampo() As String
        Get
            Return _nmCampo
        End Get
        Set(ByVal value As String)
            ' VB's string equality treats Nothing and String.Empty as equal, so swapping one for
            ' the other does not count as a change.
            If Not _nmCampo = value Then
                _nmCampo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtCaracter() As Integer
        Get
            Return _qtCaracter
        End Get
        Set(ByVal value As Integer)
            If Not _qtCaracter = value Then
                _qtCaracter = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDistanciaEsquerdaEmMilimetro() As Integer
        Get
            Return _qtDistanciaEsquerdaEmMilimetro
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaEsquerdaEmMilimetro = value Then
                _qtDistanciaEsquerdaEmMilimetro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDistanciaTopoEmMilimetro() As Integer
        Get
            Return _qtDistanciaTopoEmMilimetro
        End Get
        Set(ByVal value As Integer)
            If Not _qtDistanciaTopoEmMilimetro = value Then
                _qtDistanciaTopoEmMilimetro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and skips every rule, including the checksum check.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so _icFoiAtualizado keeps its
    ''' value; NoEdicaoObjeto, IcSincronizando and BDados are left untouched.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmCampo = String.Empty
        _qtCaracter = 0
        _qtDistanciaEsquerdaEmMilimetro = 0
        _qtDistanciaTopoEmMilimetro = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls use the new reference, and so do clones made after this call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As comum.BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Both key parts are required before the database is touched; a NmCampo of Nothing also
        ' fails here because VB compares it as equal to String.Empty.
        If Me.CdPessoaUsuaria = 0 OrElse Me.NmCampo = String.Empty Then
            Throw New Exception("Erro na consulta da LayOutCamposNotaFiscalSaida, não foi informado o código para pesquisa")
        End If

        Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()
        Dim dr As Data.Common.DbDataReader = Nothing
        Try
            dr = _dal._consultar(BDados, Me.CdPessoaUsuaria, Me.NmCampo)
            ' If no row matches, every property keeps its current value and no error is raised.
            If dr.Read Then
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = dr.Item("Ic_Sincronizado") Else Me.IcSincronizado = False
                If Not dr.Item("Nm_Campo") Is DBNull.Value Then Me.NmCampo = dr.Item("Nm_Campo") Else Me.NmCampo = String.Empty
                If Not dr.Item("Qt_Caracter") Is DBNull.Value Then Me.QtCaracter = dr.Item("Qt_Caracter") Else Me.QtCaracter = 0
                If Not dr.Item("Qt_DistanciaEsquerdaEmMilimetro") Is DBNull.Value Then Me.QtDistanciaEsquerdaEmMilimetro = dr.Item("Qt_DistanciaEsquerdaEmMilimetro") Else Me.QtDistanciaEsquerdaEmMilimetro = 0
                If Not dr.Item("Qt_DistanciaTopoEmMilimetro") Is DBNull.Value Then Me.QtDistanciaTopoEmMilimetro = dr.Item("Qt_DistanciaTopoEmMilimetro") Else Me.QtDistanciaTopoEmMilimetro = 0
                If Not dr.Item("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = dr.Item("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' The setters used above may have set the flag, so it is cleared here to keep loaded
            ' values from counting as user edits; this happens even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released both when the read succeeds and
            ' when it throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = comum.Enumerador.TipoEdicao.Incluindo Then
                Call _incluir()
            ElseIf NoEdicaoObjeto = comum.Enumerador.TipoEdicao.Alterando Then
                Call _alterar()
            Else
                ' For any other edit mode the call acts as an upsert: an existing key leads to an
                ' update, and otherwise a new row is inserted.
                Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()
                If _dal._existe(BDados, Me.CdPessoaUsuaria, Me.NmCampo) Then
                    Call _alterar()
                Else
                    Call _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim OCdPessoaUsuaria As Integer
        Try
            Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()
            ' Validation runs before the DAL insert, so an invalid record throws
            ' ErroValidacaoException and nothing is written.
            Call _validar()
            _dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return OCdPessoaUsuaria
    End Function

    Friend Function _alterar()
        Try

            Call _validar()

            Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()

            ' This skips the DAL update when the stored row already matches. A change that touches
            ' only NoCheckSum is not compared, so it alone never causes a write.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()
            _dal._excluir(BDados, CdPessoaUsuaria, NmCampo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the six data properties but not NoCheckSum or the edit mode. _consultar
        ' then overwrites them with the stored row. If no row exists, the clone keeps the copied
        ' values, compares equal, and no update is sent.
        Dim objeto As LayOutCamposNotaFiscalSaidaBO = _clonarObjeto()
        objeto._consultar()
        Return Not _objetoEIgual(objeto)
    End Function

    Friend Function _clonarObjeto() As LayOutCamposNotaFiscalSaidaBO
        Dim objeto As New LayOutCamposNotaFiscalSaidaBO(BDados)

        With objeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmCampo = Me.NmCampo
            .QtCaracter = Me.QtCaracter
            .QtDistanciaEsquerdaEmMilimetro = Me.QtDistanciaEsquerdaEmMilimetro
            .QtDistanciaTopoEmMilimetro = Me.QtDistanciaTopoEmMilimetro
        End With

        Return objeto
    End Function

    ''' <summary>
    ''' Compares the two key fields and the four data fields in order and returns False at the first
    ''' mismatch.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) As Boolean
        With LayOutCamposNotaFiscalSaidaBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NmCampo = Me.NmCampo Then Return False
            If Not .QtCaracter = Me.QtCaracter Then Return False
            If Not .QtDistanciaEsquerdaEmMilimetro = Me.QtDistanciaEsquerdaEmMilimetro Then Return False
            If Not .QtDistanciaTopoEmMilimetro = Me.QtDistanciaTopoEmMilimetro Then Return False
            Return True
        End With
    End Function

    Private Function _consultarIdentificadorLayOutCamposNotaFiscalSaida(ByRef dal As ILayOutCamposNotaFiscalSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim _dal As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL()
        Dim _list As New List(Of ExceptionValidacaoVO)
        Dim algumErro As Boolean = False

        ' When syncing, the method exits before anything is checked, so even a zero code or an
        ' empty name passes.
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = comum.Enumerador.TipoEdicao.Alterando Then
            ' This is an optimistic concurrency check. If _consultar loaded checksum 7 and the
            ' stored value is now 8, the save is refused with an error reported under NmCampo.
            Dim noCheckSumOriginal As Integer = _dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NmCampo)
            If noCheckSumOriginal <> NoCheckSum Then
                _list.Add(New ExceptionValidacaoVO("NmCampo", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                algumErro = True
            End If
        End If
        If Me.CdPessoaUsuaria = 0 Then
            _list.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            algumErro = True
        End If

        If Me.NmCampo = String.Empty Then
            _list.Add(New ExceptionValidacaoVO("NmCampo", "Obrigatório"))
            algumErro = True
        End If

        ' All failed rules are collected first, so one exception reports every field error
        ' together, with the list passed along.
        If algumErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da LayOutCamposNotaFiscalSaida {0}", Me.NmCampo), Nothing, _list)
        End If

    End Sub

End Class
