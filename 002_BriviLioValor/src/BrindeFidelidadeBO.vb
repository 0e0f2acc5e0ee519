' Business object for one loyalty gift record that tracks its own pending changes and loads, saves
' and deletes itself through a data-access object from FabricaDeDados, always passing the
' BancoDeDados instance it holds. Property setters raise a changed flag only when a value really
' differs, and _consultar clears that flag after a load. _salvar picks insert or update from
' NoEdicaoObjeto, or asks the database whether the code exists when the mode is neither. _incluir
' and _alterar both run _validar before writing, and _alterar reloads a copy from the database so
' it can skip the write when nothing differs.
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Public Class BrindeFidelidadeBO

#Region "Propriedades"

    Private _conexao As System.Data.Common.DbConnection
    Private _cdBrindeFidelidade As Integer
    Private _icDisponivelParaResgate As Boolean
    Private _icSincronizado As Boolean
    Private _ImBrinde As Byte()
    Private _nmBrinde As String
    Private _noTipoBrindeFidelidade As Integer
    Private _DsTipoBrindeFidelidade As String
    Private _qtPonto As Decimal
    Private _vlDesconto As Decimal
    ''' <summary>
    ''' Checksum read with the record; in Alterar mode _validar compares it to the stored one so an
    ''' update made from stale data is rejected.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context handed to every data-access call; supplied at construction or replaced
    ''' later through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Changed flag: set by the setters above, cleared only at the end of _consultar, and returned
    ''' by FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Public Property CdBrindeFidelidade As Integer
        Get
            Return _cdBrindeFidelidade
        End Get
        Set(ByVal value As Integer)
            ' An equal value returns before the flag line, so assigning the same code does not
            ' mark the object as changed.
            If _cdBrindeFidelidade = value Then Exit Property
            _cdBrindeFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcDisponivelParaResgate As Boolean
        Get
            Return _icDisponivelParaResgate
        End Get
        Set(ByVal value As Boolean)
            If _icDisponivelParaResgate = value Then Exit Property
            _icDisponivelParaResgate = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property ImBrinde As Byte()
        Get
            Return _ImBrinde
        End Get
        Set(ByVal value As Byte())
            ' The image is compared by reference: a new array holding the same bytes still counts
            ' as a change.
            If _ImBrinde Is value Then Exit Property
            _ImBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmBrinde As String
        Get
            Return _nmBrinde
        End Get
        Set(ByVal value As String)
            If _nmBrinde = value Then Exit Property
            _nmBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoTipoBrindeFidelidade As Integer
        Get
            Return _noTipoBrindeFidelidade
        End Get
        Set(ByVal value As Integer)
            If _noTipoBrindeFidelidade = value Then Exit Property
            _noTipoBrindeFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsTipoBrindeFidelidade As String
        Get
            Return _DsTipoBrindeFidelidade
        End Get
        Set(ByVal value As String)
            If _DsTipoBrindeFidelidade = value Then Exit Property
            _DsTipoBrindeFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property QtPonto As Decimal
        Get
            Return _qtPonto
        End Get
        Set(ByVal value As Decimal)
            If _qtPonto = value Then Exit Property
            _qtPonto = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlDesconto As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal value As Decimal)
            If _vlDesconto = value Then Exit Property
            _vlDesconto = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data setters, this one and the two after it never raise the changed flag.
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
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

#End Region

#Region " 'Métodos públicos "

    ''' <summary>
    ''' Writes the fields directly, so the changed flag, NoEdicaoObjeto and IcSincronizando keep
    ''' their values.
    ''' </summary>
    Public Sub Limpar()
        _cdBrindeFidelidade = 0
        _icDisponivelParaResgate = False
        _icSincronizado = False
        _ImBrinde = Nothing
        _nmBrinde = String.Empty
        ' Assigning Nothing to an Integer or Decimal field in Visual Basic stores its default, 0.
        _noTipoBrindeFidelidade = Nothing
        _DsTipoBrindeFidelidade = String.Empty
        _qtPonto = Nothing
        _vlDesconto = Nothing
        _nmBrinde = String.Empty
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region " 'Métodos de acesso a dados "

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Needs a nonzero code before the query, otherwise it throws. It fills the properties from the
    ''' first row returned, using 0, False, an empty string or Nothing for database nulls. When no
    ''' row is found, the current values are left as they are.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdBrindeFidelidade = 0 Then
            Throw New System.Exception("Erro na consulta da BrindeFidelidade, não foi informado o código para pesquisa")
        End If

        Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()
        Dim reader As System.Data.Common.DbDataReader = Nothing

        Try
            ' Only the code is used as a filter; the other arguments are handed to the data-access
            ' query unchanged.
            reader = dal._consultar(BDados, Me.CdBrindeFidelidade, "", 0, -1)

            If reader.Read Then
                If reader("Cd_BrindeFidelidade") IsNot DBNull.Value Then
                    Me.CdBrindeFidelidade = reader("Cd_BrindeFidelidade")
                Else
                    Me.CdBrindeFidelidade = 0
                End If
                If reader("Ic_DisponivelParaResgate") IsNot DBNull.Value Then
                    Me.IcDisponivelParaResgate = reader("Ic_DisponivelParaResgate")
                Else
                    Me.IcDisponivelParaResgate = False
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = reader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If reader("Im_Brinde") IsNot DBNull.Value Then
                    Me.ImBrinde = reader("Im_Brinde")
                Else
                    Me.ImBrinde = Nothing
                End If
                If reader("Nm_Brinde") IsNot DBNull.Value Then
                    Me.NmBrinde = reader("Nm_Brinde")
                Else
                    Me.NmBrinde = String.Empty
                End If
                If reader("No_TipoBrindeFidelidade") IsNot DBNull.Value Then
                    Me.NoTipoBrindeFidelidade = reader("No_TipoBrindeFidelidade")
                Else
                    Me.NoTipoBrindeFidelidade = 0
                End If
                If reader("Ds_TipoBrindeFidelidade") IsNot DBNull.Value Then
                    Me.DsTipoBrindeFidelidade = reader("Ds_TipoBrindeFidelidade")
                Else
                    Me.DsTipoBrindeFidelidade = String.Empty
                End If
                If reader("Qt_Ponto") IsNot DBNull.Value Then
                    Me.QtPonto = reader("Qt_Ponto")
                Else
                    Me.QtPonto = 0.0
                End If
                If reader("Vl_Desconto") IsNot DBNull.Value Then
                    Me.VlDesconto = reader("Vl_Desconto")
                Else
                    Me.VlDesconto = 0.0
                End If
                If reader("Nm_Brinde") IsNot DBNull.Value Then
                    Me.NmBrinde = reader("Nm_Brinde")
                Else
                    Me.NmBrinde = String.Empty
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Values are assigned through the setters, which raise the changed flag, so it is
            ' cleared here so a fresh load does not count as pending changes. This also runs when
            ' no row was read.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the read succeeded or threw.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Insert and update modes go straight to their method. Any other mode asks the data-access
    ''' object whether the code exists and updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()

        Try
            'Bloco para identificar que está 
            'salvando por você não conhecer 
            'todos os objetos de negócio,
            'o que pode acarretar o uso 
            'indevido da classe
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()
                If dal._existe(BDados, Me.CdBrindeFidelidade) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Gets a new code from the data-access object when none is set, then validates and inserts.
    ''' The code comes before _validar because _validar rejects a code of 0. Returns the code used.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()

            If Me.CdBrindeFidelidade = 0 Then
                Me.CdBrindeFidelidade = _consultarIdentificadorBrindeFidelidade(dal)
            End If

            _validar()
            dal._incluir(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

        Return Me.CdBrindeFidelidade

    End Function

    Friend Function _alterar()
        Try
            ' Validation runs first, so the checksum test in Alterar mode can throw before the
            ' comparison query.
            _validar()
            Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()

            ' When the stored row matches every compared field, no update is sent and the current
            ' code is returned.
            If Not _registroFoiAlterado() Then Return Me.CdBrindeFidelidade
            dal._alterar(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try
        Return Me.CdBrindeFidelidade
    End Function

    ''' <summary>
    ''' Deletes by code alone; no validation or changed-flag check happens first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()
            dal._excluir(BDados, Me.CdBrindeFidelidade)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " 'Métodos auxiliares "

    ''' <summary>
    ''' Clones this object, reloads the clone from the database by code, and reports a change when
    ''' the reloaded copy differs from this one. If no row exists, the clone keeps this object's
    ''' values and compares equal.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim BrindeFidelidadeBO As BrindeFidelidadeBO = _clonarObjeto()
        BrindeFidelidadeBO._consultar()
        Return Not _objetoEIgual(BrindeFidelidadeBO)
    End Function

    ''' <summary>
    ''' Copies eight data fields and shares the BancoDeDados and the image array.
    ''' DsTipoBrindeFidelidade, NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As BrindeFidelidadeBO
        Dim retorno As New BrindeFidelidadeBO(BDados)
        With retorno
            .CdBrindeFidelidade = CdBrindeFidelidade
            .IcDisponivelParaResgate = IcDisponivelParaResgate
            .IcSincronizado = IcSincronizado
            .NmBrinde = NmBrinde
            .NoTipoBrindeFidelidade = NoTipoBrindeFidelidade
            .QtPonto = QtPonto
            .VlDesconto = VlDesconto
            .ImBrinde = ImBrinde
        End With
        Return retorno
    End Function

    ''' <summary>
    ''' Compares the same eight fields the clone copies. Strings use Visual Basic equality, where
    ''' Nothing equals an empty string.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BrindeFidelidadeBO As BrindeFidelidadeBO) As Boolean

        With BrindeFidelidadeBO
            If .CdBrindeFidelidade <> Me.CdBrindeFidelidade Then Return False
            If .IcDisponivelParaResgate <> Me.IcDisponivelParaResgate Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmBrinde <> Me.NmBrinde Then Return False
            If .NoTipoBrindeFidelidade <> Me.NoTipoBrindeFidelidade Then Return False
            If .QtPonto <> Me.QtPonto Then Return False
            If .VlDesconto <> Me.VlDesconto Then Return False
            ' Reference comparison: after a reload the clone holds a new array, so a non-empty
            ' image always counts as different. The comparison only matches when both images are
            ' Nothing.
            If Not .ImBrinde Is Me.ImBrinde Then Return False
        End With
        Return True

    End Function

    Private Function _consultarIdentificadorBrindeFidelidade(ByRef dal As IBrindeFidelidadeDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    ''' <summary>
    ''' Gathers every failed rule into one list and throws a single ErroValidacaoException at the
    ''' end. For example, an empty name with a type of 0 produces two entries.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL()

        Dim listaValidacao As New List(Of ExceptionValidacaoVO)
        Dim existeErro = False

        ' While synchronising, every check is skipped, including the checksum and the required
        ' fields.
        If _icSincronizando Then
            Return
        End If

        ' The checksum is checked only when the mode is Alterar. An update reached through
        ' _salvar's existence test, with another mode, skips this check.
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            Dim NoCheckSum As Integer = dal._obterNoCheckSum(BDados, Me.CdBrindeFidelidade)
            If NoCheckSum <> Me.NoCheckSum Then
                listaValidacao.Add(New ExceptionValidacaoVO("CdBrindeFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If Me.CdBrindeFidelidade = 0 Then
            listaValidacao.Add(New ExceptionValidacaoVO("CdBrindeFidelidade", "Obrigatório"))
            existeErro = True
        End If

        ' Visual Basic string equality treats Nothing as equal to String.Empty, so a name of
        ' Nothing also fails this check.
        If Me.NmBrinde = String.Empty Then
            listaValidacao.Add(New ExceptionValidacaoVO("NmBrinde", "Obrigatório"))
            existeErro = True
        End If

        If Me.NoTipoBrindeFidelidade = 0 Then
            listaValidacao.Add(New ExceptionValidacaoVO("NoTipoBrindeFidelidade", "Obrigatório"))
            existeErro = True
        End If

        If existeErro = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdBrindeFidelidade.ToString), Nothing, listaValidacao)
        End If

    End Sub

#End Region

End Class
