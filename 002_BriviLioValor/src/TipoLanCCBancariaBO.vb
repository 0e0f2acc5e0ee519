' Holds one TipoLanCCBancaria record in memory and moves it to and from the database through the
' data-access object that FabricaDeDados builds for it. Property setters mark the object as
' changed only when a value really differs. _consultar fills the fields from the stored row and
' clears that mark. _salvar picks insert or update from NoEdicaoObjeto, and when the mode is
' neither it asks the data layer whether the code exists. Both write paths run _validar first, and
' updates also reload a clone and compare it field by field, so an unchanged record is not written
' again.
Imports System.Data.Common

Public Class TipoLanCCBancariaBO

#Region "Atributos"

Private _cdContaDespesa As Integer
''' <summary>
''' Stored as a Byte, so only codes 0 to 255 fit; 0 means no code, which _consultar refuses and
''' _validar reports as required.
''' </summary>
Private _cdTipoLanCCBancaria As Byte
Private _flDigitarNumero As Boolean
Private _flPermitirDuplicidadeNumero As Boolean
Private _flPermitirFavorecido As Boolean
Private _flPermitirNaoDigDtLanConta As Boolean
Private _flPermitirValorNegativo As Boolean
Private _flPermitirValorPositivo As Boolean
Private _icSincronizado As Boolean
Private _nmTipoLanCCBancaria As String
''' <summary>
''' Checksum of the stored row, read by _consultar; in Alterar mode _validar compares it with the
''' current database value before an update is allowed.
''' </summary>
Private _noCheckSum As Integer
''' <summary>
''' Chooses the path taken by _salvar and turns on the checksum check in _validar.
''' </summary>
Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
''' <summary>
''' While true, _validar returns at once and neither of its checks runs.
''' </summary>
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados

''' <summary>
''' Set by the data setters on a real change and cleared only at the end of _consultar; Limpar
''' writes fields directly and leaves it as it is.
''' </summary>
Private _icFoiAtualizado As Boolean = False
Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores Default e Parametrizado"

''' <summary>
''' Stores the handle only; no database work happens until a load or save method runs.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
End Sub

#End Region

#Region "Propriedades"

Public Property CdContaDespesa() As Integer
    Get
        Return Me._cdContaDespesa
    End Get
    Set(ByVal value As Integer)
        ' Assigning 7 when the field already holds 7 leaves the change flag alone; every data
        ' setter below follows the same rule.
        If Me._cdContaDespesa <> value Then
            Me._cdContaDespesa = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property CdTipoLanCCBancaria() As Byte
    Get
        Return Me._cdTipoLanCCBancaria
    End Get
    Set(ByVal value As Byte)
        If Me._cdTipoLanCCBancaria <> value Then
            Me._cdTipoLanCCBancaria = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlDigitarNumero() As Boolean
    Get
        Return Me._flDigitarNumero
    End Get
    Set(ByVal value As Boolean)
        If Me._flDigitarNumero <> value Then
            Me._flDigitarNumero = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlPermitirDuplicidadeNumero() As Boolean
    Get
        Return Me._flPermitirDuplicidadeNumero
    End Get
    Set(ByVal value As Boolean)
        If Me._flPermitirDuplicidadeNumero <> value Then
            Me._flPermitirDuplicidadeNumero = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlPermitirFavorecido() As Boolean
    Get
        Return Me._flPermitirFavorecido
    End Get
    Set(ByVal value As Boolean)
        If Me._flPermitirFavorecido <> value Then
            Me._flPermitirFavorecido = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlPermitirNaoDigDtLanConta() As Boolean
    Get
        Return Me._flPermitirNaoDigDtLanConta
    End Get
    Set(ByVal value As Boolean)
        If Me._flPermitirNaoDigDtLanConta <> value Then
            Me._flPermitirNaoDigDtLanConta = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlPermitirValorNegativo() As Boolean
    Get
        Return Me._flPermitirValorNegativo
    End Get
    Set(ByVal value As Boolean)
        If Me._flPermitirValorNegativo <> value Then
            Me._flPermitirValorNegativo = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property FlPermitirValorPositivo() As Boolean
    Get
        Return Me._flPermitirValorPositivo
    End Get
    Set(ByVal value As Boolean)
        If Me._flPermitirValorPositivo <> value Then
            Me._flPermitirValorPositivo = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property IcSincronizado() As Boolean
    Get
        Return Me._icSincronizado
    End Get
    Set(ByVal value As Boolean)
        If Me._icSincronizado <> value Then
            Me._icSincronizado = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property NmTipoLanCCBancaria() As String
    Get
        Return Me._nmTipoLanCCBancaria
    End Get
    Set(ByVal value As String)
        ' VB string comparison treats Nothing and an empty string as equal, so assigning "" to a
        ' never-loaded name does not mark the object as changed.
        If Me._nmTipoLanCCBancaria <> value Then
            Me._nmTipoLanCCBancaria = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

