' Persistence logic for AndamentoFechamentoDiarioBO, keyed by CdPessoaUsuaria and NoSequencia,
' which the caller must both set. _salvar chooses insert or update from NoEdicaoObjeto, and when
' the mode is neither it asks the data layer whether the key exists. Updates first run the
' checksum check in _validar, then load a clone from the database and send the update only when
' DsEvento or a key field differs. Each operation gets its own IAndamentoFechamentoDiarioDAL from
' FabricaDeDados and works on this instance's BDados.
#Region "Imports"

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecao
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.DAL.Interface
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.VO
#End Region 'Imports

Partial Public Class AndamentoFechamentoDiarioBO

#Region "Métodos Privados"

    ''' <summary>
    ''' Método interno para consultar informações da AndamentoFechamentoDiarioBO
    ''' </summary>
    Friend Sub _consultar()
        ' A zero in either key part throws before any reader is opened.
        If Me.CdPessoaUsuaria = 0 OrElse
               Me.NoSequencia = 0 Then
            Throw New Exception("Erro na consulta da AndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim dalAndamentoFechamentoDiario As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim dtrAndamentoFechamentoDiario As Data.Common.DbDataReader = Nothing

        Try
            dtrAndamentoFechamentoDiario = dalAndamentoFechamentoDiario._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoSequencia)

            ' Only the first row is used. If the reader returns no row, the properties keep their
            ' current values.
            If dtrAndamentoFechamentoDiario.Read() Then

                If Not dtrAndamentoFechamentoDiario("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dtrAndamentoFechamentoDiario("Cd_PessoaUsuaria"), Int32)
                Else
                    ' Assigning Nothing to an Int32 stores 0.
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not dtrAndamentoFechamentoDiario("Ds_Evento") Is DBNull.Value Then
                    Me.DsEvento = CType(dtrAndamentoFechamentoDiario("Ds_Evento"), String)
                Else
                    Me.DsEvento = String.Empty
                End If

                If Not dtrAndamentoFechamentoDiario("No_Sequencia") Is DBNull.Value Then
                    Me.NoSequencia = CType(dtrAndamentoFechamentoDiario("No_Sequencia"), Int32)
                Else
                    Me.NoSequencia = Nothing
                End If

                If Not dtrAndamentoFechamentoDiario("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dtrAndamentoFechamentoDiario("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raise the changed flag, so it is cleared after loading to mark the
            ' object as matching the database. This runs even when no row was read.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw. It is still Nothing if the
            ' data layer call itself failed.
            If Not dtrAndamentoFechamentoDiario Is Nothing Then
                dtrAndamentoFechamentoDiario.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Método interno para salvar uma instância do objeto AndamentoFechamentoDiarioBO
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
                Dim dalAndamentoFechamentoDiario As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()

                If dalAndamentoFechamentoDiario._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoSequencia) Then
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
    ''' Método interno para incluir uma instância do objeto AndamentoFechamentoDiarioBO
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dalAndamentoFechamentoDiario As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()

            ' No identifier is requested here, so the insert uses the CdPessoaUsuaria and
            ' NoSequencia already set on the object.
            Me._validar()
            dalAndamentoFechamentoDiario._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método interno para alterar uma instância do objeto AndamentoFechamentoDiarioBO
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so a stale checksum fails even when no
            ' field differs.
            Me._validar()
            Dim dalAndamentoFechamentoDiario As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()

            ' When no compared field differs from the stored row, no update is sent.
            If Me._registroFoiAlterado Then
                dalAndamentoFechamentoDiario._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Método interno para excluir uma instância do objeto AndamentoFechamentoDiarioBO
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dalAndamentoFechamentoDiario As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()

            ' The delete uses only the two key parts.
            dalAndamentoFechamentoDiario._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoSequencia)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Método interno para validar se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' Example: in memory DsEvento is "Início" while the stored row has "Fim". _consultar
        ' overwrites the clone with "Fim", the comparison fails, and True is returned. If no row
        ' matches the key, the clone keeps the copied values and the result is False.
        Dim objAndamentoFechamentoDiarioBBK As AndamentoFechamentoDiarioBO = _clonarObjeto()

        objAndamentoFechamentoDiarioBBK._consultar()

        Return Not _objetoEIgual(objAndamentoFechamentoDiarioBBK)

    End Function

    ''' <summary>
    ''' Método interno para clonar o objeto AndamentoFechamentoDiarioBO
    ''' </summary>
    Friend Function _clonarObjeto() As AndamentoFechamentoDiarioBO
        ' The clone shares this object's BDados and copies the key and DsEvento. NoCheckSum,
        ' NoEdicaoObjeto and IcSincronizando keep their defaults.
        Dim novoAndamentoFechamentoDiarioBO As New AndamentoFechamentoDiarioBO(Me.BDados)

        With novoAndamentoFechamentoDiarioBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsEvento = Me.DsEvento
            .NoSequencia = Me.NoSequencia
        End With

        Return novoAndamentoFechamentoDiarioBO
    End Function

    ''' <summary>
    ''' Método interno para comparar o objeto com outro objeto da mesma casse
    ''' </summary>
    ''' <param name="AndamentoFechamentoDiarioBO">Instância da classe AndamentoFechamentoDiarioBO</param>
    Friend Function _objetoEIgual(ByVal AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO) As Boolean

        With AndamentoFechamentoDiarioBO
            ' Fields are checked in order and the first difference returns False. NoCheckSum is
            ' not compared.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DsEvento <> Me.DsEvento Then
                Return False
            ElseIf .NoSequencia <> Me.NoSequencia Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Método para obter o identificador para inclusão.
    ''' </summary>
    Private Function _consultarIdentificadorAndamentoFechamentoDiario(ByRef dal As IAndamentoFechamentoDiarioDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Método interno para validar uma instância do objeto AndamentoFechamentoDiarioBO
    ''' </summary>
    Private Sub _validar()
        Dim dal As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim PossuiValidacao As Boolean = False

        ' All validation is skipped while synchronizing.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' The checksum read when the object was loaded must equal the one now stored. Example:
            ' the object was loaded with NoCheckSum 3 and the database now holds 4, so the record
            ' changed after it was read and the update is refused.
            Dim NoCheckSumBanco As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoSequencia)

            If Not NoCheckSumBanco = Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("CdAndamentoFechamentoDiario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                PossuiValidacao = True
            End If
        End If

        If PossuiValidacao Then
            ' The message text names the CdPessoaUsuaria. The single error entry carries the label
            ' CdAndamentoFechamentoDiario.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, validacoes)
        End If
    End Sub

#End Region 'Métodos Privados

End Class
