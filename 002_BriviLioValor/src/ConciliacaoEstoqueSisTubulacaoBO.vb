' Holds one stock reconciliation record for a pipe system, keyed by CdPessoaUsuaria,
' CdSisTubulacao and DtConciliacao, and moves it to and from storage through a DAL that
' FabricaDeDados builds for each call. _consultar fills the object from the first row the DAL
' returns and then clears the change flag. _salvar chooses between insert and update from
' NoEdicaoObjeto, or else from whether the key already exists. Both write paths run _validar
' first, and an update is sent only when a fresh read of the stored row differs in the compared
' fields. The BancoDeDados given to the constructor or to DefinirBDados is passed to every DAL
' call.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class ConciliacaoEstoqueSisTubulacaoBO

#Region " Propriedades "

    Private _cdFuncionarioFez As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdSisTubulacao As Byte
    Private _dtConciliacao As Date
    Private _icSincronizado As Boolean
    Private _qtDiferenca As Double
    Private _nmFuncionarioFez As String
    ''' <summary>
    ''' Read with the row by _consultar. Before an update, _validar compares it with the value now
    ''' in storage, so it must come from the most recent read.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Chooses the path _salvar takes and decides whether _validar runs the checksum comparison.
    ''' Its setter does not mark the object as updated.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so the record is saved with no checksum check and no
    ''' required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data property setter whose value really changes. It is reset to False at the
    ''' end of _consultar, so a freshly loaded object reports no changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Friend, so only code inside this assembly can create instances. The given BancoDeDados is
    ''' used for every DAL call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region " Métodos da propriedade "

    Public Property CdFuncionarioFez() As Integer
        Get
            Return (Me._cdFuncionarioFez)
        End Get

        Set(ByVal Valor As Integer)
            ' Assigning the value the field already holds leaves the change flag untouched. Only a
            ' real change marks the object as updated.
            If Not Me._cdFuncionarioFez = Valor Then
                Me._cdFuncionarioFez = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return (Me._cdPessoaUsuaria)
        End Get

        Set(ByVal Valor As Integer)
            If Not Me._cdPessoaUsuaria = Valor Then
                Me._cdPessoaUsuaria = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property CdSisTubulacao() As Byte
        Get
            Return (Me._cdSisTubulacao)
        End Get

        Set(ByVal Valor As Byte)
            If Not Me._cdSisTubulacao = Valor Then
                Me._cdSisTubulacao = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property DtConciliacao() As Date
        Get
            Return (Me._dtConciliacao)
        End Get

        Set(ByVal Valor As Date)
            If Not Me._dtConciliacao = Valor Then
                Me._dtConciliacao = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return (Me._icSincronizado)
        End Get

        Set(ByVal Valor As Boolean)
            If Not Me._icSincronizado = Valor Then
                Me._icSincronizado = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property QtDiferenca() As Double
        Get
            Return (Me._qtDiferenca)
        End Get

        Set(ByVal Valor As Double)
            If Not Me._qtDiferenca = Valor Then
                Me._qtDiferenca = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property NmFuncionarioFez() As String
        Get
            Return (Me._nmFuncionarioFez)
        End Get

        Set(ByVal Valor As String)
            ' VB string equality treats Nothing and an empty string as equal, so swapping one for
            ' the other does not mark the object as updated.
            If Not Me._nmFuncionarioFez = Valor Then
                Me._nmFuncionarioFez = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return (Me._noCheckSum)
        End Get

        Set(ByVal Valor As Integer)
            ' Unlike the data properties, this setter never raises the change flag.
            Me._noCheckSum = Valor
        End Set

    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return (Me._noEdicaoObjeto)
        End Get

        Set(ByVal Valor As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return (Me._icSincronizando)
        End Get

        Set(ByVal Valor As Boolean)
            Me._icSincronizando = Valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return (Me._BDados)
        End Get
    End Property

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Writes the fields directly rather than through the setters. The change flag, NoEdicaoObjeto
    ''' and IcSincronizando therefore keep their current values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdFuncionarioFez = 0
        Me._cdPessoaUsuaria = 0
        Me._cdSisTubulacao = 0
        ' Nothing for a Date is its minimum value, which _consultar and _validar both treat as an
        ' absent date.
        Me._dtConciliacao = Nothing
        Me._icSincronizado = 0
        Me._qtDiferenca = 0
        Me._nmFuncionarioFez = String.Empty
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return (Me._icFoiAtualizado)
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Every key part must be set. A code of zero or the default date counts as missing, so a
        ' CdSisTubulacao of 0 can never be looked up.
        If Me.CdPessoaUsuaria = Nothing Or Me.CdSisTubulacao = Nothing Or Me.DtConciliacao = Nothing Then
            Throw New Exception("Erro na consulta da ConciliacaoEstoqueSisTubulacao, não foi informado o código para pesquisa")
        End If

        Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL

        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao, Me.DtConciliacao)

            ' Only the first row is read. When there is no row, every field keeps its previous
            ' value, yet the change flag below is still cleared.
            If dr.Read Then

                ' Each DBNull column becomes its type's default (0, False, the minimum date or an
                ' empty string). For the key fields, these are the same values _validar rejects.
                If Not dr("Cd_FuncionarioFez") Is DBNull.Value Then
                    Me.CdFuncionarioFez = CType(dr("Cd_FuncionarioFez"), Integer)
                Else
                    Me.CdFuncionarioFez = Nothing
                End If

                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not dr("Cd_SisTubulacao") Is DBNull.Value Then
                    Me.CdSisTubulacao = CType(dr("Cd_SisTubulacao"), Byte)
                Else
                    Me.CdSisTubulacao = Nothing
                End If

                If Not dr("Dt_Conciliacao") Is DBNull.Value Then
                    Me.DtConciliacao = CType(dr("Dt_Conciliacao"), Date)
                Else
                    Me.DtConciliacao = Nothing
                End If

                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not dr("Qt_Diferenca") Is DBNull.Value Then
                    Me.QtDiferenca = CType(dr("Qt_Diferenca"), Double)
                Else
                    Me.QtDiferenca = Nothing
                End If

                If Not dr("Nm_FuncionarioFez") Is DBNull.Value Then
                    Me.NmFuncionarioFez = CType(dr("Nm_FuncionarioFez"), String)
                Else
                    Me.NmFuncionarioFez = String.Empty
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Loading goes through the setters, which raise the change flag, so the flag is
            ' cleared here to mark the object as matching storage.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally

            ' The reader is closed on both success and failure.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit Incluir or Alterar mode goes straight to its own path. Any other mode
            ' asks the DAL whether the key already exists.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL

                ' On this path NoEdicaoObjeto is neither Incluir nor Alterar, so _validar skips
                ' the checksum comparison for whichever write is chosen.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao, Me.DtConciliacao) Then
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

            Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL
            ' This method does not set NoEdicaoObjeto, so the checksum check in _validar runs only
            ' if the caller left the mode at Alterar.
            _validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            _validar()

            Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL
            ' The update is skipped when the stored row already matches in the compared fields, so
            ' saving an unchanged object sends no write.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL
            ' Deletes by the three key parts alone.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao, Me.DtConciliacao)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries only the key and the compared fields, and its _consultar overwrites
        ' them with the stored values. Example: if QtDiferenca here is 5 and storage holds 3, the
        ' clone reads 3, the comparison fails and True is returned. If no row exists, the clone
        ' keeps the copied values and False is returned.
        Dim ConciliacaoEstoqueSisTubulacaoBONovo As ConciliacaoEstoqueSisTubulacaoBO = _clonarObjeto()
        ConciliacaoEstoqueSisTubulacaoBONovo._consultar()

        Return Not _objetoEIgual(ConciliacaoEstoqueSisTubulacaoBONovo)
    End Function

    Friend Function _clonarObjeto() As ConciliacaoEstoqueSisTubulacaoBO
        Dim clone As New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)
        With clone
            .CdFuncionarioFez = Me.CdFuncionarioFez
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSisTubulacao = Me.CdSisTubulacao
            .DtConciliacao = Me.DtConciliacao
            .IcSincronizado = Me.IcSincronizado
            .QtDiferenca = Me.QtDiferenca
        End With
        Return (clone)
    End Function

    ''' <summary>
    ''' Compares six fields by exact equality. NmFuncionarioFez and NoCheckSum are not compared, so
    ''' a change confined to them does not count as a change for _registroFoiAlterado.
    ''' </summary>
    Friend Function _objetoEIgual(ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO) As Boolean
        With ConciliacaoEstoqueSisTubulacaoBO
            If Not .CdFuncionarioFez = Me.CdFuncionarioFez Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdSisTubulacao = Me.CdSisTubulacao Then
                Return False
            ElseIf Not .DtConciliacao = Me.DtConciliacao Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .QtDiferenca = Me.QtDiferenca Then
                Return False
            End If
            Return True
        End With
    End Function
    ''' <summary>
    ''' Asks the DAL for an identifier over the current BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorConciliacaoEstoqueSisTubulacao(ByRef dal As IConciliacaoEstoqueSisTubulacaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()

        Dim dal As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL

        Dim ListaExcecao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim ocorreuExcecaoValidacao As Boolean = False

        If Me.IcSincronizando Then
            Return
        End If

        Dim noCheckSum As Integer
        ' Only for updates: the checksum now in storage must equal the one kept from the last
        ' _consultar. Example: the object holds 17 from its read but storage now holds 18, so the
        ' update is refused with the error below.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            noCheckSum = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdSisTubulacao, DtConciliacao)
            If Not noCheckSum = Me.NoCheckSum Then
                ListaExcecao.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuExcecaoValidacao = True
            End If
        End If

        ' The required-field checks treat zero and the minimum date as unset, matching the guard
        ' in _consultar.
        If Me.CdPessoaUsuaria = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            ocorreuExcecaoValidacao = True
        End If

        If Me.CdSisTubulacao = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Obrigatório"))
            ocorreuExcecaoValidacao = True
        End If

        If Me.DtConciliacao = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("DtConciliacao", "Obrigatório"))
            ocorreuExcecaoValidacao = True
        End If

        ' Every failure is gathered first, so one ErroValidacaoException carries all field errors
        ' at once rather than only the first.
        If ocorreuExcecaoValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Conciliação Estoque SisTubulação {0}", CdSisTubulacao.ToString), Nothing, ListaExcecao)
        End If

    End Sub

#End Region

End Class