''' <summary>
''' Unlike the data properties, this setter and the two below never touch the change flag, so
''' loading a checksum or switching edit mode is not counted as a change.
''' </summary>
Public Property NoCheckSum() As Integer
    Get
        Return Me._noCheckSum
    End Get
    Set(ByVal value As Integer)
        Me._noCheckSum = value
    End Set
End Property

Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
    Get
        Return Me._noEdicaoObjeto
    End Get
    Set(ByVal value As Comum.Enumerador.TipoEdicao)
        Me._noEdicaoObjeto = value
    End Set
End Property

Public Property IcSincronizando() As Boolean
    Get
        Return Me._icSincronizando
    End Get
    Set(ByVal value As Boolean)
        Me._icSincronizando = value
    End Set
End Property

Public ReadOnly Property BDados() As BancoDeDados
    Get
        Return Me._BDados
    End Get
End Property

''' <summary>
''' Limpa o objeto para uma nova utilização
''' </summary>
Public Sub Limpar()
    ' Fields are written directly, bypassing the setters, so the change flag, edit mode, sync flag
    ' and database handle keep their values; Nothing yields 0 or False for each numeric and
    ' boolean field.
    Me._cdContaDespesa = Nothing
    Me._cdTipoLanCCBancaria = Nothing
    Me._flDigitarNumero = Nothing
    Me._flPermitirDuplicidadeNumero = Nothing
    Me._flPermitirFavorecido = Nothing
    Me._flPermitirNaoDigDtLanConta = Nothing
    Me._flPermitirValorNegativo = Nothing
    Me._flPermitirValorPositivo = Nothing
    Me._icSincronizado = Nothing
    Me._nmTipoLanCCBancaria = String.Empty
    Me._noCheckSum = Nothing
End Sub

''' <summary>
''' Indica se o objeto foi atualizado
''' </summary>
''' <returns>Retorna verdadeiro se tem alterações no objeto e falso se o objeto não foi alterado</returns>
Public Function FoiAtualizado() As Boolean
    ' True after any real setter change since the last _consultar, including the changes
    ' _consultar itself makes while copying the row, because the flag is only cleared at its end.
    Return Me._icFoiAtualizado
End Function

''' <summary>
''' Define o banco de dados do objeto
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    ' Later loads, saves and clones use the new handle, since _clonarObjeto passes on whatever
    ' handle is current.
    Me._BDados = BDados
End Sub

#End Region

#Region "Métodos Privados"

''' <summary>
''' Reloads every data field from the row matching CdTipoLanCCBancaria, turning DBNull columns into
''' 0, False or an empty string. If no row comes back the fields keep their values, but the change
''' flag is still cleared.
''' </summary>
Friend Sub _consultar()
    If (Me.CdTipoLanCCBancaria = 0) Then
        Throw New Exception("Erro na consulta da TipoLanCCBancaria, não foi informado o código para pesquisa")
    End If

    Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
    Dim DR As DbDataReader = Nothing

    Try
        ' The reader returned by the data layer stays open until the Finally block below.
        DR = DAO._consultar(Me.BDados, Me.CdTipoLanCCBancaria)

        If (DR.Read) Then
            If (DR("Cd_ContaDespesa") IsNot DBNull.Value) Then
                Me.CdContaDespesa = DR("Cd_ContaDespesa")
            Else
                Me.CdContaDespesa = 0
            End If

            If (DR("Cd_TipoLanCCBancaria") IsNot DBNull.Value) Then
                Me.CdTipoLanCCBancaria = DR("Cd_TipoLanCCBancaria")
            Else
                Me.CdTipoLanCCBancaria = 0
            End If

            If (DR("Fl_DigitarNumero") IsNot DBNull.Value) Then
                Me.FlDigitarNumero = DR("Fl_DigitarNumero")
            Else
                Me.FlDigitarNumero = False
            End If

            If (DR("Fl_PermitirDuplicidadeNumero") IsNot DBNull.Value) Then
                Me.FlPermitirDuplicidadeNumero = DR("Fl_PermitirDuplicidadeNumero")
            Else
                Me.FlPermitirDuplicidadeNumero = False
            End If

            If (DR("Fl_PermitirFavorecido") IsNot DBNull.Value) Then
                Me.FlPermitirFavorecido = DR("Fl_PermitirFavorecido")
            Else
                Me.FlPermitirFavorecido = False
            End If

            If (DR("Fl_PermitirNaoDigDt_LanConta") IsNot DBNull.Value) Then
                Me.FlPermitirNaoDigDtLanConta = DR("Fl_PermitirNaoDigDt_LanConta")
            Else
                Me.FlPermitirNaoDigDtLanConta = False
            End If

            If (DR("Fl_PermitirValorNegativo") IsNot DBNull.Value) Then
                Me.FlPermitirValorNegativo = DR("Fl_PermitirValorNegativo")
            Else
                Me.FlPermitirValorNegativo = False
            End If

            If (DR("Fl_PermitirValorPositivo") IsNot DBNull.Value) Then
                Me.FlPermitirValorPositivo = DR("Fl_PermitirValorPositivo")
            Else
                Me.FlPermitirValorPositivo = False
            End If

            If (DR("Ic_Sincronizado") IsNot DBNull.Value) Then
                Me.IcSincronizado = DR("Ic_Sincronizado")
            Else
                Me.IcSincronizado = False
            End If

            If (DR("Nm_TipoLanCCBancaria") IsNot DBNull.Value) Then
                Me.NmTipoLanCCBancaria = DR("Nm_TipoLanCCBancaria")
            Else
                Me.NmTipoLanCCBancaria = String.Empty
            End If

            If (DR("No_CheckSum") IsNot DBNull.Value) Then
                Me.NoCheckSum = DR("No_CheckSum")
            Else
                Me.NoCheckSum = 0
            End If

        End If

        ' Reached whether or not a row was read, so a load always ends with the object counted as
        ' unchanged.
        Me._icFoiAtualizado = False
    Catch ex As Exception
        Throw ex
    Finally
        ' DR stays Nothing if the data-layer call itself threw, so the reader is closed only when
        ' one was obtained.
        If (DR IsNot Nothing) Then
            DR.Close()
        End If
    End Try
