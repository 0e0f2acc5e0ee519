' Keeps one record of a batch in a CNAB 240 file in memory and moves it to and from the database
' through the DAL that FabricaDeDados builds. The record is identified by CdArquivoCNAB240,
' CdLoteArquivoCNAB240, CdPessoaUsuaria and NoRegistroLoteArquivoCNAB240. The data setters mark
' the object changed only on a real change, and _consultar loads by the four keys and then clears
' that mark. _salvar picks insert or update from NoEdicaoObjeto, or from a DAL existence check on
' the keys. Inserts first take a missing record number from the DAL; updates validate the
' checksum, then write only when a fresh read differs.
Imports System.Data.Common

Public Class RegistroLoteArquivoCNAB240BO

#Region "Atributos"

    Private _conexao As DbConnection
    Private _cdAgencia As Integer
    Private _cdArquivoCNAB240 As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _cdLoteArquivoCNAB240 As Integer
    Private _cdPessoa As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtPagamento As Date
    Private _dvAgencia As String
    Private _dvAgenciaConta As String
    Private _dvConta As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Uses -1 as its empty value, both in Limpar and when the column is DBNull, while the other
    ''' numeric fields use 0.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noCamaraCentralizadora As Integer
    Private _noFinalidade As Integer
    Private _noModoAviso As Integer
    Private _noRegistroLoteArquivoCNAB240 As Integer
    Private _vlPagamento As Decimal
    ''' <summary>
    ''' Checksum from the last _consultar. Its setter never raises the change flag and _clonarObjeto
    ''' does not copy it; it serves the Alterar-mode check in _validar.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum test runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the data setters when a value differs and cleared at the end of _consultar;
    ''' FoiAtualizado exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only code in this assembly creates the object; the context given here is used by
    ''' every DAL call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByREf BDados As BancoDeDados)

        _BDados = BDados

    End Sub

#End Region

