''' <summary>
''' Holds two Int32 codes that are set at construction and stay writable through their properties;
''' the only constructor takes both codes, so callers must always supply the pair.
''' </summary>
Public Class AbastecimentoVO

#Region " Declaração da Variáveis "

	Private _cdPessoaUsuaria As Int32
	Private _cdAbastecimento As Int32

#End Region

#Region " Propriedade "

	Public Property CdPessoaUsuaria() As Int32
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Int32)
			_cdPessoaUsuaria = value
		End Set
	End Property

	Public Property CdAbastecimento() As Int32
		Get
			Return _cdAbastecimento
		End Get
		Set(value As Int32)
			_cdAbastecimento = value
		End Set
	End Property

#End Region

#Region " Construtores "


	''' <summary>
	''' The parameters share the property names and hide them inside this constructor, so the two
	''' assignments write the fields directly.
	''' </summary>
	Public Sub New(ByVal CdPessoaUsuaria As Int32, ByVal CdAbasecimento As Int32)
		_cdPessoaUsuaria = CdPessoaUsuaria
		_cdAbastecimento = CdAbasecimento
	End Sub

#End Region

End Class