End Sub

''' <summary>
''' With any other edit mode the database decides: an existing code 5 is updated through _alterar,
''' and a code that is not stored yet is inserted through _incluir.
''' </summary>
Friend Sub _salvar()
    Try
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            _incluir()
        ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            _alterar()
        Else
            Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
            If DAO._existe(Me.BDados, Me.CdTipoLanCCBancaria) Then
                _alterar()
            Else
                _incluir()
            End If
        End If
    Catch Ex As Exception
        Throw Ex
    End Try
End Sub

''' <summary>
''' Validation runs before the whole object is handed to the data layer, so a validation error stops
''' the insert; outside Alterar mode _validar only requires a non-zero code.
''' </summary>
Friend Function _incluir() As Integer

    Try
        Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
        _validar()

        DAO._incluir(Me.BDados, Me)
    Catch Ex As Exception
        Throw Ex
    End Try
End Function

''' <summary>
''' Validation comes first, so a stale checksum is rejected even when no field changed; the
''' data-layer update runs only when _registroFoiAlterado finds a difference from the stored row.
''' </summary>
Friend Function _alterar()

    Try
        _validar()

        Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL

        If _registroFoiAlterado() Then
            DAO._alterar(Me.BDados, Me)
        End If
    Catch Ex As Exception
        Throw Ex
    End Try

End Function

Friend Sub _excluir()
    Try
        Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL

        DAO._excluir(Me.BDados, Me.CdTipoLanCCBancaria)
    Catch Ex As Exception
        Throw Ex
    End Try

End Sub

