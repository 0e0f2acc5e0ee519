' Holds one TipoLogradouro record, with an integer code, a one-character abbreviation and a name,
' and moves it to and from the database through the data-access object from FabricaDeDados.
' Setters flag only real changes, and _consultar reloads the row and clears that flag. _salvar
' chooses insert or update from NoEdicaoObjeto, and otherwise from whether the code already
' exists. Updates are checked against the stored checksum and written only when a reloaded clone
' differs from this object.
Imports System.Data.Common

Public Class TipoLogradouroBO

#Region "Atributos"

''' <summary>
''' 0 means no code: _consultar throws on it and _validar reports it as required.
''' </summary>
Private _cdTipoLogradouro As Integer
''' <summary>
''' A single character; the setter and _objetoEIgual compare only that character.
''' </summary>
Private _dsAbreviadoTipoLogradouro As Char
Private _icSincronizado As Boolean
Private _nmTipoLogradouro As String
''' <summary>
''' Stored-row checksum; in Alterar mode _validar compares it with the database before an update.
''' </summary>
Private _noCheckSum As Integer
Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados

''' <summary>
''' Set by the data setters on a real change and cleared only at the end of _consultar.
''' </summary>
Private _icFoiAtualizado As Boolean = False
Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores Default e Parametrizado"

Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
End Sub

#End Region

#Region "Propriedades"

Public Property CdTipoLogradouro() As Integer
    Get
        Return Me._cdTipoLogradouro
    End Get
    Set(ByVal value As Integer)
        ' Only a differing value sets the change flag; the abbreviation, sync and name setters
        ' follow the same rule.
        If Me._cdTipoLogradouro <> value Then
            Me._cdTipoLogradouro = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

Public Property DsAbreviadoTipoLogradouro() As Char
    Get
        Return Me._dsAbreviadoTipoLogradouro
    End Get
    Set(ByVal value As Char)
        If Me._dsAbreviadoTipoLogradouro <> value Then
            Me._dsAbreviadoTipoLogradouro = value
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

Public Property NmTipoLogradouro() As String
    Get
        Return Me._nmTipoLogradouro
    End Get
    Set(ByVal value As String)
        If Me._nmTipoLogradouro <> value Then
            Me._nmTipoLogradouro = value
            Me._icFoiAtualizado = True
        End If
    End Set
End Property

''' <summary>
''' This setter and the two below never touch the change flag.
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
    ' Writes fields directly, so the change flag, edit mode, sync flag and database handle are
    ' left as they were.
    Me._cdTipoLogradouro = Nothing
    Me._dsAbreviadoTipoLogradouro = String.Empty
    Me._icSincronizado = Nothing
    Me._nmTipoLogradouro = String.Empty
    Me._noCheckSum = Nothing
End Sub

''' <summary>
''' Indica se o objeto foi atualizado
''' </summary>
''' <returns>Retorna verdadeiro se tem alterações no objeto e falso se o objeto não foi alterado</returns>
Public Function FoiAtualizado() As Boolean
    Return Me._icFoiAtualizado
End Function

''' <summary>
''' Define o banco de dados do objeto
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
End Sub

#End Region

#Region "Métodos Privados"

''' <summary>
''' Refuses code 0, then copies the matching row and turns DBNull columns into 0, False or an empty
''' value. A missing row leaves the fields unchanged but still clears the change flag.
''' </summary>
Friend Sub _consultar()
    If (Me.CdTipoLogradouro = 0) Then
        Throw New Exception("Erro na consulta da TipoLogradouro, não foi informado o código para pesquisa")
    End If

    Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL
    Dim DR As DbDataReader = Nothing

    Try
        DR = DAO._consultar(Me.BDados, Me.CdTipoLogradouro, "")

        If (DR.Read) Then
            If (DR("Cd_TipoLogradouro") IsNot DBNull.Value) Then
                Me.CdTipoLogradouro = DR("Cd_TipoLogradouro")
            Else
                Me.CdTipoLogradouro = 0
            End If

            If (DR("Ds_AbreviadoTipoLogradouro") IsNot DBNull.Value) Then
                Me.DsAbreviadoTipoLogradouro = DR("Ds_AbreviadoTipoLogradouro")
            Else
                Me.DsAbreviadoTipoLogradouro = String.Empty
            End If

            If (DR("Ic_Sincronizado") IsNot DBNull.Value) Then
                Me.IcSincronizado = DR("Ic_Sincronizado")
            Else
                Me.IcSincronizado = False
            End If

            If (DR("Nm_TipoLogradouro") IsNot DBNull.Value) Then
                Me.NmTipoLogradouro = DR("Nm_TipoLogradouro")
            Else
                Me.NmTipoLogradouro = String.Empty
            End If

            If (DR("No_CheckSum") IsNot DBNull.Value) Then
                Me.NoCheckSum = DR("No_CheckSum")
            Else
                Me.NoCheckSum = 0
            End If

        End If

        ' Runs whether or not a row was read.
        Me._icFoiAtualizado = False
    Catch ex As Exception
        Throw ex
    Finally
        ' DR is Nothing if the data-layer call threw, so the reader is closed only when one was
        ' returned.
        If (DR IsNot Nothing) Then
            DR.Close()
        End If
    End Try
