' Represents one ECF model record (code, description, sync flag and checksum) and reads or writes
' it through an IModeloECFDAL built by FabricaDeDados. All DAL calls use the BancoDeDados received
' at construction. Data setters mark the object dirty only on an actual change, and a load through
' _consultar clears the mark. Saving dispatches on NoEdicaoObjeto, falling back to an existence
' check. Every write is preceded by _validar, and updates reach the DAL only after comparing
' against a freshly reloaded copy.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ModeloECFBO

#Region " Propriedades "

    Dim _cdModeloECF As Int32
    Public Property CdModeloECF() As Int32
        Get
            Return Me._cdModeloECF
        End Get
        Set(value As Int32)
            ' Assigning an equal value leaves the dirty flag untouched, which keeps reloads of
            ' identical data from looking like edits.
            If Not Me._cdModeloECF = value Then
                Me._cdModeloECF = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Dim _dsModeloECF As String
    Public Property DsModeloECF() As String
        Get
            Return Me._dsModeloECF
        End Get
        Set(value As String)
            ' The VB = operator on strings treats Nothing as an empty string, so those two values
            ' never count as a change.
            If Not Me._dsModeloECF = value Then
                Me._dsModeloECF = value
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
            ' This setter does not raise the dirty flag.
            Me._noCheckSum = value
        End Set
    End Property

    Dim _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            ' Drives both the branch in _salvar and whether the checksum test in _validar runs.
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Dim _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            ' When True, _validar exits before applying any rule.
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
    ''' The fields are set directly, bypassing the setters, so FoiAtualizado, the edit mode and the
    ''' sync-in-progress flag survive the reset.
    ''' </summary>
    Public Sub Limpar()
        Me._cdModeloECF = Nothing
        Me._dsModeloECF = String.Empty
        Me._icSincronizado = Nothing
        Me._noCheckSum = Nothing
    End Sub

    ' campos de controle
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Stays True after any change until the next _consultar. Nothing else shown clears it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Dim _idConexaoCarregada As Int32
    ''' <summary>
    ''' All later DAL calls use the connection stored here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Only code in this assembly can create instances, and each one receives its connection up
    ''' front.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Reads the stored row keyed by CdModeloECF. A code of 0 compares equal to Nothing and throws
    ''' before the DAL is reached.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdModeloECF = Nothing Then
            Throw New Exception("Erro na consulta da ModeloECF, não foi informado o código para pesquisa")
        Else
            Dim _dal As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
            Dim reader As DbDataReader = Nothing
            Try
                reader = _dal._consultar(Me.BDados, Me.CdModeloECF)
                ' When no row is found, the fields stay as they were, but the dirty flag below is
                ' still cleared.
                If reader.Read Then
                    ' Assignments go through the setters, so DBNull maps to 0, False or an empty
                    ' string, and any flag raised here is cleared right after.
                    If Not reader("Cd_ModeloECF") Is DBNull.Value Then Me.CdModeloECF = reader("Cd_ModeloECF") Else Me.CdModeloECF = Nothing
                    If Not reader("Ds_ModeloECF") Is DBNull.Value Then Me.DsModeloECF = reader("Ds_ModeloECF") Else Me.DsModeloECF = String.Empty
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If Not reader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0
                End If
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' Closing in Finally releases the reader on both success and failure.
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
                ' With no explicit mode, the DAL's existence check chooses between update and
                ' insert. On this path the checksum test in _validar does not run.
                Dim _ModeloECFDAL As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
                If _ModeloECFDAL._existe(Me.BDados, Me.CdModeloECF) = True Then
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
    ''' Validation precedes the insert, so a code of 0 stops here with an ErroValidacaoException.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _ModeloECFDAL As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
            Me._validar()
            _ModeloECFDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' _validar may throw before the comparison query runs.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim _ModeloECFDAL As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
            ' Only differing compared fields lead to an update call.
            If Me._registroFoiAlterado Then
                _ModeloECFDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _ModeloECFDAL As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
            _ModeloECFDAL._excluir(Me.BDados, Me.CdModeloECF)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Example: in memory the sync flag is True and the stored row has False. The clone is reloaded
    ''' with False, the comparison fails, and the method returns True. If the row is missing, the
    ''' clone keeps the copied values and the method returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ModeloECFOld As ModeloECFBO = Me._clonarObjeto()
        ModeloECFOld._consultar()
        Return Not Me._objetoEIgual(ModeloECFOld)
    End Function

    ''' <summary>
    ''' Copies the three compared fields, the code among them, which _consultar needs to find the
    ''' row.
    ''' </summary>
    Friend Function _clonarObjeto() As ModeloECFBO
        Dim _ModeloECFBO = New ModeloECFBO(Me.BDados)
        With _ModeloECFBO
            .CdModeloECF = Me.CdModeloECF
            .DsModeloECF = Me.DsModeloECF
            .IcSincronizado = Me.IcSincronizado
        End With
        Return _ModeloECFBO
    End Function

    ''' <summary>
    ''' The checksum is left out of the comparison, so the sum is never the reason for an update.
    ''' </summary>
    Friend Function _objetoEIgual(ModeloECFBO As ModeloECFBO) As Boolean
        With ModeloECFBO
            If Not .CdModeloECF = Me.CdModeloECF Then
                Return False
            ElseIf Not .DsModeloECF = Me.DsModeloECF Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorModeloECF(ByRef dal As IModeloECFDAL) As Int32
        ' Delegates to the DAL using this object's connection.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Errors are accumulated and thrown together in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim _dal As IModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL()
        Dim listExceptionVO As New List(Of ExceptionValidacaoVO)
        Dim ocorreuErro As Boolean = False

        ' obteve sincronizacao, então desconsiderar as regras
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' A stored checksum that differs from the loaded one means the row changed after this
            ' object was read, so the update is refused.
            If Not _dal._obterNoCheckSum(Me.BDados, Me.CdModeloECF) = Me.NoCheckSum Then
                listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuErro = True
            End If
        End If

        ' A code of 0 is rejected as mandatory.
        If Me.CdModeloECF = Nothing Then
            listExceptionVO.Add(New ExceptionValidacaoVO("CdModeloECF", "Obrigatório"))
            ocorreuErro = True
        End If

        If ocorreuErro = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Modelo ECF {0}", Me.CdModeloECF.ToString()), Nothing, listExceptionVO)
        End If
    End Sub

#End Region

End Class
