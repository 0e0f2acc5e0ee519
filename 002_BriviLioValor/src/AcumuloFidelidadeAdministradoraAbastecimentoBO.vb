' Holds one row that ties three integer codes together with a checksum, and moves it between
' memory and the database through a data-access object taken from FabricaDeDados for each
' operation. The lookup methods fill the fields from the first row of a reader and then clear the
' change flag. The key setters raise that flag only when a value actually changes. Saving is
' routed by NoEdicaoObjeto to insert or update, or, for any other mode, to whichever one an
' existence check selects. Inserts and updates pass through _validar first. In update mode,
' outside synchronisation, _validar rejects the write when the stored checksum differs from the
' one loaded earlier, so a record should be queried before it is changed.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Public Class AcumuloFidelidadeAdministradoraAbastecimentoBO

#Region "Atributos Privados"
    Private _conexao As DbConnection
    Private _cdAbastecimento As Integer
    Private _cdAcumuloFidelidadeAdministradora As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Checksum read with the record. In update mode _validar compares it with the stored value.
    ''' Its setter does not raise the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path taken by _salvar and decides whether _validar performs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum check is made.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the three key setters when a value changes and cleared at the end of each lookup.
    ''' Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region 'Fim Atributos Privados

#Region "Construtores - Destrutores"

    ''' <summary>
    ''' Stores the database handle passed to every data-access call. The constructor is Friend, so
    ''' instances can only be created inside the assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region 'Fim Construtor - Destrutor

#Region "Propriedades"

    Public Property CdAbastecimento As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(ByVal Value As Integer)
            ' Assigning the same value leaves the change flag alone. For example, 5 to 5 keeps the
            ' flag as it was, while 5 to 7 raises it. The other two key setters follow the same
            ' rule.
            If Not _cdAbastecimento = Value Then
                _cdAbastecimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAcumuloFidelidadeAdministradora As Integer
        Get
            Return _cdAcumuloFidelidadeAdministradora
        End Get
        Set(ByVal Value As Integer)
            If Not _cdAcumuloFidelidadeAdministradora = Value Then
                _cdAcumuloFidelidadeAdministradora = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If Not _cdPessoaUsuaria = Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Fim Propriedades

#Region "Métodos Públicos"
    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the change flag,
    ''' NoEdicaoObjeto and IcSincronizando keep their values. For Integer fields Nothing means 0.
    ''' </summary>
    Public Sub Limpar()
        _cdAbastecimento = Nothing
        _cdAcumuloFidelidadeAdministradora = Nothing
        _cdPessoaUsuaria = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True when a key setter has changed a value since construction or since the last lookup.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later data-access calls. A copy made by _clonarObjeto takes
    ''' whichever handle is set at that moment.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region 'Fim Métodos Públicos

