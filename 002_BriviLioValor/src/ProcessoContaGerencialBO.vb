''' <summary>
''' Classe que representara a tabela do banco de dados
''' 
''' </summary>
Public Class ProcessoContaGerencialBO

    ''' <summary>
    ''' Each setter below raises the unsaved-changes flag only when the value really changes.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never raise it, so setting only those never
    ''' marks the record as changed.
    ''' </summary>
    Private _cdProcessoContaGerencial As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdProcessoContaGerencial As Integer
        Get
            Return _cdProcessoContaGerencial
        End Get
        Set(value As Integer)
            If Not _cdProcessoContaGerencial = value Then
                _cdProcessoContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dsProcessoContaGerencial As String
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property DsProcessoContaGerencial As String
        Get
            Return _dsProcessoContaGerencial
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so going from Nothing
            ' to an empty description does not raise the flag.
            If Not _dsProcessoContaGerencial = value Then
                _dsProcessoContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _noCheckSum As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' No flag here: the checksum is reloaded on every read and is not a user edit.
            _noCheckSum = value
        End Set
    End Property
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa o valor das propriedades
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' The fields are written directly, so clearing neither raises nor lowers the
        ' unsaved-changes flag. NoEdicaoObjeto keeps its value.
        _cdProcessoContaGerencial = 0
        _dsProcessoContaGerencial = String.Empty
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Metodo que informa se o objeto foi atualizado e ainda não foi salvo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método que recebo o banco de dados como parametro para trabalho
    ''' com multiplos bancos em uma única execução 
    ''' </summary>
    ''' <param name="BDados">banco de dados utilizado para as consultas</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Método responsável por consultar a table ProcessoContaGerencial
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Zero means no key, and a query without a key is refused before any database work.
        If CdProcessoContaGerencial = 0 Then
            Throw New Exception("Erro na consulta da ProcessoContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim DAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
        Dim DRCons As Common.DbDataReader = Nothing

        Try
            With DAL
                DRCons = ._consultar(BDados, CdProcessoContaGerencial)

                ' When no row matches, the fields keep their current values and the method still
                ' returns normally.
                If DRCons.Read Then

                    If Not DRCons.Item("Cd_ProcessoContaGerencial") Is DBNull.Value Then
                        CdProcessoContaGerencial = DRCons.Item("Cd_ProcessoContaGerencial")
                    Else
                        CdProcessoContaGerencial = 0
                    End If

                    If Not DRCons.Item("Ds_ProcessoContaGerencial") Is DBNull.Value Then
                        DsProcessoContaGerencial = DRCons.Item("Ds_ProcessoContaGerencial")
                    Else
                        DsProcessoContaGerencial = String.Empty
                    End If

                    If Not DRCons.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = DRCons.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If

                    If Not DRCons.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = DRCons.Item("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If
                
                End If

            End With
            ' Cleared after loading because the setters above raise the flag while the row is
            ' copied in. It is cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, so the connection is not left
            ' holding an open reader.
            If Not DRCons Is Nothing Then
                DRCons.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metodo responsável por salvar dados na table ProcessoContaGerencial.
    ''' Primeiro verifica se é uma alteração ou uma inclusão
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode wins. Only when it is neither Incluindo nor Alterando does an
            ' existence check by key choose between update and insert.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                With FabricaDeDados.FabricarProcessoContaGerencialDAL
                    If ._existe(BDados, CdProcessoContaGerencial) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Metodo responsável por realizar a inclusão dos dados do objeto na 
    ''' table ProcessoContaGerencial
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL = FabricaDeDados.FabricarProcessoContaGerencialDAL
            ' Nothing here assigns a key, so CdProcessoContaGerencial must already be set before
            ' the insert.
            Me._validar()
            With DAL
                ._incluir(BDados, Me)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            With FabricaDeDados.FabricarProcessoContaGerencialDAL
                ' The update is sent only when the stored row differs from this object, so an
                ' unchanged record costs one read but no write.
                If Me._registroFoiAlterado Then
                    ._alterar(BDados, Me)
                End If
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            With FabricaDeDados.FabricarProcessoContaGerencialDAL
                ._excluir(BDados, CdProcessoContaGerencial)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' Works on a copy so that reloading does not overwrite this object's pending values.
        Dim ProcessoContaGerencial = Me._clonarObjeto()
        ' If the row no longer exists, the copy keeps the values it was given and compares equal,
        ' so no update is sent.
        ProcessoContaGerencial._consultar()
        Return Not Me._objetoEIgual(ProcessoContaGerencial)
    End Function

    Friend Function _clonarObjeto() As ProcessoContaGerencialBO
        ' The copy shares this object's BancoDeDados, so the comparison reads from the same
        ' database the update writes to.
        Dim ProcessoContaGerencial As New ProcessoContaGerencialBO(BDados)

        With ProcessoContaGerencial
            .CdProcessoContaGerencial = CdProcessoContaGerencial
            .DsProcessoContaGerencial = DsProcessoContaGerencial
            .IcSincronizado = IcSincronizado
        End With

        Return ProcessoContaGerencial
    End Function

    ''' <summary>
    ''' Only key, description and sync flag are compared. NoCheckSum and the edit mode never count
    ''' as a difference.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProcessoContaGerencialBO As ProcessoContaGerencialBO) As Boolean
        With ProcessoContaGerencialBO
            If Not .CdProcessoContaGerencial = CdProcessoContaGerencial Then
                Return False
            ElseIf Not .DsProcessoContaGerencial = DsProcessoContaGerencial Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            End If
            Return True
        End With
    End Function

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' faz a consulta do valor identificador que é o proximo valor da primary key 
    ''' quando esta null na base de dados 
    ''' </summary>
    ''' <param name="dal">A classe Dal que permite acesso a rotina de consulta no banco de dados</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificadorProcessoContaGerencial(ByRef dal As IProcessoContaGerencialDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Método responsável por verificar inferegidades no objeto
    ''' antes de persistir na base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim DAL_EventoNFe = FabricaDeDados.FabricarEventoNFeDAL
        Dim ListaErros As New List(Of ExceptionValidacaoVO)
        Dim registroComErro As Boolean = False
        ' Records being written by synchronization skip all validation.
        If Me.IcSincronizando Then
            Return
        End If
        If registroComErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",
                                                           CdProcessoContaGerencial.ToString), Nothing, ListaErros)
        End If
    End Sub

End Class
