' Holds one stock reconciliation record for a tank, keyed by CdPessoaUsuaria, DtConciliacao and
' NoTanque, and reads, validates, writes and deletes it through a DAL built by FabricaDeDados.
' _consultar loads the first matching row and clears the change flag. _salvar routes to _incluir
' or _alterar, and each of these first sets NoEdicaoObjeto to its own mode so that _validar
' applies the matching rules. _validar refuses a stale update by checksum, a future date on insert
' and negative stock. _alterar writes only when a fresh read of the stored row differs from this
' object in the compared fields.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class ConciliacaoEstoqueTanquesBO

#Region " Propriedades "

    Private _cdPessoaUsuaria As Integer
    Private _dtConciliacao As Date
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Part of the key. Because it is a Byte and 0 counts as missing, usable tank numbers run from
    ''' 1 to 255.
    ''' </summary>
    Private _noTanque As Byte
    ''' <summary>
    ''' The only quantity that _objetoEIgual compares and the only one _validar range-checks, where
    ''' it must not be negative.
    ''' </summary>
    Private _qtEstoque As Double
    Private _cdProduto As Integer
    Private _nmProduto As String
    ''' <summary>
    ''' This field and the ones down to _qtDiferenca are not read by _consultar, copied by
    ''' _clonarObjeto or compared by _objetoEIgual. They hold only what a caller assigns.
    ''' </summary>
    Private _cdSisTubulacao As Integer
    Private _nmSisTubulacao As String
    Private _qtEstoqueFisico As Decimal
    Private _qtEstoqueSistema As Decimal
    Private _qtDiferenca As Decimal
    ''' <summary>
    ''' Read by _consultar. On an update, _validar compares it with the value now in storage.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' _incluir and _alterar set this themselves before validating. A caller sets it only to steer
    ''' _salvar, and its setter does not mark the object as updated.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and every check, including the checksum, date and stock
    ''' checks, is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data property setter whose value really changes. Cleared at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Friend, so only code inside this assembly can create instances. The given BancoDeDados
    ''' serves every DAL call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region " Métodos da propriedade "

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return (Me._cdPessoaUsuaria)
        End Get

        Set(ByVal Valor As Integer)
            ' Reassigning the current value leaves the change flag as it was. Only a real change
            ' marks the object as updated.
            If Not Me._cdPessoaUsuaria = Valor Then
                Me._cdPessoaUsuaria = Valor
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

    Public Property NoTanque() As Byte
        Get
            Return (Me._noTanque)
        End Get

        Set(ByVal Valor As Byte)
            If Not Me._noTanque = Valor Then
                Me._noTanque = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property QtEstoque() As Double
        Get
            Return (Me._qtEstoque)
        End Get

        Set(ByVal Valor As Double)
            If Not Me._qtEstoque = Valor Then
                Me._qtEstoque = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property CdProduto() As Integer
        Get
            Return (Me._cdProduto)
        End Get

        Set(ByVal Valor As Integer)
            If Not Me._cdProduto = Valor Then
                Me._cdProduto = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property NmProduto() As String
        Get
            Return (Me._nmProduto)
        End Get

        Set(ByVal Valor As String)
            ' VB string equality treats Nothing and an empty string as equal, so swapping one for
            ' the other does not raise the change flag.
            If Not Me._nmProduto = Valor Then
                Me._nmProduto = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property CdSisTubulacao() As Integer
        Get
            Return (Me._cdSisTubulacao)
        End Get

        Set(ByVal Valor As Integer)
            If Not Me._cdSisTubulacao = Valor Then
                Me._cdSisTubulacao = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property NmSisTubulacao() As String
        Get
            Return (Me._nmSisTubulacao)
        End Get

        Set(ByVal Valor As String)
            If Not Me._nmSisTubulacao = Valor Then
                Me._nmSisTubulacao = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property QtEstoqueFisico() As Decimal
        Get
            Return (Me._qtEstoqueFisico)
        End Get

        Set(ByVal Valor As Decimal)
            If Not Me._qtEstoqueFisico = Valor Then
                Me._qtEstoqueFisico = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property QtEstoqueSistema() As Decimal
        Get
            Return (Me._qtEstoqueSistema)
        End Get

        Set(ByVal Valor As Decimal)
            If Not Me._qtEstoqueSistema = Valor Then
                Me._qtEstoqueSistema = Valor
                Me._icFoiAtualizado = True
            End If
        End Set

    End Property

    Public Property QtDiferenca() As Decimal
        Get
            Return (Me._qtDiferenca)
        End Get

        Set(ByVal Valor As Decimal)
            If Not Me._qtDiferenca = Valor Then
                Me._qtDiferenca = Valor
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
    ''' Nothing for a Decimal is 0, so the three decimal quantities end at zero. Fields are written
    ''' directly, so the change flag, edit mode and sync flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdPessoaUsuaria = 0
        Me._dtConciliacao = Nothing
        Me._icSincronizado = 0
        Me._noTanque = 0
        Me._qtEstoque = 0
        Me._cdProduto = 0
        Me._nmProduto = String.Empty
        Me._cdSisTubulacao = 0
        Me._nmSisTubulacao = String.Empty
        Me._qtEstoqueFisico = Nothing
        Me._qtEstoqueSistema = Nothing
        Me._qtDiferenca = Nothing
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return (Me._icFoiAtualizado)
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' All three key parts must be set. Zero codes, a tank number of 0 and the minimum date
        ' count as missing.
        If Me.CdPessoaUsuaria = Nothing Or Me.DtConciliacao = Nothing Or Me.NoTanque = Nothing Then
            Throw New Exception("Erro na consulta da ConciliacaoEstoqueTanques, não foi informado o código para pesquisa")
        End If

        Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL

        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DtConciliacao, Me.NoTanque)

            ' Only the first row is used. With no row, every field keeps its previous value, yet
            ' the change flag below is still cleared.
            If dr.Read Then

                ' A DBNull column becomes its type's default (0, False, the minimum date or an
                ' empty string). For the key fields, these are the values _validar rejects.
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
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

                If Not dr("No_Tanque") Is DBNull.Value Then
                    Me.NoTanque = CType(dr("No_Tanque"), Byte)
                Else
                    Me.NoTanque = Nothing
                End If

                If Not dr("Qt_Estoque") Is DBNull.Value Then
                    Me.QtEstoque = CType(dr("Qt_Estoque"), Double)
                Else
                    Me.QtEstoque = Nothing
                End If

                If Not dr("Cd_Produto") Is DBNull.Value Then
                    Me.CdProduto = CType(dr("Cd_Produto"), Integer)
                Else
                    Me.CdProduto = Nothing
                End If

                If Not dr("Nm_Produto") Is DBNull.Value Then
                    Me.NmProduto = CType(dr("Nm_Produto"), String)
                Else
                    Me.NmProduto = String.Empty
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Loading runs through the setters and raises the change flag, so it is reset here to
            ' show the object matches storage.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally

            ' The reader is closed whether the read succeeded or threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit mode goes straight to its path. Any other mode decides between update
            ' and insert by asking the DAL whether the key exists.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL

                ' Because _incluir and _alterar set their own mode, the checks in _validar match
                ' the chosen write even on this path.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtConciliacao, Me.NoTanque) Then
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

            Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
            ' Forcing Incluir makes _validar run the future-date check and skip the checksum
            ' check. The object stays in Incluir mode afterwards.
            NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir
            _validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try
            ' Forcing Alterar makes _validar compare checksums even when _salvar reached here
            ' through the existence check. The object stays in Alterar mode afterwards.
            NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
            _validar()

            Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
            ' Skips the write when the stored row already matches in the compared fields, so an
            ' unchanged save sends nothing.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
            ' Deletes by the three key parts alone.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtConciliacao, Me.NoTanque)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone holds only the key and compared fields, and its _consultar replaces them with
        ' stored values. Example: QtEstoque here is 120 and storage holds 100, so the clone reads
        ' 100, the comparison fails and True is returned. With no stored row, the clone keeps the
        ' copied values and False is returned.
        Dim ConciliacaoEstoqueTanquesBONovo As ConciliacaoEstoqueTanquesBO = _clonarObjeto()
        ConciliacaoEstoqueTanquesBONovo._consultar()

        Return Not _objetoEIgual(ConciliacaoEstoqueTanquesBONovo)
    End Function

    Friend Function _clonarObjeto() As ConciliacaoEstoqueTanquesBO
        Dim clone As New ConciliacaoEstoqueTanquesBO(Me.BDados)
        With clone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtConciliacao = Me.DtConciliacao
            .IcSincronizado = Me.IcSincronizado
            .NoTanque = Me.NoTanque
            .QtEstoque = Me.QtEstoque
        End With
        Return (clone)
    End Function

    ''' <summary>
    ''' Compares five fields exactly. A change limited to the product, pipe-system, physical, system
    ''' or difference fields does not count as a change, so no update is sent for it.
    ''' </summary>
    Friend Function _objetoEIgual(ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO) As Boolean
        With ConciliacaoEstoqueTanquesBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .DtConciliacao = Me.DtConciliacao Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoTanque = Me.NoTanque Then
                Return False
            ElseIf Not .QtEstoque = Me.QtEstoque Then
                Return False
            End If
            Return True
        End With
    End Function
    Private Function _consultarIdentificadorConciliacaoEstoqueTanques(ByRef dal As IConciliacaoEstoqueTanquesDAL) As Integer
        ' Asks the DAL for an identifier over the current BancoDeDados.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()

        Dim dal As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL

        Dim ListaExcecao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim ocorreuExcecaoValidacao As Boolean = False

        If Me.IcSincronizando Then
            Return
        End If

        Dim noCheckSum As Integer
        ' Optimistic check for updates: the stored checksum must equal the one read by the last
        ' _consultar. Example: the object holds 17 but storage now holds 18, so the stale update
        ' is refused.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            noCheckSum = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DtConciliacao, NoTanque)
            If Not noCheckSum = Me.NoCheckSum Then
                ListaExcecao.Add(New ExceptionValidacaoVO("DtConcilicao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuExcecaoValidacao = True
            End If
        End If

        If Me.CdPessoaUsuaria = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            ocorreuExcecaoValidacao = True
        End If

        ' Required-field checks treat zero and the minimum date as unset, the same rule _consultar
        ' uses.
        If Me.DtConciliacao = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("DtConcilicao", "Obrigatório DtConcilicao"))
            ocorreuExcecaoValidacao = True
        Else
            ' Applies only to inserts and compares the full date and time with Now. A
            ' DtConciliacao of 14:00 today is rejected when the clock reads 10:00, while any
            ' earlier moment passes. An update may keep a future date.
            If Date.Parse(Me.DtConciliacao) > Date.Parse(Now) And Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                ListaExcecao.Add(New ExceptionValidacaoVO("DtConcilicao", "Não é permitido data fatura"))
                ocorreuExcecaoValidacao = True
            End If
        End If

        If Me.NoTanque = Nothing Then
            ListaExcecao.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório NoTanque"))
            ocorreuExcecaoValidacao = True
        End If

        ' Zero stock passes. Only values below zero are rejected.
        If Me.QtEstoque < 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("QtEstoque", " Não é permitido estoque negativo"))
            ocorreuExcecaoValidacao = True
        End If

        ' All failures are collected before this point, so one ErroValidacaoException lists every
        ' field error. Its message includes DtConciliacao.
        If ocorreuExcecaoValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Conciliação Estoque Tanque {0}", DtConciliacao.ToString), Nothing, ListaExcecao)
        End If

    End Sub

#End Region

End Class
