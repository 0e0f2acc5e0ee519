' Holds one RecebimentoCupom row, keyed by CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora
' and NoRecebimento, and sends its reads and writes through a DAL object that FabricaDeDados
' creates on each call. The key and data setters raise a change flag only when the value really
' changes, and _consultar fills the object through those setters before clearing the flag. _salvar
' chooses insert or update from NoEdicaoObjeto, or asks the database whether the key exists when
' the mode is neither, and both paths run _validar first. An update is written only when a fresh
' read of the stored row differs from the values in memory.
Imports BriviLio.Valor.Comum

''' <summary>
''' Encapsula a classe de RecebimentoCupom para fazer a persistencia e validação dos dados.
''' </summary>
Public Class RecebimentoCupomBO

#Region "Atributos"
    ''' <summary>
    ''' Key and data fields. An Integer, Date or Byte left at its default (0 or the empty date)
    ''' counts as absent in both _consultar and _validar.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dtEmissao As Date
    Private _icSincronizado As Boolean
    Private _noCupomFiscal As Integer
    Private _noImpressora As Byte
    Private _noRecebimento As Integer
    ''' <summary>
    ''' Filled by _consultar from the row. In update mode, _validar compares it with the stored
    ''' value to reject edits made on stale data.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the _salvar path: insert, update, or an existence query for any other value.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When true, _validar returns before any check, so neither the checksum nor the required
    ''' fields are verified.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Connection wrapper passed to every DAL call. Copies made by _clonarObjeto share this same
    ''' reference.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing gives Boolean's default, so a new object reports no change.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#End Region 'Atributos


#Region "Construtores"

    ''' <summary>
    ''' Only code in the same assembly can create instances, and every field starts at its default.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Construtores


#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' The change flag rises only on a real change. Assigning the value already held leaves
            ' FoiAtualizado as it was.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao() As Date
        Get
            Return _dtEmissao
        End Get
        Set(ByVal Value As Date)
            If _dtEmissao <> Value Then
                _dtEmissao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCupomFiscal() As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(ByVal Value As Integer)
            If _noCupomFiscal <> Value Then
                _noCupomFiscal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImpressora() As Byte
        Get
            Return _noImpressora
        End Get
        Set(ByVal Value As Byte)
            If _noImpressora <> Value Then
                _noImpressora = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal Value As Integer)
            If _noRecebimento <> Value Then
                _noRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' The checksum, edit-mode and synchronising setters never raise the change flag, so
            ' loading them does not mark the object as modified.
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Propriedades


#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly, so the change flag keeps its previous value.
    ''' NoEdicaoObjeto, IcSincronizando and the connection are left untouched.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dtEmissao = Nothing
        _icSincronizado = Nothing
        _noCupomFiscal = Nothing
        _noImpressora = Nothing
        _noRecebimento = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Returns true once a key or data property has received a different value since construction
    ''' or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls and later clones use the new connection, while copies already made keep the
    ''' earlier one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub


#End Region 'Métodos Públicos


