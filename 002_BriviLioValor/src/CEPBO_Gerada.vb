Option Explicit On
'-----------------------------------------------------------------------------------------------
' EXTREMAMENTE IMPORTANTE:
' AO EDITAR ESTE CÓDIGO ATENTE AOS COMENTÁRIOS DA PRÓPRIA CLASSE PARA IDENTIFICAR QUANDO
' DEVERÁ SER ALTERADA OU NÃO NA EDIÇÃO DO PROGRAMA. ESTE CÓDIGO NUNCA DEVE SER EXCLUIDO DO PROGRAMA
'-----------------------------------------------------------------------------------------------
Imports System.Data.Common

Partial Public Class CEPBO

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_UF na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdUF As Integer
    Public Property CdUF() As Integer
        '-- Recupera o valor da propriedade privada _cdUF
        Get
            Return _cdUF
        End Get
        '-- Atribui o valor a propriedade privada _cdUF
        Set(ByVal valor As Integer)
            ' The flag is raised only when the value actually differs, so assigning the same value
            ' again does not mark the record as edited.
            If _cdUF <> valor Then
                _cdUF = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_Bairro na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdBairro As Integer
    Public Property CdBairro() As Integer
        '-- Recupera o valor da propriedade privada _cdBairro
        Get
            Return _cdBairro
        End Get
        '-- Atribui o valor a propriedade privada _cdBairro
        Set(ByVal valor As Integer)
            If _cdBairro <> valor Then
                _cdBairro = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_Cidade na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdCidade As Integer
    Public Property CdCidade() As Integer
        '-- Recupera o valor da propriedade privada _cdCidade
        Get
            Return _cdCidade
        End Get
        '-- Atribui o valor a propriedade privada _cdCidade
        Set(ByVal valor As Integer)
            If _cdCidade <> valor Then
                _cdCidade = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_Ep na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdEp As String
    Public Property CdEp() As String
        '-- Recupera o valor da propriedade privada _cdEp como uma string
        Get
            Return _cdEp
        End Get
        '-- Atribui o valor a propriedade privada _cdEp
        Set(ByVal valor As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not raise the flag.
            If _cdEp <> valor Then
                _cdEp = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_TipoLogradouro na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdTipoLogradouro As Integer
    Public Property CdTipoLogradouro() As Integer
        '-- Recupera o valor da propriedade privada _cdTipoLogradouro
        Get
            Return _cdTipoLogradouro
        End Get
        '-- Atribui o valor a propriedade privada _cdTipoLogradouro
        Set(ByVal valor As Integer)
            If _cdTipoLogradouro <> valor Then
                _cdTipoLogradouro = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Ic_Sincronizado na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        '-- Recupera o valor da propriedade privada _icSincronizado
        Get
            Return _icSincronizado
        End Get
        '-- Atribui o valor a propriedade privada _icSincronizado
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Nm_Logradouro na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _nmLogradouro As String
    Public Property NmLogradouro() As String
        '-- Recupera o valor da propriedade privada _nmLogradouro como uma string
        Get
            Return _nmLogradouro
        End Get
        '-- Atribui o valor a propriedade privada _nmLogradouro
        Set(ByVal valor As String)
            If _nmLogradouro <> valor Then
                _nmLogradouro = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna No_BDFezAtualizacao na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noBDFezAtualizacao As Integer
    Public Property NoBDFezAtualizacao() As Integer
        '-- Recupera o valor da propriedade privada _noBDFezAtualizacao
        Get
            Return _noBDFezAtualizacao
        End Get
        '-- Atribui o valor a propriedade privada _noBDFezAtualizacao
        Set(ByVal valor As Integer)
            If _noBDFezAtualizacao <> valor Then
                _noBDFezAtualizacao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Nm_Cidade na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _nmCidade As String
    Public Property NmCidade() As String
        '-- Recupera o valor da propriedade privada _nmCidade como uma string
        Get
            Return _nmCidade
        End Get
        '-- Atribui o valor a propriedade privada _nmCidade
        Set(ByVal valor As String)
            If _nmCidade <> valor Then
                _nmCidade = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Nm_Bairro na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _nmBairro As String
    Public Property NmBairro() As String
        '-- Recupera o valor da propriedade privada _nmBairro como uma string
        Get
            Return _nmBairro
        End Get
        '-- Atribui o valor a propriedade privada _nmBairro
        Set(ByVal valor As String)
            If _nmBairro <> valor Then
                _nmBairro = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Nm_TipoLogradouro na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _nmTipoLogradouro As String
    Public Property NmTipoLogradouro() As String
        '-- Recupera o valor da propriedade privada _nmTipoLogradouro como uma string
        Get
            Return _nmTipoLogradouro
        End Get
        '-- Atribui o valor a propriedade privada _nmTipoLogradouro
        Set(ByVal valor As String)
            If _nmTipoLogradouro <> valor Then
                _nmTipoLogradouro = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna No_CheckSum na instância _MinhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        '-- Recupera o valor da propriedade privada _noCheckSum
        Get
            Return _noCheckSum
        End Get
        '-- Atribui o valor a propriedade privada _noCheckSum
        Set(ByVal valor As Integer)
            ' Unlike the data setters, this one never raises _icFoiAtualizado. It holds the value
            ' read from the database for _validar, not edited data.
            _noCheckSum = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna tipo edição na instância _minhaCEPBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        '-- Recupera o valor da propriedade privada _noEdicaoObjeto
        Get
            Return _noEdicaoObjeto
        End Get
        '-- Atribui o valor a propriedade privada _noEdicaoObjeto
        Set(ByVal valor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            ' Chooses the path taken by _salvar. The checksum check in _validar runs only when
            ' this is Alterar.
            _noEdicaoObjeto = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Se esta variavel estiver True, o objeto esta sendo atualizado pela sincronização,
    'então não deverá verificar a questão da validação, pois esta
    'verificação é realizada no momento da sincronização
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        '-- Recupera o valor da propriedade privada _icSincronizando
        Get
            Return _icSincronizando
        End Get
        '-- Atribui o valor a propriedade privada _icSincronizando
        Set(ByVal valor As Boolean)
            ' While True, _validar returns before any check, so a save cannot fail on a stale
            ' checksum.
            _icSincronizando = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Esta variável contém a conexão com o banco de dados atual
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _conexao As DbConnection
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para consultar a tabela CEP no banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _consultar()

        '-- Valida as colunas chaves informadas 
        If _cdEp = String.Empty Then
            ' A CEP code of Nothing also compares equal to String.Empty here, so an unloaded
            ' object throws before reaching the data layer.
            Throw (New Exception("Erro na consulta da CEP, não foi informado o código para pesquisa"))
        End If

        Dim objCEPDAL As ICEPDAL = FabricaDeDados.FabricarCEPDAL()
        Dim dr As DbDataReader = Nothing

        Try

            ' The fields are filled through the public setters, so each differing value raises
            ' _icFoiAtualizado until it is cleared after the read.
            dr = objCEPDAL._consultar(Me.BDados, 0, 0, Me._cdEp, 0, "")

            ' Only the first row is read. If none is found, every field keeps its current value,
            ' and the edit flag is still cleared below.
            If dr.Read() Then

                ' Null columns map to fixed defaults: 0 for codes, an empty string for text, False
                ' for flags, and -1 for No_BDFezAtualizacao, the same value Limpar uses.
                If Not dr.Item("Cd_Bairro") Is System.DBNull.Value Then
                    Me.CdBairro = CInt(dr.Item("Cd_Bairro"))
                Else
                    Me.CdBairro = 0
                End If

                If Not dr.Item("Cd_Cidade") Is System.DBNull.Value Then
                    Me.CdCidade = CInt(dr.Item("Cd_Cidade"))
                Else
                    Me.CdCidade = 0
                End If

                If Not dr.Item("Cd_Ep") Is System.DBNull.Value Then
                    Me.CdEp = CStr(dr.Item("Cd_Ep"))
                Else
                    Me.CdEp = String.Empty
                End If

                If Not dr.Item("Cd_TipoLogradouro") Is System.DBNull.Value Then
                    Me.CdTipoLogradouro = CInt(dr.Item("Cd_TipoLogradouro"))
                Else
                    Me.CdTipoLogradouro = 0
                End If

                If Not dr.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If Not dr.Item("Nm_Logradouro") Is System.DBNull.Value Then
                    Me.NmLogradouro = CStr(dr.Item("Nm_Logradouro"))
                Else
                    Me.NmLogradouro = String.Empty
                End If

                If Not dr.Item("No_BDFezAtualizacao") Is System.DBNull.Value Then
                    Me.NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao"))
                Else
                    Me.NoBDFezAtualizacao = -1
                End If

                If Not dr.Item("Nm_Cidade") Is System.DBNull.Value Then
                    Me.NmCidade = CStr(dr.Item("Nm_Cidade"))
                Else
                    Me.NmCidade = String.Empty
                End If

                If Not dr.Item("Nm_Bairro") Is System.DBNull.Value Then
                    Me.NmBairro = CStr(dr.Item("Nm_Bairro"))
                Else
                    Me.NmBairro = String.Empty
                End If

                If Not dr.Item("Nm_TipoLogradouro") Is System.DBNull.Value Then
                    Me.NmTipoLogradouro = CStr(dr.Item("Nm_TipoLogradouro"))
                Else
                    Me.NmTipoLogradouro = String.Empty
                End If

                If Not dr.Item("Cd_UF") Is System.DBNull.Value Then
                    Me.CdUF = CInt(dr.Item("Cd_UF"))
                Else
                    Me.CdUF = 0
                End If

                ' Keeps the checksum of the row as it was read, so _validar can detect a later
                ' change by someone else. A null checksum is stored as 0.
                If Not dr.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after loading so the values just read do not count as user edits.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closes the reader whether the read succeeded or threw. dr is still Nothing if the
            ' data layer failed before returning it.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try


    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para salvar os dados da instância CEPBO no banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _salvar()

        Try
            ' Incluir always inserts and Alterar always updates. Any other mode looks up the CEP
            ' code and picks one. In that case _validar skips the checksum check, because the mode
            ' is not Alterar.
            If Me._noEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me._noEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarCEPDAL()._existe(Me.BDados, Me.CdEp) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para incluir a tabela CEP no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _incluir() As Integer

        Try

            Dim objDAL As ICEPDAL = FabricaDeDados.FabricarCEPDAL()

            ' Runs before the insert. It raises an error only in Alterar mode with a differing
            ' checksum, so a normal insert passes.
            _validar()

            objDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para alterar a tabela CEP no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _alterar()

        Try

            ' Checked first, so a stale checksum throws before the row is reloaded for comparison.
            _validar()

            Dim objDAL As ICEPDAL = FabricaDeDados.FabricarCEPDAL()

            ' The update is sent only when the stored row differs from this object in the fields
            ' _objetoEIgual compares. Otherwise nothing is written.
            If _registroFoiAlterado() Then
                objDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para excluir a tabela CEP no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _excluir()

        Try

            Dim objCEPDAL As ICEPDAL = FabricaDeDados.FabricarCEPDAL()
            ' Deletes by CEP code alone. Neither the checksum nor IcSincronizando is checked.
            objCEPDAL._excluir(Me.BDados, Me.CdEp)


        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para verificar se o registro foi alterado em relação ao banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the CEP code used for the reload. If no row is found, the clone keeps
        ' the copied values, compares equal, and this returns False.
        Dim objCEPBO As CEPBO = _clonarObjeto()
        objCEPBO._consultar()
        Return Not (_objetoEIgual(objCEPBO))

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para Clonar os dados da instância CEPBO para outra instância 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _clonarObjeto() As CEPBO

        Dim objCEPBO As CEPBO

        ' Built on the same BDados, so the reload runs on the same connection as this object.
        objCEPBO = New CEPBO(Me.BDados)
        With objCEPBO

            ' Only these fields are copied. The checksum, edit mode, CdUF and the city, district
            ' and street-type names stay at their defaults until _consultar overwrites them.
            .CdBairro = Me.CdBairro
            .CdCidade = Me.CdCidade
            .CdEp = Me.CdEp
            .CdTipoLogradouro = Me.CdTipoLogradouro
            .IcSincronizado = Me.IcSincronizado
            .NmLogradouro = Me.NmLogradouro
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
        End With

        Return objCEPBO

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para comparar os dados da instância CEPBO com outra instância 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _objetoEIgual(ByVal CEPBO As CEPBO) As Boolean

        With CEPBO
            ' Only these six fields decide equality. A difference only in CdUF,
            ' NoBDFezAtualizacao, NoCheckSum or the city, district or street-type names counts as
            ' equal.
            If (.CdBairro <> Me.CdBairro) Then
                Return False
            ElseIf (.CdCidade <> Me.CdCidade) Then
                Return False
            ElseIf (.CdEp <> Me.CdEp) Then
                Return False
            ElseIf (.CdTipoLogradouro <> Me.CdTipoLogradouro) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            ElseIf (.NmLogradouro <> Me.NmLogradouro) Then
                Return False

            Else
                Return True
            End If
        End With

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para consultar o próximo : identitificador
    'Auto NUMERACAO, está função não deve conter verificação de CHECKSUM
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function _consultarIdentificadorCEP(ByRef dal As ICEPDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para validar se o registro não está desatualizado em relação ao banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub _validar()
        Dim _iCEPDAL = FabricaDeDados.FabricarCEPDAL()
        ' Failures are collected into one list, so a single exception can report all of them.
        Dim _lExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
        ' Synchronization is validated elsewhere, so nothing below runs and no error can be
        ' raised.
        If IcSincronizando Then
            Return
        End If
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Compares the stored checksum with the one read by _consultar. Example: the object
            ' was read with 1234 and another save changed the stored value to 5678. The update is
            ' then refused with one ExceptionValidacaoVO for "CdCEP".
            Dim _noCheckSumBanco As Integer = _iCEPDAL._obterNoCheckSum(Me.BDados, Me.CdEp)
            If (_noCheckSumBanco <> Me._noCheckSum) Then
                _lExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCEP", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If
        If _icErro Then
            ' Thrown once after every check has run. The message names the CEP code.
            Throw (New ErroValidacaoException(String.Format("Erro na validação da {0}", Me._cdEp.ToString), Nothing, _lExceptionValidacaoVO))
        End If
    End Sub

End Class
