' AtividadeEconomicaBO holds one record, keyed by the text code CdAtividadeEconomica, and moves it
' between memory and a data layer obtained from FabricaDeDados. Setters raise a changed flag that
' _consultar clears after loading. _salvar chooses insert or update from NoEdicaoObjeto, or by
' asking whether the code exists. Both paths run _validar, and an update is written only when a
' fresh read through a clone differs from memory. _validar requires a nonempty code and, for
' updates, an unchanged stored NoCheckSum, unless IcSincronizando is set.
Imports BriviLio.Valor.Comum.Enumerador

#Region " Objeto Estâncial: Caixa "

Public Class AtividadeEconomicaBO

#Region " Atributos "

    Private _cdAtividadeEconomica As String
    Private _icSincronizado As Boolean
    Private _icVendeCombustiveis As Boolean
    Private _nmAtividadeEconomica As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data setter that receives a different value and cleared only by _consultar, so
    ''' FoiAtualizado is False right after a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region " Funcoes e Metodos "

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    Public Property CdAtividadeEconomica() As String
        Get
            Return _cdAtividadeEconomica
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them leaves the changed flag as it was.
            If _cdAtividadeEconomica <> value Then
                _cdAtividadeEconomica = value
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

    Public Property IcVendeCombustiveis() As Boolean
        Get
            Return _icVendeCombustiveis
        End Get
        Set(ByVal value As Boolean)
            If Not _icVendeCombustiveis = value Then
                _icVendeCombustiveis = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmAtividadeEconomica() As String
        Get
            Return _nmAtividadeEconomica
        End Get
        Set(ByVal value As String)
            If _nmAtividadeEconomica <> value Then
                _nmAtividadeEconomica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never raise the changed flag; NoCheckSum
    ''' keeps the value loaded by _consultar for the check in _validar.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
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

#Region " Funcoes e Metodos "

    ''' <summary>
    ''' Writes the fields directly, so the changed flag is untouched; the texts become empty and the
    ''' Booleans become False through Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdAtividadeEconomica = String.Empty
        _icSincronizado = Nothing
        _icVendeCombustiveis = Nothing
        _nmAtividadeEconomica = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Métodos de Acesso a Dados "

    Friend Sub _consultar()
        ' Comparing with String.Empty is also True for Nothing, so an unset code throws here
        ' before any data access.
        If CdAtividadeEconomica = String.Empty Then Throw New Exception("Erro na consulta da AtividadeEconomica, não foi informado o código para pesquisa")

        Dim oDAL As IAtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

        Dim dr As Common.DbDataReader = Nothing
        Try
            With oDAL
                dr = ._consultar(BDados, CdAtividadeEconomica)

                ' With no matching row the fields keep their prior values, yet the changed flag is
                ' still cleared below.
                If dr.Read() Then
                    If Not dr("Cd_AtividadeEconomica") Is DBNull.Value Then
                        ' Values pass through the setters; a DBNull column maps to an empty
                        ' string, False or 0.
                        CdAtividadeEconomica = dr("Cd_AtividadeEconomica")
                    Else
                        CdAtividadeEconomica = String.Empty
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If
                    If Not dr("Ic_VendeCombustiveis") Is DBNull.Value Then
                        IcVendeCombustiveis = dr("Ic_VendeCombustiveis")
                    Else
                        IcVendeCombustiveis = False
                    End If
                    If Not dr("Nm_AtividadeEconomica") Is DBNull.Value Then
                        NmAtividadeEconomica = dr("Nm_AtividadeEconomica")
                    Else
                        NmAtividadeEconomica = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = dr("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If

                End If
                ' Resetting after the setters have run makes a freshly loaded object report no
                ' pending change.
                _icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                ' The existence check uses the code alone; on this path NoEdicaoObjeto is not
                ' ALTERACAO, so the checksum rule in _validar is skipped.
                If FabricaDeDados.FabricarAtividadeEconomicaDAL()._existe(BDados, CdAtividadeEconomica) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            ' The code is taken as given, since no identifier is requested here, so _validar needs
            ' a nonempty CdAtividadeEconomica to pass.
            Dim dal As IAtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

            'realizar validações.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            'realizar validações.
            _validar()

            Dim dal As IAtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

            'verifica se foi alterado
            If Not _registroFoiAlterado() Then Exit Function

            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IAtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()
            ' Deletion is by code alone, the same key that _consultar and _existe use.
            dal._excluir(BDados, CdAtividadeEconomica)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Métodos de Apoio "

    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is reloaded so the edits in memory survive. Example: NmAtividadeEconomica is
        ' edited here from A to B; the clone reads A, the comparison fails and True is returned,
        ' so the update proceeds.
        Dim obj As AtividadeEconomicaBO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    Friend Function _clonarObjeto() As AtividadeEconomicaBO

        ' The clone shares the same BancoDeDados and copies the four data fields, but not
        ' NoCheckSum or the edit and sync settings.
        Dim obj As New AtividadeEconomicaBO(BDados)
        With obj
            .CdAtividadeEconomica = CdAtividadeEconomica
            .IcSincronizado = IcSincronizado
            .IcVendeCombustiveis = IcVendeCombustiveis
            .NmAtividadeEconomica = NmAtividadeEconomica
        End With

        Return obj
    End Function

    Friend Function _objetoEIgual(ByVal AtividadeEconomicaBO As AtividadeEconomicaBO) As Boolean
        With AtividadeEconomicaBO
            ' Four fields are compared, with NoCheckSum left out; the string comparisons treat
            ' Nothing and empty as equal.
            If Not .CdAtividadeEconomica = CdAtividadeEconomica Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .IcVendeCombustiveis = IcVendeCombustiveis Then Return False
            If Not .NmAtividadeEconomica = NmAtividadeEconomica Then Return False

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorAtividadeEconomica(ByRef dal As IAtividadeEconomicaDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim oDAL As IAtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()
        ' Every failing rule is collected so that one ErroValidacaoException reports them all at
        ' once.
        Dim exsValidacoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icEhErroValidacao As Boolean = False

        ' Synchronizing skips both rules below, including the required code.
        If IcSincronizando Then
            Return
        End If

        'VALIDACAO CHECKSUM
        If Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO AndAlso oDAL._obterNoCheckSum(BDados, CdAtividadeEconomica) <> Me.NoCheckSum Then
            exsValidacoes.Add(New ExceptionValidacaoVO("CdAtividadeEconomica", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            icEhErroValidacao = True
        End If

        ' An empty or Nothing code is rejected; this rule and the checksum rule can both fail and
        ' appear in the same exception.
        If CdAtividadeEconomica = String.Empty Then
            exsValidacoes.Add(New ExceptionValidacaoVO("CdAtividadeEconomica", "Obrigatório"))
            icEhErroValidacao = True
        End If

        If icEhErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Atividade Economica {0}", Me.CdAtividadeEconomica), Nothing, exsValidacoes)
        End If

    End Sub

#End Region

End Class

#End Region
