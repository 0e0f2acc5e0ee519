' Persistence logic for AlmoxarifadoBO, keyed by the pair CdAlmoxarifado and CdPessoaUsuaria.
' _salvar chooses insert or update from NoEdicaoObjeto, and when the mode is neither it asks the
' data layer whether the key already exists. Inserts get a new CdAlmoxarifado from the data layer
' while it is still zero. Updates first run the checksum check in _validar, then load a clone from
' the database and send the update only when a compared field differs. Each operation gets its own
' IAlmoxarifadoDAL from FabricaDeDados and works on this instance's BDados.
#Region "Imports"

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecao
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.DAL.Interface
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.VO
#End Region 'Imports

Partial Public Class AlmoxarifadoBO

#Region "Métodos Privados"

    ''' <summary>
    ''' Método interno para consultar informações da AlmoxarifadoBO
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero. A zero in either one throws before any reader is
        ' opened.
        If Me.CdAlmoxarifado = 0 OrElse
               Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Almoxarifado, não foi informado o código para pesquisa")
        End If

        Dim dalAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim dtrAlmoxarifado As Data.Common.DbDataReader = Nothing

        Try
            dtrAlmoxarifado = dalAlmoxarifado._consultar(Me.BDados, Me.CdAlmoxarifado, Me.CdPessoaUsuaria, "")

            ' Only the first row is used. If the reader returns no row, the properties keep their
            ' current values.
            If dtrAlmoxarifado.Read() Then

                If Not dtrAlmoxarifado("Cd_Almoxarifado") Is DBNull.Value Then
                    Me.CdAlmoxarifado = CType(dtrAlmoxarifado("Cd_Almoxarifado"), Int32)
                Else
                    ' Assigning Nothing to an Int32 stores 0.
                    Me.CdAlmoxarifado = Nothing
                End If

                If Not dtrAlmoxarifado("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dtrAlmoxarifado("Cd_PessoaUsuaria"), Int32)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not dtrAlmoxarifado("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dtrAlmoxarifado("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If Not dtrAlmoxarifado("Nm_Almoxarifado") Is DBNull.Value Then
                    Me.NmAlmoxarifado = CType(dtrAlmoxarifado("Nm_Almoxarifado"), String)
                Else
                    Me.NmAlmoxarifado = String.Empty
                End If

                If Not dtrAlmoxarifado("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dtrAlmoxarifado("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The property setters above raise the changed flag, so it is cleared after loading to
            ' mark the object as matching the database. This runs even when no row was read.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw. It is still Nothing if the
            ' data layer call itself failed.
            If Not dtrAlmoxarifado Is Nothing Then
                dtrAlmoxarifado.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Método interno para salvar uma instância do objeto AlmoxarifadoBO
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' Any mode other than Incluir or Alterar is decided by whether the key exists. On
                ' this path _validar skips the checksum test, because that test runs only in
                ' Alterar mode.
                Dim dalAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()

                If dalAlmoxarifado._existe(Me.BDados, Me.CdAlmoxarifado, Me.CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Método interno para incluir uma instância do objeto AlmoxarifadoBO
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dalAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()

            ' A zero key means no identifier has been assigned yet, so one is requested before
            ' validation and insert. A non-zero key set by the caller is kept.
            If Me.CdAlmoxarifado = 0 Then
                Me.CdAlmoxarifado = _consultarIdentificadorAlmoxarifado(dalAlmoxarifado)
            End If

            Me._validar()
            dalAlmoxarifado._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the key, including one that was just generated.
        Return Me.CdAlmoxarifado
    End Function

    ''' <summary>
    ''' Método interno para alterar uma instância do objeto AlmoxarifadoBO
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so a stale checksum fails even when no
            ' field differs.
            Me._validar()
            Dim dalAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()

            If Me._registroFoiAlterado Then
                dalAlmoxarifado._alterar(Me.BDados, Me)
            Else
                ' No compared field differs from the stored row, so no update is sent and the
                ' function returns Nothing instead of the key.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdAlmoxarifado
    End Function

    ''' <summary>
    ''' Método interno para excluir uma instância do objeto AlmoxarifadoBO
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dalAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()

            ' The delete uses only the two key parts.
            dalAlmoxarifado._excluir(Me.BDados, Me.CdAlmoxarifado, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Método interno para validar se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' Example: in memory NmAlmoxarifado is "Central" while the stored row has "Norte".
        ' _consultar overwrites the clone with "Norte", the comparison fails, and True is
        ' returned. If no row matches the key, the clone keeps the copied values and the result is
        ' False.
        Dim objAlmoxarifadoBBK As AlmoxarifadoBO = _clonarObjeto()

        objAlmoxarifadoBBK._consultar()

        Return Not _objetoEIgual(objAlmoxarifadoBBK)

    End Function

    ''' <summary>
    ''' Método interno para clonar o objeto AlmoxarifadoBO
    ''' </summary>
    Friend Function _clonarObjeto() As AlmoxarifadoBO
        ' The clone shares this object's BDados and copies the key and the compared fields.
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando keep their defaults.
        Dim novoAlmoxarifadoBO As New AlmoxarifadoBO(Me.BDados)

        With novoAlmoxarifadoBO
            .CdAlmoxarifado = Me.CdAlmoxarifado
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmAlmoxarifado = Me.NmAlmoxarifado
        End With

        Return novoAlmoxarifadoBO
    End Function

    ''' <summary>
    ''' Método interno para comparar o objeto com outro objeto da mesma casse
    ''' </summary>
    ''' <param name="AlmoxarifadoBO">Instância da classe AlmoxarifadoBO</param>
    Friend Function _objetoEIgual(ByVal AlmoxarifadoBO As AlmoxarifadoBO) As Boolean

        With AlmoxarifadoBO
            ' Fields are checked in order and the first difference returns False. NoCheckSum is
            ' not compared.
            If .CdAlmoxarifado <> Me.CdAlmoxarifado Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NmAlmoxarifado <> Me.NmAlmoxarifado Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Método para obter o identificador para inclusão.
    ''' </summary>
    Private Function _consultarIdentificadorAlmoxarifado(ByRef dal As IAlmoxarifadoDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Método interno para validar uma instância do objeto AlmoxarifadoBO
    ''' </summary>
    Private Sub _validar()
        Dim dal As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim PossuiValidacao As Boolean = False

        ' All validation is skipped while synchronizing.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' The checksum read when the object was loaded must equal the one now stored. Example:
            ' the object was loaded with NoCheckSum 7 and the database now holds 8, so the record
            ' changed after it was read and the update is refused.
            Dim NoCheckSumBanco As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdAlmoxarifado, Me.CdPessoaUsuaria)

            If Not NoCheckSumBanco = Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("CdAlmoxarifado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                PossuiValidacao = True
            End If
        End If

        If PossuiValidacao Then
            ' The collected messages travel in the exception's list. The message text names the
            ' CdAlmoxarifado.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdAlmoxarifado.ToString()), Nothing, validacoes)
        End If
    End Sub

#End Region 'Métodos Privados

End Class