#Region "Métodos Friend"

    ''' <summary>
    ''' Loads the record identified by all three codes. Nothing is 0 for Integer, so a code of 0
    ''' counts as missing and throws before any database call.
    ''' </summary>
    Friend Sub _consultar()

        If (Me.CdAbastecimento = Nothing OrElse Me.CdAcumuloFidelidadeAdministradora = Nothing) OrElse (Me.CdPessoaUsuaria = Nothing) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")

        Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim registros As DbDataReader = Nothing

        Try

            registros = dal._consultar(Me.BDados, Me.CdAbastecimento, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria)

            ' Only the first row is read. If there is no row, the fields keep their current
            ' values, though the change flag is still cleared below. A DBNull column becomes 0
            ' through Nothing.
            If registros.Read() Then

                If Not registros("Cd_Abastecimento") Is DBNull.Value Then
                    Me.CdAbastecimento = CType(registros("Cd_Abastecimento"), Integer)
                Else
                    Me.CdAbastecimento = Nothing
                End If

                If Not registros("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then
                    Me.CdAcumuloFidelidadeAdministradora = CType(registros("Cd_AcumuloFidelidadeAdministradora"), Integer)
                Else
                    Me.CdAcumuloFidelidadeAdministradora = Nothing
                End If

                If Not registros("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(registros("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not registros("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(registros("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Cleared after the assignments above, which go through the setters and would
            ' otherwise leave the flag raised.
            _icFoiAtualizado = False


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure. registros stays Nothing only if the DAL
            ' call itself threw.
            If Not registros Is Nothing Then
                registros.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates. Any other mode asks the DAL whether
    ''' the three-code key exists and then updates or inserts. In that fallback NoEdicaoObjeto is
    ''' not Alteracao, so _validar skips the checksum check.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else

                Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()

                If dal._existe(Me.BDados, Me.CdAbastecimento, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the insert, so a validation error leaves the database untouched.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()

            _validar()

            dal._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Order matters: the checksum validation runs before the change check. The DAL update is
    ''' issued only when _registroFoiAlterado reports a difference; otherwise the function exits
    ''' without writing.
    ''' </summary>
    Friend Function _alterar() As Object

        Try

            _validar()

            Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()

            If Not _registroFoiAlterado() Then
                Exit Function
            End If

            dal._alterar(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the three codes, with no validation and no checksum check.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()

            dal._excluir(Me.BDados, Me.CdAbastecimento, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy that carries only the three codes, reloads it from the database, and reports a
    ''' change when the reloaded copy differs from this object. The copy's _consultar throws if any
    ''' code is 0.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objetoTemp As AcumuloFidelidadeAdministradoraAbastecimentoBO = _clonarObjeto()
        objetoTemp._consultar()

        Return (Not _objetoEIgual(objetoTemp))

    End Function

    ''' <summary>
    ''' Copies only the three codes. NoCheckSum, the edit mode and the sync flag stay at their
    ''' defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As AcumuloFidelidadeAdministradoraAbastecimentoBO

        Dim item As New AcumuloFidelidadeAdministradoraAbastecimentoBO(Me.BDados)

        With item
            .CdAbastecimento = Me.CdAbastecimento
            .CdAcumuloFidelidadeAdministradora = Me.CdAcumuloFidelidadeAdministradora
            .CdPessoaUsuaria = Me.CdPessoaUsuaria

        End With

        Return item

    End Function

    ''' <summary>
    ''' Compares only the three codes, in order, and returns at the first mismatch. NoCheckSum is
    ''' not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO) As Boolean


        With AcumuloFidelidadeAdministradoraAbastecimentoBO
            If Not .CdAbastecimento = Me.CdAbastecimento Then
                Return False
            ElseIf Not .CdAcumuloFidelidadeAdministradora = Me.CdAcumuloFidelidadeAdministradora Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False

            End If
        End With

        Return True

    End Function

#End Region 'Fim Métodos Friend

#Region "Métodos Privados"

    Private Function _consultarIdentificadorAcumuloFidelidadeAdministradoraAbastecimento(ByRef dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws a single ErroValidacaoException that
    ''' carries the list.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()

        Dim exceptionValidacaoCollection As New System.Collections.Generic.List(Of ExceptionValidacaoVO)()
        Dim InvalidoBln As Boolean = False
        Dim CheckSumTemp As Integer

        If Me.IcSincronizando Then
            Exit Sub
        End If


        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

            ' Example: a stored checksum of 12 against a NoCheckSum of 10 records a failure, while
            ' equal values pass. A fresh lookup sets NoCheckSum to the stored value.
            CheckSumTemp = dal._obterNoCheckSum(Me.BDados, Me.CdAbastecimento, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria)

            If Not CheckSumTemp = NoCheckSum Then
                exceptionValidacaoCollection.Add(New ExceptionValidacaoVO("CdAcumuloFidelidadeAdministradoraAbastecimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                InvalidoBln = True
            End If
        End If

        If InvalidoBln Then
            ' The message names CdAcumuloFidelidadeAdministradora, and the collected failures
            ' travel with the exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdAcumuloFidelidadeAdministradora.ToString()), Nothing, exceptionValidacaoCollection)
        End If

    End Sub

    ''' <summary>
    ''' Looks up by user code and CdAbastecimento only, passing Nothing (0) to the DAL for
    ''' CdAcumuloFidelidadeAdministradora. The first row returned overwrites all three codes and the
    ''' checksum.
    ''' </summary>
    Friend Sub _consultarAcumuloFidelidadeAdministradoraAbastecimento()

        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código CdPessoaUsuaria para pesquisa")
        If Me.CdAbastecimento = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código CdAbastecimento para pesquisa")


        Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim registros As DbDataReader = Nothing

        Try

            ' The 0 in the middle argument is how this lookup leaves the third code open when it
            ' calls the same DAL query as _consultar.
            registros = dal._consultar(Me.BDados, Me.CdAbastecimento, Nothing, Me.CdPessoaUsuaria)

            If registros.Read() Then

                If Not registros("Cd_Abastecimento") Is DBNull.Value Then
                    Me.CdAbastecimento = CType(registros("Cd_Abastecimento"), Integer)
                Else
                    Me.CdAbastecimento = Nothing
                End If

                If Not registros("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then
                    Me.CdAcumuloFidelidadeAdministradora = CType(registros("Cd_AcumuloFidelidadeAdministradora"), Integer)
                Else
                    Me.CdAcumuloFidelidadeAdministradora = Nothing
                End If

                If Not registros("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(registros("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not registros("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(registros("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            _icFoiAtualizado = False


        Catch ex As Exception
            Throw ex
        Finally
            If Not registros Is Nothing Then
                registros.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works like the previous lookup, but uses the user code and CdAcumuloFidelidadeAdministradora
    ''' and passes 0 for CdAbastecimento, which the first returned row then fills in.
    ''' </summary>
    Friend Sub _consultarAcumuloFidelidadeAdministradoraAbastecimentoPeloCodigo()

        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código CdPessoaUsuaria para pesquisa")
        If Me.CdAcumuloFidelidadeAdministradora = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código CdAcumuloFidelidadeAdministradora para pesquisa")

        Dim dal As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim registros As DbDataReader = Nothing

        Try

            registros = dal._consultar(Me.BDados, Nothing, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria)

            If registros.Read() Then

                If Not registros("Cd_Abastecimento") Is DBNull.Value Then
                    Me.CdAbastecimento = CType(registros("Cd_Abastecimento"), Integer)
                Else
                    Me.CdAbastecimento = Nothing
                End If

                If Not registros("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then
                    Me.CdAcumuloFidelidadeAdministradora = CType(registros("Cd_AcumuloFidelidadeAdministradora"), Integer)
                Else
                    Me.CdAcumuloFidelidadeAdministradora = Nothing
                End If

                If Not registros("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(registros("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not registros("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(registros("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' As in the other lookups, cleared after the setters have run.
            _icFoiAtualizado = False


        Catch ex As Exception
            Throw ex
        Finally
            If Not registros Is Nothing Then
                registros.Close()
            End If
        End Try

    End Sub

#End Region 'Fim Métodos Privados

End Class
