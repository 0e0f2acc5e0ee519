' Holds one electronic-order record, keyed by user code and order number, and moves it to and from
' the database through the DAL that FabricaDeDados supplies. Property setters raise a changed flag
' whenever a key or sync value actually differs, and _validar reads that flag on a reloaded copy
' to detect that the number already exists. _salvar routes to _incluir or _alterar by edit mode,
' or by an existence query when the mode is neither. Both run _validar before the DAL write, and
' _alterar writes only when the stored row differs from memory.
Imports System.Transactions
Imports System.Data.Common
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Public Class ComandaEletronicaBO

#Region " Variaveis Internas "
    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As System.Int32
    Private _icSincronizado As System.Boolean
    Private _noComandaEletronica As System.Int32
    Private _noCheckSum As System.Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As System.Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the CdPessoaUsuaria, IcSincronizado and NoComandaEletronica setters when the value
    ''' changes; the checksum and mode properties never touch it. In this class only _consultar
    ''' lowers it, and only when it finds no row.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' True while _validar runs for an insert, so only inserts are checked for an existing number.
    ''' </summary>
    Private _icIncluindo As Boolean = False
#End Region

#Region " Construtores "
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region " Propriedades Publicas "
    Public Property CdPessoaUsuaria() As System.Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As System.Int32)
            If Me._cdPessoaUsuaria <> value Then Me._icFoiAtualizado = True
            Me._cdPessoaUsuaria = value
        End Set
    End Property

    Public Property IcSincronizado() As System.Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As System.Boolean)
            If Me._icSincronizado <> value Then Me._icFoiAtualizado = True
            Me._icSincronizado = value
        End Set
    End Property

    Public Property NoComandaEletronica() As System.Int32
        Get
            Return Me._noComandaEletronica
        End Get
        Set(ByVal value As System.Int32)
            If Me._noComandaEletronica <> value Then Me._icFoiAtualizado = True
            Me._noComandaEletronica = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the checksum does not mark the object as changed; it only holds the loaded value
    ''' for the staleness check in _validar.
    ''' </summary>
    Public Property NoCheckSum() As System.Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As System.Int32)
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

    ''' <summary>
    ''' When True, _validar returns at once, skipping the staleness, required-field and duplicate
    ''' checks.
    ''' </summary>
    Public Property IcSincronizando() As System.Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As System.Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


#End Region

#Region " Métodos Publicas "

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the changed flag, edit mode and sync
    ''' switch keep their current values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdPessoaUsuaria = 0
        Me._icSincronizado = False
        Me._noComandaEletronica = 0
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region " Métodos InterNal "
    Friend Sub _consultar()

        ' An Int32 compared with Nothing is compared with 0, so a key of 0 counts as not informed
        ' and the query is never sent.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoComandaEletronica = Nothing Then
            Throw New Exception("Erro na consulta da ComandaEletronica, não foi informado o código para pesquisa")
        End If
        Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica)
            If dr.Read() Then
                ' Values go through the setters, so each column that differs from memory raises
                ' the changed flag, which is not lowered when a row is found; null columns become
                ' 0 or False.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("No_ComandaEletronica") IsNot DBNull.Value Then
                    Me.NoComandaEletronica = CInt(dr("No_ComandaEletronica"))
                Else
                    Me.NoComandaEletronica = Nothing
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            Else
                ' No row: clearing the flag is the signal _validar reads to tell that this number
                ' is not stored yet.
                Me._icFoiAtualizado = False
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the DAL whether
    ''' the key pair exists. On that last path the mode is not Alteracao, so _validar skips the
    ''' checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica) Then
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
            Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
            ' A number of 0 means none was chosen, so the next one is taken from the DAL before
            ' validation; a number the caller supplied is kept and then checked for duplicates.
            If Me.NoComandaEletronica = Nothing Then
                Me.NoComandaEletronica = _consultarIdentificadorComandaEletronica(dal)
            End If

            ' The flag stays True after this call until _alterar resets it.
            Me._icIncluindo = True
            _validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoComandaEletronica
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object: the order number after a write, or
    ''' Nothing when the record was unchanged and Exit Function skips the write.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._icIncluindo = False
            _validar()
            Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoComandaEletronica
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' If no row is found, the reloaded copy keeps this object's copied values, compares equal, and
    ''' the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As ComandaEletronicaBO = Me._clonarObjeto()
        objeto._consultar()
        Return Not _objetoEIgual(objeto)
    End Function

    ''' <summary>
    ''' Only the two keys and IcSincronizado are copied; the checksum, mode and sync switch stay at
    ''' their defaults. The copy starts at 0/False, so any non-zero key raises the copy's changed
    ''' flag here, and _validar relies on that.
    ''' </summary>
    Friend Function _clonarObjeto() As ComandaEletronicaBO
        Dim objClonado As ComandaEletronicaBO = New ComandaEletronicaBO(BDados)
        With objClonado
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoComandaEletronica = Me.NoComandaEletronica
        End With

        Return objClonado
    End Function

    ''' <summary>
    ''' The checksum is not part of the comparison, only the three fields the clone carries.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ComandaEletronicaBO As ComandaEletronicaBO) As Boolean
        With ComandaEletronicaBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoComandaEletronica <> Me.NoComandaEletronica Then Return False

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorComandaEletronica(ByRef dal As IComandaEletronicaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " Métodos Privados "
    ''' <summary>
    ''' Every failed rule is collected and thrown together in one ErroValidacaoException. In
    ''' Alteracao mode, a checksum held here that differs from the DAL's stored checksum marks the
    ''' record as out of date and refuses the update.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
        Dim ListaExceptionValidacaoVO As New List(Of Valor.ExceptionValidacaoVO)
        Dim _teveErro As Boolean = False
        If Me.IcSincronizando Then Exit Sub
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            If dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica) <> Me.NoCheckSum Then
                ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdComandaEletronica", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _teveErro = True
            End If
        End If

        If Me.CdPessoaUsuaria = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            _teveErro = True
        End If
        If Me.NoComandaEletronica = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoComandaEletronica", "Obrigatório"))
            _teveErro = True
        Else
            ' A copy is reloaded from any matching row, so the in-memory values stay. The
            ' copy's changed flag is cleared only when no row is found.
            Dim objeto As ComandaEletronicaBO = Me._clonarObjeto()
            objeto._consultar()
            ' Example: inserting number 15 for user 3 clones (3, 15), and its setters raise its
            ' flag. If a row exists the flag stays True and the duplicate error is added; if not,
            ' _consultar clears it and the insert goes on.
            If Me._icIncluindo AndAlso objeto._icFoiAtualizado Then
                ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoComandaEletronica", "Já existe cadastrada comanda com esse número"))
                _teveErro = True
            End If

        End If
        If _teveErro Then
            ' The message carries the order number, which shows as 0 when it is unset.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoComandaEletronica.ToString()), Nothing, ListaExceptionValidacaoVO)
        End If
    End Sub
#End Region

End Class
