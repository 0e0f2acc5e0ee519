' Keeps one link between a person's account entry and a receipt, identified by person, user, entry
' date, entry number and receipt number, and moves it to and from the database through a DAL that
' FabricaDeDados builds on each call. Setters for these fields and for the sync flag raise a
' private change flag only on a real change, and _consultar clears it after loading. _salvar
' chooses insert or update from NoEdicaoObjeto, falling back on the DAL's existence check. Inserts
' and updates are validated first, and updates also reload a copy and write only when it differs.
Imports BriviLio.Valor.Comum.Enumerador

Public Class RecebimentoPorLanCcPessoaBO
    Private _cdPessoa As Integer
    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoa = Value Then Exit Property
            _cdPessoa = Value
            _icFoiAtualizado = True
        End Set
    End Property
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria = Value Then Exit Property
            _cdPessoaUsuaria = Value
            _icFoiAtualizado = True
        End Set
    End Property
    Private _dtLancamento As Date
    Public Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal Value As Date)
            ' Date equality compares the whole value, so the same day with a different time of day
            ' counts as a change.
            If _dtLancamento = Value Then Exit Property
            _dtLancamento = Value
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
    Private _noLancamentoCcPessoa As Integer
    Public Property NoLancamentoCcPessoa() As Integer
        Get
            Return _noLancamentoCcPessoa
        End Get
        Set(ByVal Value As Integer)
            If _noLancamentoCcPessoa = Value Then Exit Property
            _noLancamentoCcPessoa = Value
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
    ''' Loaded from the database and compared by _validar on updates; assigning it never raises the
    ''' change flag.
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
    ''' When True, _validar exits before any check is made.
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
    ''' Sets DtLancamento to the default Date, the same value the rest of the class treats as
    ''' missing; the change flag is untouched because the setters are bypassed.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoa = 0
        _cdPessoaUsuaria = 0
        _dtLancamento = Nothing
        _icSincronizado = False
        _noLancamentoCcPessoa = 0
        _noRecebimento = 0
        _noCheckSum = 0
    End Sub
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' With only this Friend constructor, every instance starts bound to a connection, which
    ''' DefinirBDados can replace.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Nothing for a Date is its default value, midnight on 1 January of year 1, so an unset
        ' date counts as missing; all five key parts must be present or the method throws before
        ' any DAL call.
        If CdPessoa = 0 OrElse CdPessoaUsuaria = 0 OrElse DtLancamento = Nothing OrElse NoLancamentoCcPessoa = 0 OrElse NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If
        Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
        Dim objRecebimentoPorLanCcPessoa As Data.Common.DbDataReader = Nothing
        Try
            objRecebimentoPorLanCcPessoa = RecebimentoPorLanCcPessoaDal._consultar(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
            '--------------------------------------------------------------------
            If objRecebimentoPorLanCcPessoa.Read Then
                If objRecebimentoPorLanCcPessoa("Cd_Pessoa") IsNot DBNull.Value Then
                    CdPessoa = objRecebimentoPorLanCcPessoa("Cd_Pessoa")
                Else
                    CdPessoa = 0
                End If
                If objRecebimentoPorLanCcPessoa("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = objRecebimentoPorLanCcPessoa("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If objRecebimentoPorLanCcPessoa("Dt_Lancamento") IsNot DBNull.Value Then
                    DtLancamento = objRecebimentoPorLanCcPessoa("Dt_Lancamento")
                Else
                    DtLancamento = Nothing
                End If
                If objRecebimentoPorLanCcPessoa("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = objRecebimentoPorLanCcPessoa("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If objRecebimentoPorLanCcPessoa("No_LancamentoCcPessoa") IsNot DBNull.Value Then
                    NoLancamentoCcPessoa = objRecebimentoPorLanCcPessoa("No_LancamentoCcPessoa")
                Else
                    NoLancamentoCcPessoa = 0
                End If
                If objRecebimentoPorLanCcPessoa("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = objRecebimentoPorLanCcPessoa("No_Recebimento")
                Else
                    NoRecebimento = 0
                End If
                If objRecebimentoPorLanCcPessoa("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = objRecebimentoPorLanCcPessoa("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            Else
            End If
            ' Reset even when no row was read; the key fields then keep the values used for the
            ' lookup.
            _icFoiAtualizado = False
            '--------------------------------------------------------------------
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the load succeeded or threw.
            If objRecebimentoPorLanCcPessoa IsNot Nothing Then
                objRecebimentoPorLanCcPessoa.Close()
            End If
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Any mode other than Incluir or Alterar asks the DAL whether the five-part key
            ' exists, then updates or inserts; on that path _validar skips the checksum comparison
            ' because the mode is not Alterar.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
                If RecebimentoPorLanCcPessoaDal._existe(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento) Then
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
            Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
            ' Validation runs before the DAL insert, so a failure leaves the database untouched.
            _validar()

            RecebimentoPorLanCcPessoaDal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try

            _validar()
            Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
            ' No DAL update is issued when the stored row matches this object on the compared
            ' fields.
            If _registroFoiAlterado() Then
                RecebimentoPorLanCcPessoaDal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
            RecebimentoPorLanCcPessoaDal._excluir(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the keys and sync flag, then _consultar overwrites them from the stored
        ' row; if no row is read the copies stay and no change is reported. A local IcSincronizado
        ' of True against a stored False returns True.
        Dim clone As RecebimentoPorLanCcPessoaBO = _clonarObjeto()
        clone._consultar()
        If Not _objetoEIgual(clone) Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function _clonarObjeto() As RecebimentoPorLanCcPessoaBO
        Dim RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO = New RecebimentoPorLanCcPessoaBO(BDados)
        With RecebimentoPorLanCcPessoaBO
            .CdPessoa = Me.CdPessoa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtLancamento = Me.DtLancamento
            .IcSincronizado = Me.IcSincronizado
            .NoLancamentoCcPessoa = Me.NoLancamentoCcPessoa
            .NoRecebimento = Me.NoRecebimento
        End With

        Return RecebimentoPorLanCcPessoaBO
    End Function

    ''' <summary>
    ''' Compares the five keys and IcSincronizado; NoCheckSum and the edit mode play no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) As Boolean
        With RecebimentoPorLanCcPessoaBO
            If Not .CdPessoa = Me.CdPessoa Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .DtLancamento = Me.DtLancamento Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoLancamentoCcPessoa = Me.NoLancamentoCcPessoa Then Return False
            If Not .NoRecebimento = Me.NoRecebimento Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Returns whatever the DAL's _consultarIdentificador gives for the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoPorLanCcPessoa(ByRef dal As IRecebimentoPorLanCcPessoaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim RecebimentoPorLanCcPessoaDal As IRecebimentoPorLanCcPessoaDAL = FabricaDeDados.FabricarRecebimentoPorLanCcPessoaDAL()
        Dim listValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim icValidar As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        ' Only in Alterar mode is the stored checksum compared with the loaded one; a difference
        ' means the row changed after it was read, and the error is filed under
        ' NoLancamentoCcPessoa.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            Dim NoCheckSumBD As Integer = RecebimentoPorLanCcPessoaDal._obterNoCheckSum(BDados, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
            If NoCheckSumBD <> NoCheckSum Then
                listValidacao.Add(New ExceptionValidacaoVO("NoLancamentoCcPessoa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icValidar = True
            End If
        End If
        ' User, person, date and entry number are required here and every failure is collected
        ' before one exception is thrown; a NoRecebimento of 0 passes this step, and on the update
        ' path clone._consultar then throws its plain Exception.
        If Me.CdPessoaUsuaria = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icValidar = True
        End If
        If Me.CdPessoa = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("CdPessoa", "Obrigatório"))
            icValidar = True
        End If
        If Me.DtLancamento = Nothing Then
            listValidacao.Add(New ExceptionValidacaoVO("DtLancamento", "Obrigatório"))
            icValidar = True
        End If
        If Me.NoLancamentoCcPessoa = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("NoLancamentoCcPessoa", "Obrigatório"))
            icValidar = True
        End If

        If icValidar Then
            ' The message carries the entry number, which is 0 when that field is itself one of
            ' the failures.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento Por LanCcPessoa {0}", Me.NoLancamentoCcPessoa.ToString()), Nothing, listValidacao)
        End If
    End Sub
End Class