''' <summary>
''' Loads a copy that has the same code and compares it with this object. For example, local name
''' "A" against stored name "B" makes the comparison fail, and the method returns True. If the row
''' is missing, the copy keeps its cloned values and the method returns False.
''' </summary>
Friend Function _registroFoiAlterado() As Boolean
    Dim ObjBD As TipoLanCCBancariaBO = Me._clonarObjeto
    ObjBD._consultar()
    Return Not Me._objetoEIgual(ObjBD)
End Function

''' <summary>
''' Copies the ten data fields through the setters onto a new object that shares this database
''' handle; NoCheckSum, edit mode and sync flag are not copied.
''' </summary>
Friend Function _clonarObjeto() As TipoLanCCBancariaBO
    Dim objTMP As New TipoLanCCBancariaBO(Me.BDados)

    With objTMP
        .CdContaDespesa = Me.CdContaDespesa
        .CdTipoLanCCBancaria = Me.CdTipoLanCCBancaria
        .FlDigitarNumero = Me.FlDigitarNumero
        .FlPermitirDuplicidadeNumero = Me.FlPermitirDuplicidadeNumero
        .FlPermitirFavorecido = Me.FlPermitirFavorecido
        .FlPermitirNaoDigDtLanConta = Me.FlPermitirNaoDigDtLanConta
        .FlPermitirValorNegativo = Me.FlPermitirValorNegativo
        .FlPermitirValorPositivo = Me.FlPermitirValorPositivo
        .IcSincronizado = Me.IcSincronizado
        .NmTipoLanCCBancaria = Me.NmTipoLanCCBancaria
    End With

    Return objTMP

End Function

''' <summary>
''' Checks the same ten fields that _clonarObjeto copies and returns False at the first difference;
''' NoCheckSum is not compared, so a checksum change alone does not count as a change.
''' </summary>
Friend Function _objetoEIgual(ByVal TipoLanCCBancariaBO As TipoLanCCBancariaBO) As Boolean
    With TipoLanCCBancariaBO
        If .CdContaDespesa <> Me.CdContaDespesa Then
            Return False
        ElseIf .CdTipoLanCCBancaria <> Me.CdTipoLanCCBancaria Then
            Return False
        ElseIf .FlDigitarNumero <> Me.FlDigitarNumero Then
            Return False
        ElseIf .FlPermitirDuplicidadeNumero <> Me.FlPermitirDuplicidadeNumero Then
            Return False
        ElseIf .FlPermitirFavorecido <> Me.FlPermitirFavorecido Then
            Return False
        ElseIf .FlPermitirNaoDigDtLanConta <> Me.FlPermitirNaoDigDtLanConta Then
            Return False
        ElseIf .FlPermitirValorNegativo <> Me.FlPermitirValorNegativo Then
            Return False
        ElseIf .FlPermitirValorPositivo <> Me.FlPermitirValorPositivo Then
            Return False
        ElseIf .IcSincronizado <> Me.IcSincronizado Then
            Return False
        ElseIf .NmTipoLanCCBancaria <> Me.NmTipoLanCCBancaria Then
            Return False
        End If
    End With

    Return True
End Function

' Método para gerar um novo identificador da TipoLanCCBancariaBO
Private Function _consultarIdentificadorTipoLanCCBancaria(ByRef dal As ITipoLanCCBancariaDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
End Function

''' <summary>
''' Gathers every failure into one list and throws a single ErroValidacaoException that carries it,
''' so a stale checksum and a missing code are reported together.
''' </summary>
Private Sub _validar()

    Dim DAO As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
    Dim Lista As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
    Dim Invalido As Boolean = False

    If (Me.IcSincronizando) Then
        Exit Sub
    End If

    If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
        ' The checksum loaded into this object must equal the stored one; loaded 10 against a
        ' stored 12 blocks the update until the record is read again.
        If (DAO._obterNoCheckSum(Me.BDados, Me.CdTipoLanCCBancaria) <> Me.NoCheckSum) Then
            Lista.Add(New ExceptionValidacaoVO("CdTipoLanCCBancaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            Invalido = True
        End If
    End If

    ' For a Byte, Nothing equals 0, so this rejects code 0.
    If Me.CdTipoLanCCBancaria = Nothing Then
        Lista.Add(New ExceptionValidacaoVO("CdTipoLanCCBancaria", "Obrigatório"))
        Invalido = True
    End If

    If Invalido Then
        Throw New ErroValidacaoException(String.Format("Erro na validação da TipoLanCCBancaria {0}", Me.CdTipoLanCCBancaria.ToString), Nothing, Lista)
    End If

End Sub

#End Region

End Class
