' Loads, saves, compares and deletes a neighbourhood record through the DAL returned by
' FabricaDeDados, using the connection held in BDados. _salvar chooses between _incluir and
' _alterar from NoEdicaoObjeto or, failing that, from whether CdBairro already exists. _alterar
' runs _validar first, then asks _registroFoiAlterado, which reloads a clone from the database and
' compares it with this instance, so dal._alterar runs only when a compared field differs.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class BairroBO
    ''' <summary>
    ''' Fills this instance from the row whose key is CdBairro. Only the first row is read, and when
    ''' no row comes back every property keeps its current value.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdBairro = 0 Then
            Throw New Exception("Erro na consulta da Bairro, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarBairroDAL()
        Dim DtReader As DbDataReader = Nothing

        Try

            DtReader = dal._consultar(BDados, Me.CdBairro, "", 0, "")

            If DtReader.Read() Then

                ' A column holding DBNull becomes its type's default: 0, False or String.Empty.
                If Not DtReader("Cd_Bairro") Is DBNull.Value Then
                    Me.CdBairro = CInt(DtReader("Cd_Bairro"))
                Else
                    Me.CdBairro = 0
                End If

                If Not DtReader("Cd_Cidade") Is DBNull.Value Then
                    Me.CdCidade = CInt(DtReader("Cd_Cidade"))
                Else
                    Me.CdCidade = 0
                End If

                If Not DtReader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(DtReader("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If Not DtReader("Nm_Bairro") Is DBNull.Value Then
                    Me.NmBairro = CStr(DtReader("Nm_Bairro"))
                Else
                    Me.NmBairro = String.Empty
                End If

                If Not DtReader("Nm_Cidade") Is DBNull.Value Then
                    Me.NmCidade = CStr(DtReader("Nm_Cidade"))
                Else
                    Me.NmCidade = String.Empty
                End If

                If Not DtReader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(DtReader("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loading went through setters that raise _icFoiAtualizado on change, so the flag is
            ' cleared here to mark the instance as matching the database; this happens even when
            ' no row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            Throw ex
        Finally

            If DtReader IsNot Nothing Then
                DtReader.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Salva as informações no banco de dados
    ''' </summary>
    Friend Sub _salvar()
        Try

            ' Incluindo and Alterando force the path; any other edit mode decides by asking the
            ' DAL whether a record with CdBairro exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else

                Dim dal = FabricaDeDados.FabricarBairroDAL()
                If dal._existe(BDados, Me.CdBairro) Then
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
	''' Inclui as informações no banco de dados
	''' </summary>
	Friend Function _incluir() As Int32
		Try

			Dim dal = FabricaDeDados.FabricarBairroDAL()

			' A zero key is replaced by an identifier from the DAL before _validar runs, so the
			' required-key check there fails only if the DAL itself yields 0.
			If Me.CdBairro = 0 Then
				Me.CdBairro = Me._consultarIdentificadorBairro(dal)
			End If

			Me._validar()

			dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try

		Return Me.CdBairro
	End Function

    ''' <summary>
    ''' Atualiza as informações no banco de dados
    ''' </summary>
    Friend Function _alterar() As Object
        Try

            Me._validar()

            Dim dal = FabricaDeDados.FabricarBairroDAL()

            ' Validation comes first, so under Alterando a checksum mismatch raises even when
            ' nothing changed. When nothing changed, the function exits without an update and
            ' returns Nothing rather than CdBairro.
            If Not Me._registroFoiAlterado() Then Exit Function

            dal._alterar(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdBairro
    End Function

    ''' <summary>
    ''' Exclui as informações no banco de dados
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal = FabricaDeDados.FabricarBairroDAL()
            dal._excluir(BDados, Me.CdBairro)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key and the compared fields, and _consultar overwrites them with
        ' the stored values. If no row exists, the clone keeps this instance's values, compares
        ' equal, and the result is False.
        Dim BairroBO As BairroBO = Me._clonarObjeto
        BairroBO._consultar()

        Return Not Me._objetoEIgual(BairroBO)
    End Function

    Friend Function _clonarObjeto() As BairroBO
        Dim BairroBO As New BairroBO(BDados)
        With BairroBO
            .CdBairro = Me.CdBairro
            .CdCidade = Me.CdCidade
            .IcSincronizado = Me.IcSincronizado
            .NmBairro = Me.NmBairro
        End With

        Return BairroBO
    End Function

    ''' <summary>
    ''' Only CdBairro, CdCidade, IcSincronizado and NmBairro are compared; NmCidade and NoCheckSum
    ''' are ignored. VB string comparison treats Nothing and String.Empty as equal, so a NmBairro of
    ''' Nothing against an empty stored name counts as unchanged.
    ''' </summary>
    Friend Function _objetoEIgual(BairroBO As BairroBO) As Boolean
        With BairroBO
            If .CdBairro <> Me.CdBairro Then Return False
            If .CdCidade <> Me.CdCidade Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmBairro <> Me.NmBairro Then Return False

        End With

        Return True
    End Function


	Private Function _consultarIdentificadorBairro(ByRef dal As IBairroDAL) As Int32
		Return dal._consultarIdentificador(BDados)
	End Function
End Class
