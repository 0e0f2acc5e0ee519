' Holds one parameter record, keyed by a user person code, with seventeen account identification
' strings and a synchronized flag. It loads and saves that record through a DAL interface that the
' data factory supplies on each call. Property setters mark the object dirty only when a value
' actually changes, and _consultar clears that mark after loading a row. Saving goes through
' _salvar, which chooses insert or update from NoEdicaoObjeto or, failing that, from whether the
' key already exists. Updates first run _validar, whose checksum comparison rejects edits made
' against stale data, and then write only when a fresh read of the same key differs from the
' in-memory values.
Imports System.Data.Common

Public Class ParametroSpedPisCofinsBO

    Private _conexao As DbConnection

    ''' <summary>
    ''' Record key. Because this is an Integer, comparing it with Nothing tests for zero, and
    ''' _consultar refuses to run when the key is 0.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Each of the seventeen Ds fields from here on holds one account identification string. They
    ''' start as Nothing, and Limpar and _consultar turn them into empty strings. Visual Basic
    ''' string comparison in this class treats Nothing and empty strings as equal.
    ''' </summary>
    Private _dsIdentificacaoContaContabilA170 As String
    Private _dsIdentificacaoContaContabilC381 As String
    Private _dsIdentificacaoContaContabilC385 As String
    Private _dsIdentificacaoContaContabilC481 As String
    Private _dsIdentificacaoContaContabilC485 As String
    Private _dsIdentificacaoContaContabilC501 As String
    Private _dsIdentificacaoContaContabilC505 As String
    Private _dsIdentificacaoContaContabilD100 As String
    Private _dsIdentificacaoContaContabilD501 As String
    Private _dsIdentificacaoContaContabilD505 As String
    Private _dsIdentificacaoContaContabilF550 As String
    Private _dsIdentificacaoContaContabilM400 As String
    Private _dsIdentificacaoContaContabilM410 As String
    Private _dsIdentificacaoContaContabilM800 As String
    Private _dsIdentificacaoContaContabilM810 As String
    Private _dsIdentificacaoContaContabilD101 As String
    Private _dsIdentificacaoContaContabilD105 As String
    ''' <summary>
    ''' Synchronized flag stored with the record. Unlike the three fields that follow, it takes part
    ''' in change tracking and in the field comparison.
    ''' </summary>
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Checksum read from the row by _consultar. _validar compares it with the value currently
    ''' stored, to detect that the record changed after it was loaded.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller. _salvar and _validar branch on it, and no method here resets
    ''' it.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Assigning Nothing to a Boolean gives False, so a new object starts clean. Only
    ''' the tracked setters raise it, and only _consultar lowers it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Friend, so instances can only be created from within this assembly. The context is only
    ''' stored here, and no query runs until _consultar.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' The assignment is skipped when the value is unchanged, so setting the same key again
            ' leaves the dirty flag as it was. Every tracked setter below follows this same
            ' pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilA170 As String
        Get
            Return _dsIdentificacaoContaContabilA170
        End Get
        Set(value As String)
            ' String <> treats Nothing and an empty string as equal. So setting "" on a field that
            ' still holds Nothing neither stores it nor raises the dirty flag.
            If _dsIdentificacaoContaContabilA170 <> value Then
                _dsIdentificacaoContaContabilA170 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC381 As String
        Get
            Return _dsIdentificacaoContaContabilC381
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC381 <> value Then
                _dsIdentificacaoContaContabilC381 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC385 As String
        Get
            Return _dsIdentificacaoContaContabilC385
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC385 <> value Then
                _dsIdentificacaoContaContabilC385 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC481 As String
        Get
            Return _dsIdentificacaoContaContabilC481
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC481 <> value Then
                _dsIdentificacaoContaContabilC481 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC485 As String
        Get
            Return _dsIdentificacaoContaContabilC485
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC485 <> value Then
                _dsIdentificacaoContaContabilC485 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC501 As String
        Get
            Return _dsIdentificacaoContaContabilC501
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC501 <> value Then
                _dsIdentificacaoContaContabilC501 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilC505 As String
        Get
            Return _dsIdentificacaoContaContabilC505
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilC505 <> value Then
                _dsIdentificacaoContaContabilC505 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilD100 As String
        Get
            Return _dsIdentificacaoContaContabilD100
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilD100 <> value Then
                _dsIdentificacaoContaContabilD100 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilD501 As String
        Get
            Return _dsIdentificacaoContaContabilD501
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilD501 <> value Then
                _dsIdentificacaoContaContabilD501 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilD505 As String
        Get
            Return _dsIdentificacaoContaContabilD505
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilD505 <> value Then
                _dsIdentificacaoContaContabilD505 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilF550 As String
        Get
            Return _dsIdentificacaoContaContabilF550
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilF550 <> value Then
                _dsIdentificacaoContaContabilF550 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilM400 As String
        Get
            Return _dsIdentificacaoContaContabilM400
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilM400 <> value Then
                _dsIdentificacaoContaContabilM400 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilM410 As String
        Get
            Return _dsIdentificacaoContaContabilM410
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilM410 <> value Then
                _dsIdentificacaoContaContabilM410 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilM800 As String
        Get
            Return _dsIdentificacaoContaContabilM800
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilM800 <> value Then
                _dsIdentificacaoContaContabilM800 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilM810 As String
        Get
            Return _dsIdentificacaoContaContabilM810
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilM810 <> value Then
                _dsIdentificacaoContaContabilM810 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilD101 As String
        Get
            Return _dsIdentificacaoContaContabilD101
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilD101 <> value Then
                _dsIdentificacaoContaContabilD101 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoContaContabilD105 As String
        Get
            Return _dsIdentificacaoContaContabilD105
        End Get
        Set(value As String)
            If _dsIdentificacaoContaContabilD105 <> value Then
                _dsIdentificacaoContaContabilD105 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            ' The Boolean flag is tracked like the strings, so flipping it marks the object as
            ' updated.
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Plain assignment: changing the checksum never marks the object as updated. It is
            ' also left out of _objetoEIgual.
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            ' Untracked as well, so choosing an edit mode does not count as a data change.
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            ' Untracked; it only switches validation off in _validar and is never persisted by
            ' this class.
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to replace the context after construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so the dirty flag keeps its
    ''' current value. The key and checksum become 0 and the flag becomes False. NoEdicaoObjeto,
    ''' IcSincronizando and BDados are left untouched, so a cleared object still saves in the same
    ''' mode.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _dsIdentificacaoContaContabilA170 = String.Empty
        _dsIdentificacaoContaContabilC381 = String.Empty
        _dsIdentificacaoContaContabilC385 = String.Empty
        _dsIdentificacaoContaContabilC481 = String.Empty
        _dsIdentificacaoContaContabilC485 = String.Empty
        _dsIdentificacaoContaContabilC501 = String.Empty
        _dsIdentificacaoContaContabilC505 = String.Empty
        _dsIdentificacaoContaContabilD100 = String.Empty
        _dsIdentificacaoContaContabilD501 = String.Empty
        _dsIdentificacaoContaContabilD505 = String.Empty
        _dsIdentificacaoContaContabilF550 = String.Empty
        _dsIdentificacaoContaContabilM400 = String.Empty
        _dsIdentificacaoContaContabilM410 = String.Empty
        _dsIdentificacaoContaContabilM800 = String.Empty
        _dsIdentificacaoContaContabilM810 = String.Empty
        _dsIdentificacaoContaContabilD101 = String.Empty
        _dsIdentificacaoContaContabilD105 = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Reports whether any tracked setter changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function
    ''' <summary>
    ''' Replaces the database context. Every later DAL call, and any clone made afterwards, uses the
    ''' new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub
    ''' <summary>
    ''' Loads the stored row for CdPessoaUsuaria into this object, overwriting in-memory values. A
    ''' key of 0 throws before the database is touched.
    ''' </summary>
    Friend Sub _consultar()
        If CdPessoaUsuaria = Nothing Then
            Throw (New Exception("Erro na consulta da ParametroSpedPisCofins, não foi informado o código para pesquisa"))
        End If

        ' A fresh DAL instance is fetched from the factory on each method call rather than kept in
        ' a field.
        Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        Dim drParametroSpedPisCofins As DbDataReader = Nothing

        Try
            drParametroSpedPisCofins = daoParametroSpedPisCofins._consultar(BDados, CdPessoaUsuaria)

            ' Only the first row is read. If no row comes back, every field keeps its previous
            ' value, so a clone queried for a missing key still matches its source in
            ' _registroFoiAlterado.
            If drParametroSpedPisCofins.Read Then
                ' Each column follows the same pattern: DBNull becomes the type's empty value (0,
                ' empty string or False), and anything else is cast to the property type. Values
                ' go through the setters, so the dirty flag rises during loading and is cleared at
                ' the end.
                If drParametroSpedPisCofins.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                    CdPessoaUsuaria = CType(drParametroSpedPisCofins.Item("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilA170") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilA170 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilA170"), String)
                Else
                    DsIdentificacaoContaContabilA170 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC381") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC381 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC381"), String)
                Else
                    DsIdentificacaoContaContabilC381 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC385") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC385 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC385"), String)
                Else
                    DsIdentificacaoContaContabilC385 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC481") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC481 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC481"), String)
                Else
                    DsIdentificacaoContaContabilC481 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC485") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC485 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC485"), String)
                Else
                    DsIdentificacaoContaContabilC485 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC501") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC501 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC501"), String)
                Else
                    DsIdentificacaoContaContabilC501 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC505") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilC505 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilC505"), String)
                Else
                    DsIdentificacaoContaContabilC505 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD501") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilD501 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD501"), String)
                Else
                    DsIdentificacaoContaContabilD501 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD505") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilD505 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD505"), String)
                Else
                    DsIdentificacaoContaContabilD505 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilF550") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilF550 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilF550"), String)
                Else
                    DsIdentificacaoContaContabilF550 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM400") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilM400 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM400"), String)
                Else
                    DsIdentificacaoContaContabilM400 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM410") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilM410 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM410"), String)
                Else
                    DsIdentificacaoContaContabilM410 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM800") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilM800 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM800"), String)
                Else
                    DsIdentificacaoContaContabilM800 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM810") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilM810 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilM810"), String)
                Else
                    DsIdentificacaoContaContabilM810 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD101") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilD101 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD101"), String)
                Else
                    DsIdentificacaoContaContabilD101 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD105") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilD105 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD105"), String)
                Else
                    DsIdentificacaoContaContabilD105 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD100") Is DBNull.Value = False Then
                    DsIdentificacaoContaContabilD100 = CType(drParametroSpedPisCofins.Item("Ds_IdentificacaoContaContabilD100"), String)
                Else
                    DsIdentificacaoContaContabilD100 = String.Empty
                End If

                If drParametroSpedPisCofins.Item("Ic_Sincronizado") Is DBNull.Value = False Then
                    IcSincronizado = CType(drParametroSpedPisCofins.Item("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If

                ' The stored checksum is kept so that _validar can later compare it with the
                ' database. A null checksum loads as 0.
                If drParametroSpedPisCofins.Item("No_CheckSum") Is DBNull.Value = False Then
                    NoCheckSum = CType(drParametroSpedPisCofins.Item("No_CheckSum"), Integer)
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Reset after loading so the setters fired above do not leave the object looking
            ' edited. It also runs when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw (ex)
        Finally
            ' The reader is closed on success and on error. It is still Nothing if the DAL call
            ' itself threw, hence the check.
            If Not drParametroSpedPisCofins Is Nothing Then
                drParametroSpedPisCofins.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write operation: Incluir forces an insert and Alterar forces an update. Any
    ''' other mode asks the DAL whether the key exists, then updates or inserts accordingly. In that
    ''' path _validar runs without the checksum check, because that check applies only in Alterar
    ''' mode.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
                'valida se existe registro para o identificador primário
                'se existir alteramos, senão incluímos
                If daoParametroSpedPisCofins._existe(BDados, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub
    ''' <summary>
    ''' Validates, then hands the whole object to the DAL for insertion. No comparison with stored
    ''' data is made, and an existing key is not checked here.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL

            _validar()
            daoParametroSpedPisCofins._incluir(BDados, Me)

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Validates first, so a stale checksum raises before the comparison read. It then writes only
    ''' if the stored row differs from this object, so nothing is written when the values match,
    ''' whatever the dirty flag says.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL

            If _registroFoiAlterado() Then
                daoParametroSpedPisCofins._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes by key alone, with no validation or checksum check. Unlike _consultar, a key of 0 is
    ''' passed to the DAL unchecked.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
            daoParametroSpedPisCofins._excluir(BDados, CdPessoaUsuaria)

        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether saving would change the stored row by comparing with the database, not by
    ''' using the dirty flag. Example: if this object holds A170 "X" and the stored row holds "Y",
    ''' the clone loads "Y", the comparison fails, and True is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim oParametroSpedPisCofinsAux As ParametroSpedPisCofinsBO

        ' The clone is queried instead of this object so that _consultar overwrites the clone's
        ' fields and leaves the in-memory edits intact. When no row exists, the clone stays a copy
        ' and the result is False.
        oParametroSpedPisCofinsAux = _clonarObjeto()
        oParametroSpedPisCofinsAux._consultar()

        Return Not _objetoEIgual(oParametroSpedPisCofinsAux)

    End Function

    ''' <summary>
    ''' Copies the key, the seventeen strings and IcSincronizado through the setters onto a new
    ''' object that shares BDados. Checksum, edit mode and the syncing flag are not copied, matching
    ''' the fields _objetoEIgual checks.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroSpedPisCofinsBO

        Dim oParametroSpedPisCofins As ParametroSpedPisCofinsBO = New ParametroSpedPisCofinsBO(BDados)

        With oParametroSpedPisCofins
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsIdentificacaoContaContabilA170 = DsIdentificacaoContaContabilA170
            .DsIdentificacaoContaContabilC381 = DsIdentificacaoContaContabilC381
            .DsIdentificacaoContaContabilC385 = DsIdentificacaoContaContabilC385
            .DsIdentificacaoContaContabilC481 = DsIdentificacaoContaContabilC481
            .DsIdentificacaoContaContabilC485 = DsIdentificacaoContaContabilC485
            .DsIdentificacaoContaContabilC501 = DsIdentificacaoContaContabilC501
            .DsIdentificacaoContaContabilC505 = DsIdentificacaoContaContabilC505
            .DsIdentificacaoContaContabilD501 = DsIdentificacaoContaContabilD501
            .DsIdentificacaoContaContabilD505 = DsIdentificacaoContaContabilD505
            .DsIdentificacaoContaContabilF550 = DsIdentificacaoContaContabilF550
            .DsIdentificacaoContaContabilM400 = DsIdentificacaoContaContabilM400
            .DsIdentificacaoContaContabilM410 = DsIdentificacaoContaContabilM410
            .DsIdentificacaoContaContabilM800 = DsIdentificacaoContaContabilM800
            .DsIdentificacaoContaContabilM810 = DsIdentificacaoContaContabilM810
            .DsIdentificacaoContaContabilD101 = DsIdentificacaoContaContabilD101
            .DsIdentificacaoContaContabilD105 = DsIdentificacaoContaContabilD105
            .DsIdentificacaoContaContabilD100 = DsIdentificacaoContaContabilD100
            .IcSincronizado = IcSincronizado
        End With

        Return oParametroSpedPisCofins

    End Function

    ''' <summary>
    ''' Compares field by field and returns at the first difference. The fields checked are exactly
    ''' those tracked by the setters, so NoCheckSum, edit mode and the syncing flag never make two
    ''' objects differ. Nothing and empty strings compare equal here as well.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO) As Boolean

        With ParametroSpedPisCofinsBO

            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .DsIdentificacaoContaContabilA170 <> DsIdentificacaoContaContabilA170 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC381 <> DsIdentificacaoContaContabilC381 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC385 <> DsIdentificacaoContaContabilC385 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC481 <> DsIdentificacaoContaContabilC481 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC485 <> DsIdentificacaoContaContabilC485 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC501 <> DsIdentificacaoContaContabilC501 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilC505 <> DsIdentificacaoContaContabilC505 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilD501 <> DsIdentificacaoContaContabilD501 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilD505 <> DsIdentificacaoContaContabilD505 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilF550 <> DsIdentificacaoContaContabilF550 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilM400 <> DsIdentificacaoContaContabilM400 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilM410 <> DsIdentificacaoContaContabilM410 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilM800 <> DsIdentificacaoContaContabilM800 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilM810 <> DsIdentificacaoContaContabilM810 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilD101 <> DsIdentificacaoContaContabilD101 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilD105 <> DsIdentificacaoContaContabilD105 Then
                Return False
            ElseIf .DsIdentificacaoContaContabilD100 <> DsIdentificacaoContaContabilD100 Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the database context; this object's key is not
    ''' passed.
    ''' </summary>
    Private Function _consultarIdentificadorParametroSpedPisCofins(ByRef dal As IParametroSpedPisCofinsDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    ''' <summary>
    ''' Collects validation errors into a list and throws them together in one
    ''' ErroValidacaoException. The only rule checked is the update checksum.
    ''' </summary>
    Private Sub _validar()

        Dim daoParametroSpedPisCofins As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        Dim lstErros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        Dim noCheckSumAtual As Integer

        ' Synchronization writes bypass all validation, including the checksum comparison.
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: _consultar loaded NoCheckSum 7; if the stored value is now 8, the two
            ' differ and the update is refused until the record is queried again. The current
            ' CdPessoaUsuaria is used, so changing the key after loading compares against a
            ' different row.
            noCheckSumAtual = daoParametroSpedPisCofins._obterNoCheckSum(BDados, CdPessoaUsuaria)
            If noCheckSumAtual <> NoCheckSum Then
                ' The error is filed under the field name given here, and the message asks for a
                ' new query before altering.
                lstErros.Add(New ExceptionValidacaoVO("CdParametroSpedPisCofins", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If icErro Then
            ' The message carries the key, the inner exception is Nothing, and the collected
            ' entries travel in the list.
            Throw (New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, lstErros))
        End If
    End Sub
End Class
