' Keeps one link between a bank-account entry and a receipt, identified by user, entry number and
' receipt number, and moves it to and from the database through a DAL that FabricaDeDados builds
' on each call. The setters for the keys and the sync flag raise a private change flag only when
' the value really differs, and the two load methods clear it after copying a row in. _salvar
' picks insert or update from NoEdicaoObjeto, or asks the DAL whether the row exists when the mode
' is neither. Both write paths run _validar first, and the update path also reloads a copy from
' the database and writes only when that copy differs.
Imports BriviLio.Valor.Comum.Enumerador

Public Class RecebimentoPorLanCcBancariaBO
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' The early exit keeps an unchanged assignment from marking the object as changed; the
            ' other key setters and IcSincronizado follow the same rule.
            If _cdPessoaUsuaria = Value Then Exit Property
            _cdPessoaUsuaria = Value
            _icFoiAtualizado = True
        End Set
    End Property
    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado = Value Then Exit Property
            _icSincronizado = Value
            _icFoiAtualizado = True
        End Set
    End Property
    Private _noLanCcBancaria As Integer
    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal Value As Integer)
            If _noLanCcBancaria = Value Then Exit Property
            _noLanCcBancaria = Value
            _icFoiAtualizado = True
        End Set
    End Property
    Private _noRecebimento As Integer
    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal Value As Integer)
            If _noRecebimento = Value Then Exit Property
            _noRecebimento = Value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Holds the value read at load time, which _validar compares with the stored value before an
    ''' update; assigning it never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    ''' <summary>
    ''' Chooses the write path in _salvar, and only the value Alterar turns on the checksum
    ''' comparison in _validar; assigning it never raises the change flag.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum nor the required fields are
    ''' checked on insert or update.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the change flag keeps whatever value
    ''' it had; NoEdicaoObjeto, IcSincronizando and the connection are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noLanCcBancaria = 0
        _noRecebimento = 0
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Raised by the key and sync setters on a real change and cleared by the two load methods;
    ''' FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' With only this Friend constructor, code outside the assembly cannot create the object, and
    ''' every instance starts bound to a connection that DefinirBDados can replace later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' All three key parts must be non-zero before the DAL is called; for example user 5, entry
        ' 12, receipt 0 throws here without touching the database.
        If CdPessoaUsuaria = 0 OrElse NoLanCcBancaria = 0 OrElse NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoPorLanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
        Dim objRecebimentoPorLanCcBancaria As Data.Common.DbDataReader = Nothing
        Try
            objRecebimentoPorLanCcBancaria = RecebimentoPorLanCcBancariaDal._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)
            '--------------------------------------------------------------------
            If objRecebimentoPorLanCcBancaria.Read Then
                If objRecebimentoPorLanCcBancaria("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = objRecebimentoPorLanCcBancaria("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If objRecebimentoPorLanCcBancaria("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = objRecebimentoPorLanCcBancaria("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If objRecebimentoPorLanCcBancaria("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = objRecebimentoPorLanCcBancaria("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = 0
                End If
                If objRecebimentoPorLanCcBancaria("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = objRecebimentoPorLanCcBancaria("No_Recebimento")
                Else
                    NoRecebimento = 0
                End If
                If objRecebimentoPorLanCcBancaria("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = objRecebimentoPorLanCcBancaria("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            Else
            End If
            ' Cleared even when no row was read, in which case the fields keep the values that
            ' were used as the lookup key.
            _icFoiAtualizado = False
            '--------------------------------------------------------------------
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the load succeeded or threw.
            If objRecebimentoPorLanCcBancaria IsNot Nothing Then
                objRecebimentoPorLanCcBancaria.Close()
            End If
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are taken as given; any other mode asks the DAL whether a row
            ' with the three keys exists, then updates it or inserts. On that fallback path
            ' NoEdicaoObjeto is not Alterar, so _validar skips the checksum comparison.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
                If RecebimentoPorLanCcBancariaDal._existe(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento) Then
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
            'Efetua a validação dos campos antes de salvar
            Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
            ' Validation runs before the DAL insert, so an ErroValidacaoException leaves the
            ' database untouched.
            _validar()

            RecebimentoPorLanCcBancariaDal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try

            _validar()
            Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
            ' When the stored row matches this object on the compared fields, no DAL update is
            ' issued at all.
            If _registroFoiAlterado() Then
                RecebimentoPorLanCcBancariaDal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
            RecebimentoPorLanCcBancariaDal._excluir(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's keys and sync flag, then _consultar overwrites them
        ' with the stored row; if no row is read the clone keeps the copied values and no change
        ' is reported. For example, a local IcSincronizado of True against a stored False returns
        ' True. clone._consultar throws when a key is 0, which _validar has already refused unless
        ' IcSincronizando is set.
        Dim clone As RecebimentoPorLanCcBancariaBO = _clonarObjeto()
        clone._consultar()
        If Not _objetoEIgual(clone) Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function _clonarObjeto() As RecebimentoPorLanCcBancariaBO
        Dim RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO = New RecebimentoPorLanCcBancariaBO(BDados)
        With RecebimentoPorLanCcBancariaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .NoRecebimento = Me.NoRecebimento
        End With

        Return RecebimentoPorLanCcBancariaBO
    End Function

    ''' <summary>
    ''' Compares the three keys and IcSincronizado only; NoCheckSum and the edit mode play no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO) As Boolean
        With RecebimentoPorLanCcBancariaBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoLanCcBancaria = Me.NoLanCcBancaria Then Return False
            If Not .NoRecebimento = Me.NoRecebimento Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Returns whatever the DAL's _consultarIdentificador gives for the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoPorLanCcBancaria(ByRef dal As IRecebimentoPorLanCcBancariaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
        Dim listValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim icValidar As Boolean = False

        ' Returns before any error is collected, so a synchronizing object is never checked.
        If Me.IcSincronizando Then Exit Sub

        ' A stored checksum that differs from the one loaded means the row changed after it was
        ' read; this error is filed under NoRecebimento.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            Dim NoCheckSumBD As Integer = RecebimentoPorLanCcBancariaDal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)
            If NoCheckSumBD <> NoCheckSum Then
                listValidacao.Add(New ExceptionValidacaoVO("NoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icValidar = True
            End If
        End If
        ' Every failed check is collected before throwing, so user 0 with receipt 0 yields one
        ' exception carrying two entries.
        If Me.CdPessoaUsuaria = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icValidar = True
        End If
        If Me.NoLanCcBancaria = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório"))
            icValidar = True
        End If
        If Me.NoRecebimento = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))
            icValidar = True
        End If

        If icValidar Then
            ' The message carries the receipt number, which is 0 when that field is itself one of
            ' the failures.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento Por LanCcBancaria {0}", Me.NoRecebimento.ToString()), Nothing, listValidacao)
        End If
    End Sub
    ''' <summary>
    ''' Same load as _consultar but keyed on user and entry only: it passes 0 as the receipt number,
    ''' takes the first row returned, and so also replaces NoRecebimento with the stored value.
    ''' </summary>
    Friend Sub _consultarPorNoLanCcBancaria()
        If CdPessoaUsuaria = 0 OrElse NoLanCcBancaria = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoPorLanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim RecebimentoPorLanCcBancariaDal As IRecebimentoPorLanCcBancariaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcBancariaDAL()
        Dim objRecebimentoPorLanCcBancaria As Data.Common.DbDataReader = Nothing
        Try
            objRecebimentoPorLanCcBancaria = RecebimentoPorLanCcBancariaDal._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, 0)
            '--------------------------------------------------------------------
            If objRecebimentoPorLanCcBancaria.Read Then
                If objRecebimentoPorLanCcBancaria("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = objRecebimentoPorLanCcBancaria("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If objRecebimentoPorLanCcBancaria("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = objRecebimentoPorLanCcBancaria("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If objRecebimentoPorLanCcBancaria("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = objRecebimentoPorLanCcBancaria("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = 0
                End If
                If objRecebimentoPorLanCcBancaria("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = objRecebimentoPorLanCcBancaria("No_Recebimento")
                Else
                    NoRecebimento = 0
                End If
                If objRecebimentoPorLanCcBancaria("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = objRecebimentoPorLanCcBancaria("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            Else
            End If
            _icFoiAtualizado = False
            '--------------------------------------------------------------------
        Catch ex As Exception
            Throw ex
        Finally
            If objRecebimentoPorLanCcBancaria IsNot Nothing Then
                objRecebimentoPorLanCcBancaria.Close()
            End If
        End Try
    End Sub
End Class