#Region "Métodos Não Públicos"

    Friend Sub _consultar()

        ' Every key part must be non-default. For example, NoImpressora = 0 or an unset DtEmissao
        ' throws before any query runs.
        If (Me.CdPessoaUsuaria = Nothing OrElse Me.DtEmissao = Nothing OrElse Me.NoCupomFiscal = Nothing OrElse Me.NoImpressora = Nothing) OrElse Me.NoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da RecebimentoCupom, não foi informado o código para pesquisa")
        End If

        Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try
            ' Only the first row is read. If none comes back, the fields keep the values that were
            ' used as the search key.
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora, Me.NoRecebimento)
            If dr.Read Then
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    ' Values pass through the setters, which raise the change flag; the flag is
                    ' cleared after the read.
                    Me.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not dr.Item("Dt_Emissao") Is DBNull.Value Then
                    Me.DtEmissao = CDate(dr.Item("Dt_Emissao"))
                Else
                    Me.DtEmissao = Nothing
                End If
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not dr.Item("No_CupomFiscal") Is DBNull.Value Then
                    Me.NoCupomFiscal = CInt(dr.Item("No_CupomFiscal"))
                Else
                    Me.NoCupomFiscal = Nothing
                End If
                If Not dr.Item("No_Impressora") Is DBNull.Value Then
                    Me.NoImpressora = CByte(dr.Item("No_Impressora"))
                Else
                    Me.NoImpressora = Nothing
                End If
                If Not dr.Item("No_Recebimento") Is DBNull.Value Then
                    Me.NoRecebimento = CInt(dr.Item("No_Recebimento"))
                Else
                    Me.NoRecebimento = Nothing
                End If


                If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' The flag is reset even when no row was found, so a freshly loaded object reports no
            ' change.
            Me._icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub


    ''' <summary>
    ''' IcImportadoDeVendaECF suppresses updates only. With it set, an existing record is left
    ''' untouched and only missing ones are inserted.
    ''' </summary>
    Friend Sub _salvar(Optional ByVal IcImportadoDeVendaECF As Boolean = False)
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Insercao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                If Not IcImportadoDeVendaECF Then
                    Me._alterar()
                End If
            Else
                ' Any edit mode other than insert or update falls back to asking the database
                ' whether the full key exists.
                Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora, Me.NoRecebimento) Then
                    If Not IcImportadoDeVendaECF Then
                        Me._alterar()
                    End If
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
            ' Validation runs before the insert, so an object that fails it never reaches the DAL.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' The checksum test runs before the comparison read, so a stale object is rejected
            ' even when its values match the stored row.
            Me._validar()
            Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
            ' Skips the write when the stored row already holds the same values.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
            ' Deletes by the five key values, with no validation or checksum check first.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora, Me.NoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy with the same key, reloads the copy from the database and compares it with
    ''' this object. If the key finds no row, the copy keeps this object's values, the comparison
    ''' reports equal and no update is issued.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objClone As RecebimentoCupomBO = Me._clonarObjeto
        objClone._consultar()
        Return Not Me._objetoEIgual(objClone)
    End Function

    Friend Function _clonarObjeto() As RecebimentoCupomBO
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, because _consultar on the
        ' copy needs only the key.
        Dim x As New RecebimentoCupomBO(Me.BDados)
        With x
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtEmissao = Me.DtEmissao
            .IcSincronizado = Me.IcSincronizado
            .NoCupomFiscal = Me.NoCupomFiscal
            .NoImpressora = Me.NoImpressora
            .NoRecebimento = Me.NoRecebimento
        End With
        Return x
    End Function

    ''' <summary>
    ''' Compares the five key fields and IcSincronizado, stopping at the first difference.
    ''' NoCheckSum is ignored, so a difference in the checksum alone counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoCupomBO As RecebimentoCupomBO) As Boolean
        With RecebimentoCupomBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .DtEmissao <> Me.DtEmissao Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NoCupomFiscal <> Me.NoCupomFiscal Then
                Return False
            End If
            If .NoImpressora <> Me.NoImpressora Then
                Return False
            End If
            If .NoRecebimento <> Me.NoRecebimento Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever the DAL identifier query yields for the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoCupom(ByRef dal As IRecebimentoCupomDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failure before throwing, so the caller sees all problems at once. Example: an
    ''' update with an outdated checksum and NoImpressora = 0 throws a single ErroValidacaoException
    ''' holding two entries.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL

        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim temPendencia As Boolean = False

        ' Synchronisation bypasses every check below.
        If IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Compares the stored checksum with the one this object read. A mismatch means the row
            ' changed after it was loaded.
            If dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora, Me.NoRecebimento) <> Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("NoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temPendencia = True
            End If
        End If
        ' Default values count as missing, so a key of 0 is rejected here just as in _consultar.
        If Me.CdPessoaUsuaria = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))

            temPendencia = True
        End If

        If Me.DtEmissao = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório"))

            temPendencia = True
        End If

        If Me.NoCupomFiscal = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoCupomFiscal", "Obrigatório"))

            temPendencia = True
        End If

        If Me.NoImpressora = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))

            temPendencia = True
        End If

        If Me.NoRecebimento = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))

            temPendencia = True
        End If

        If temPendencia Then
            ' The message includes NoRecebimento, which shows 0 when that field is the missing
            ' one.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento Cupom {0}", Me.NoRecebimento.ToString), Nothing, validacoes)
        End If
    End Sub


    ''' <summary>
    ''' Queries the DAL with four key parts, leaving out NoRecebimento, and returns its integer
    ''' result unchanged. The ByRef arguments are only read here.
    ''' </summary>
    Friend Function _existeRecebimento(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer
        Dim dal As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL
        Return dal._existeRecebimento(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

    End Function

#End Region 'Métodos Não Públicos


End Class