#Region "Propriedades publicas"

    ''' <summary>
    ''' Every data setter follows this pattern: it assigns and raises the change flag only when the
    ''' new value differs from the current one.
    ''' </summary>
    Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(value As Integer)
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdArquivoCNAB240() As Integer
        Get
            Return _cdArquivoCNAB240
        End Get
        Set(value As Integer)
            If _cdArquivoCNAB240 <> value Then
                _cdArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(value As Integer)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdLoteArquivoCNAB240() As Integer
        Get
            Return _cdLoteArquivoCNAB240
        End Get
        Set(value As Integer)
            If _cdLoteArquivoCNAB240 <> value Then
                _cdLoteArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(value As Integer)
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtPagamento() As Date
        Get
            Return _dtPagamento
        End Get
        Set(value As Date)
            If _dtPagamento <> value Then
                _dtPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DvAgencia() As String
        Get
            Return _dvAgencia
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to String.Empty, so setting an empty
            ' check digit on a new object leaves the change flag False.
            If _dvAgencia <> value Then
                _dvAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DvAgenciaConta() As String
        Get
            Return _dvAgenciaConta
        End Get
        Set(value As String)
            If _dvAgenciaConta <> value Then
                _dvAgenciaConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DvConta() As String
        Get
            Return _dvConta
        End Get
        Set(value As String)
            If _dvConta <> value Then
                _dvConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCamaraCentralizadora() As Integer
        Get
            Return _noCamaraCentralizadora
        End Get
        Set(value As Integer)
            If _noCamaraCentralizadora <> value Then
                _noCamaraCentralizadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoFinalidade() As Integer
        Get
            Return _noFinalidade
        End Get
        Set(value As Integer)
            If _noFinalidade <> value Then
                _noFinalidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoModoAviso() As Integer
        Get
            Return _noModoAviso
        End Get
        Set(value As Integer)
            If _noModoAviso <> value Then
                _noModoAviso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRegistroLoteArquivoCNAB240() As Integer
        Get
            Return _noRegistroLoteArquivoCNAB240
        End Get
        Set(value As Integer)
            If _noRegistroLoteArquivoCNAB240 <> value Then
                _noRegistroLoteArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Decimal equality ignores scale, so 10.5 and 10.50 are equal and do not raise the flag.
    ''' </summary>
    Public Property VlPagamento() As Decimal
        Get
            Return _vlPagamento
        End Get
        Set(value As Decimal)
            If _vlPagamento <> value Then
                _vlPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Writes the fields directly, so the change flag, NoEdicaoObjeto, IcSincronizando and BDados
    ''' keep their values. Afterwards all four keys are 0, and _consultar throws until they are set
    ''' again.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _cdArquivoCNAB240 = 0
        _cdBanco = 0
        _cdConta = 0
        _cdLoteArquivoCNAB240 = 0
        _cdPessoa = 0
        _cdPessoaUsuaria = 0
        _dtPagamento = Date.MinValue
        _dvAgencia = String.Empty
        _dvAgenciaConta = String.Empty
        _dvConta = String.Empty
        _icSincronizado = False
        _noBDFezAtualizacao = -1
        _noCamaraCentralizadora = 0
        _noFinalidade = 0
        _noModoAviso = 0
        _noRegistroLoteArquivoCNAB240 = 0
        _vlPagamento = 0
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the context used by later DAL calls and by any copy _clonarObjeto makes afterwards.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Needs all four keys nonzero; for example, CdArquivoCNAB240 = 3 with
    ''' NoRegistroLoteArquivoCNAB240 = 0 throws before any DAL call. Only the first row returned is
    ''' read, and with no row the fields keep their values.
    ''' </summary>
    Friend Sub _consultar()

        If _cdArquivoCNAB240 = 0 OrElse _cdLoteArquivoCNAB240 = 0 OrElse _cdPessoaUsuaria = 0 OrElse _noRegistroLoteArquivoCNAB240 = 0 Then
            Throw New Exception("Erro na consulta da RegistroLoteArquivoCNAB240, não foi informado o código para pesquisa")
        End If

        Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
        Dim reader As DbDataReader = Nothing

        Try

            reader = dal._consultar(BDados, _cdArquivoCNAB240, _cdLoteArquivoCNAB240, _cdPessoaUsuaria, _noRegistroLoteArquivoCNAB240)

            If reader.Read Then

                ' Each column maps DBNull to the same default Limpar uses, and other values
                ' convert implicitly from Object through the setters.
                If reader.Item("Cd_Agencia") IsNot DBNull.Value Then
                    CdAgencia = reader.Item("Cd_Agencia")
                Else
                    CdAgencia = 0
                End If
                If reader.Item("Cd_ArquivoCNAB240") IsNot DBNull.Value Then
                    CdArquivoCNAB240 = reader.Item("Cd_ArquivoCNAB240")
                Else
                    CdArquivoCNAB240 = 0
                End If
                If reader.Item("Cd_Banco") IsNot DBNull.Value Then
                    CdBanco = reader.Item("Cd_Banco")
                Else
                    CdBanco = 0
                End If
                If reader.Item("Cd_Conta") IsNot DBNull.Value Then
                    CdConta = reader.Item("Cd_Conta")
                Else
                    CdConta = 0
                End If
                If reader.Item("Cd_LoteArquivoCNAB240") IsNot DBNull.Value Then
                    CdLoteArquivoCNAB240 = reader.Item("Cd_LoteArquivoCNAB240")
                Else
                    CdLoteArquivoCNAB240 = 0
                End If
                If reader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                    CdPessoa = reader.Item("Cd_Pessoa")
                Else
                    CdPessoa = 0
                End If
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If reader.Item("Dt_Pagamento") IsNot DBNull.Value Then
                    DtPagamento = reader.Item("Dt_Pagamento")
                Else
                    DtPagamento = Date.MinValue
                End If
                If reader.Item("Dv_Agencia") IsNot DBNull.Value Then
                    DvAgencia = reader.Item("Dv_Agencia")
                Else
                    DvAgencia = String.Empty
                End If
                If reader.Item("Dv_AgenciaConta") IsNot DBNull.Value Then
                    DvAgenciaConta = reader.Item("Dv_AgenciaConta")
                Else
                    DvAgenciaConta = String.Empty
                End If
                If reader.Item("Dv_Conta") IsNot DBNull.Value Then
                    DvConta = reader.Item("Dv_Conta")
                Else
                    DvConta = String.Empty
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If reader.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    NoBDFezAtualizacao = reader.Item("No_BDFezAtualizacao")
                Else
                    ' DBNull here becomes -1, matching Limpar, not 0 as for the other numeric
                    ' columns.
                    NoBDFezAtualizacao = -1
                End If
                If reader.Item("No_CamaraCentralizadora") IsNot DBNull.Value Then
                    NoCamaraCentralizadora = reader.Item("No_CamaraCentralizadora")
                Else
                    NoCamaraCentralizadora = 0
                End If
                If reader.Item("No_Finalidade") IsNot DBNull.Value Then
                    NoFinalidade = reader.Item("No_Finalidade")
                Else
                    NoFinalidade = 0
                End If
                If reader.Item("No_ModoAviso") IsNot DBNull.Value Then
                    NoModoAviso = reader.Item("No_ModoAviso")
                Else
                    NoModoAviso = 0
                End If
                If reader.Item("No_RegistroLoteArquivoCNAB240") IsNot DBNull.Value Then
                    NoRegistroLoteArquivoCNAB240 = reader.Item("No_RegistroLoteArquivoCNAB240")
                Else
                    NoRegistroLoteArquivoCNAB240 = 0
                End If
                If reader.Item("Vl_Pagamento") IsNot DBNull.Value Then
                    VlPagamento = reader.Item("Vl_Pagamento")
                Else
                    VlPagamento = 0
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = reader.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared after the copy because the setters above raised the flag while loading.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' Close runs even if Read or a conversion throws; reader is still Nothing if the DAL
            ' call itself failed.
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Incluir and Alterar modes go straight to their method, and any other mode asks dal._existe
    ''' with the four keys. On that path _validar skips the checksum test, which applies only in
    ''' Alterar mode.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else

                Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
                If dal._existe(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240) Then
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

            Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL

            ' The number must be assigned before _validar and dal._incluir read Me. A 0 becomes
            ' whatever _consultarIdentificador returns, and that value is also the return value; a
            ' nonzero number set by the caller is kept.
            If NoRegistroLoteArquivoCNAB240 = 0 Then
                NoRegistroLoteArquivoCNAB240 = _consultarIdentificadorRegistroLoteArquivoCNAB240(dal)
            End If

            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

        Return NoRegistroLoteArquivoCNAB240

    End Function
    ''' <summary>
    ''' Validation comes before the comparison, so a stale checksum throws even when no field
    ''' differs.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()

            Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL

            ' The comparison runs _consultar on a copy, which throws if any of the four keys is 0.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            Else
                ' With no As clause on the function, leaving here returns Nothing rather than the
                ' record number.
                Exit Function
            End If

        Catch ex As Exception

            Throw ex

        End Try

        Return NoRegistroLoteArquivoCNAB240

    End Function
    Friend Sub _excluir()

        Try

            Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL

            ' Deletes by the same four keys that _consultar, _existe and _obterNoCheckSum use.
            dal._excluir(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub
    ''' <summary>
    ''' Reloads a copy built from the current values. If no row is found, the copy keeps those
    ''' values, compares equal and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objCopia As RegistroLoteArquivoCNAB240BO = _clonarObjeto()
        objCopia._consultar()
        Return Not _objetoEIgual(objCopia)
    End Function
    ''' <summary>
    ''' Copies the data fields through the setters onto a new object on the same context;
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults, and _consultar on the
    ''' copy needs none of them.
    ''' </summary>
    Friend Function _clonarObjeto() As RegistroLoteArquivoCNAB240BO

        _clonarObjeto = New RegistroLoteArquivoCNAB240BO(BDados)

        With _clonarObjeto

            .CdAgencia = Me.CdAgencia
            .CdArquivoCNAB240 = Me.CdArquivoCNAB240
            .CdBanco = Me.CdBanco
            .CdConta = Me.CdConta
            .CdLoteArquivoCNAB240 = Me.CdLoteArquivoCNAB240
            .CdPessoa = Me.CdPessoa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtPagamento = Me.DtPagamento
            .DvAgencia = Me.DvAgencia
            .DvAgenciaConta = Me.DvAgenciaConta
            .DvConta = Me.DvConta
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoCamaraCentralizadora = Me.NoCamaraCentralizadora
            .NoFinalidade = Me.NoFinalidade
            .NoModoAviso = Me.NoModoAviso
            .NoRegistroLoteArquivoCNAB240 = Me.NoRegistroLoteArquivoCNAB240
            .VlPagamento = Me.VlPagamento

        End With

    End Function
    ''' <summary>
    ''' Returns False at the first differing field. NoBDFezAtualizacao and NoCheckSum are not
    ''' compared, so a difference in only those counts as unchanged and _alterar sends no update.
    ''' </summary>
    Friend Function _objetoEIgual(RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO) As Boolean

        With RegistroLoteArquivoCNAB240BO

            If .CdAgencia <> Me.CdAgencia Then
                Return False
            End If
            If .CdArquivoCNAB240 <> Me.CdArquivoCNAB240 Then
                Return False
            End If
            If .CdBanco <> Me.CdBanco Then
                Return False
            End If
            If .CdConta <> Me.CdConta Then
                Return False
            End If
            If .CdLoteArquivoCNAB240 <> Me.CdLoteArquivoCNAB240 Then
                Return False
            End If
            If .CdPessoa <> Me.CdPessoa Then
                Return False
            End If
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .DtPagamento <> Me.DtPagamento Then
                Return False
            End If
            If .DvAgencia <> Me.DvAgencia Then
                Return False
            End If
            If .DvAgenciaConta <> Me.DvAgenciaConta Then
                Return False
            End If
            If .DvConta <> Me.DvConta Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NoCamaraCentralizadora <> Me.NoCamaraCentralizadora Then
                Return False
            End If
            If .NoFinalidade <> Me.NoFinalidade Then
                Return False
            End If
            If .NoModoAviso <> Me.NoModoAviso Then
                Return False
            End If
            If .NoRegistroLoteArquivoCNAB240 <> Me.NoRegistroLoteArquivoCNAB240 Then
                Return False
            End If
            If .VlPagamento <> Me.VlPagamento Then
                Return False
            End If

        End With

        Return True

    End Function

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Called only from _incluir when the record number is 0; the DAL works out the identifier from
    ''' the current context alone.
    ''' </summary>
    Private Function _consultarIdentificadorRegistroLoteArquivoCNAB240(ByRef dal As IRegistroLoteArquivoCNAB240DAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function
    ''' <summary>
    ''' Returns without checks while IcSincronizando is True. In Alterar mode it reads the stored
    ''' checksum by the four keys. If NoCheckSum was loaded as 12 and 13 is stored, it adds one
    ''' error and throws ErroValidacaoException carrying the list, with CdArquivoCNAB240 in the
    ''' message, before any write.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL

        Dim listErros As New List(Of ExceptionValidacaoVO)
        Dim icErroValidacao As Boolean = False

        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

            If dal._obterNoCheckSum(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240) <> NoCheckSum Then
                listErros.Add(New ExceptionValidacaoVO("CdRegistroLoteArquivoCNAB240", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If

        End If

        If icErroValidacao Then

            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdArquivoCNAB240.ToString), Nothing, listErros)

        End If

    End Sub

#End Region

End Class