End Sub

''' <summary>
''' With any other edit mode, an existing code is updated and a new one is inserted.
''' </summary>
Friend Sub _salvar()
    Try
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            _incluir()
        ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            _alterar()
        Else
            Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL
            If DAO._existe(Me.BDados, Me.CdTipoLogradouro) Then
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
''' Validation runs before the data-layer insert, and a validation error stops it.
''' </summary>
Friend Function _incluir() As Integer

    Try
        Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL
        _validar()

        DAO._incluir(Me.BDados, Me)
    Catch Ex As Exception
        Throw Ex
    End Try
End Function

''' <summary>
''' Validation comes first, so a stale checksum fails even without changes; the update runs only
''' when the stored row differs.
''' </summary>
Friend Function _alterar()

    Try
        _validar()

        Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL

        If _registroFoiAlterado() Then
            DAO._alterar(Me.BDados, Me)
        End If
    Catch Ex As Exception
        Throw Ex
    End Try

End Function

Friend Sub _excluir()
    Try
        Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL

        DAO._excluir(Me.BDados, Me.CdTipoLogradouro)
    Catch Ex As Exception
        Throw Ex
    End Try

End Sub

''' <summary>
''' Reloads a copy with the same code and compares it with this object. A local abbreviation 'R'
''' against a stored 'A' returns True. A missing row leaves the copy equal, so the method returns
''' False.
''' </summary>
Friend Function _registroFoiAlterado() As Boolean
    Dim ObjBD As TipoLogradouroBO = Me._clonarObjeto
    ObjBD._consultar()
    Return Not Me._objetoEIgual(ObjBD)
End Function

''' <summary>
''' Copies the four data fields onto a new object that shares this handle; checksum, edit mode and
''' sync flag stay at their defaults.
''' </summary>
Friend Function _clonarObjeto() As TipoLogradouroBO
    Dim objTMP As New TipoLogradouroBO(Me.BDados)

    With objTMP
        .CdTipoLogradouro = Me.CdTipoLogradouro
        .DsAbreviadoTipoLogradouro = Me.DsAbreviadoTipoLogradouro
        .IcSincronizado = Me.IcSincronizado
        .NmTipoLogradouro = Me.NmTipoLogradouro
    End With

    Return objTMP

End Function

''' <summary>
''' Compares the four fields copied by _clonarObjeto and ignores NoCheckSum.
''' </summary>
Friend Function _objetoEIgual(ByVal TipoLogradouroBO As TipoLogradouroBO) As Boolean
    With TipoLogradouroBO
        If .CdTipoLogradouro <> Me.CdTipoLogradouro Then
            Return False
        ElseIf .DsAbreviadoTipoLogradouro <> Me.DsAbreviadoTipoLogradouro Then
            Return False
        ElseIf .IcSincronizado <> Me.IcSincronizado Then
            Return False
        ElseIf .NmTipoLogradouro <> Me.NmTipoLogradouro Then
            Return False
        End If
    End With

    Return True
End Function

' Método para gerar um novo identificador da TipoLogradouroBO
Private Function _consultarIdentificadorTipoLogradouro(ByRef dal As ITipoLogradouroDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
End Function

''' <summary>
''' Collects all failures and throws them together in one ErroValidacaoException; when
''' IcSincronizando is set, both checks are skipped.
''' </summary>
Private Sub _validar()

    Dim DAO As ITipoLogradouroDAL = FabricaDeDados.FabricarTipoLogradouroDAL
    Dim Lista As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
    Dim Invalido As Boolean = False

    If (Me.IcSincronizando) Then
        Exit Sub
    End If

    If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
        ' A loaded checksum of 10 against a stored 12 refuses the update until the record is read
        ' again.
        If (DAO._obterNoCheckSum(Me.BDados, Me.CdTipoLogradouro) <> Me.NoCheckSum) Then
            Lista.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            Invalido = True
        End If
    End If

    ' For an Integer, Nothing equals 0, so this rejects code 0.
    If Me.CdTipoLogradouro = Nothing Then
        Lista.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Obrigatório"))
        Invalido = True
    End If

    If Invalido Then
        Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Logradouro {0}", Me.CdTipoLogradouro.ToString), Nothing, Lista)
    End If

End Sub

#End Region

End Class
