''' <summary>
''' A user control with a text box and an open link. Clicking the link opens a lookup dialog built
''' from the settings passed to Init, stores the chosen row and raises Selected. The lookup type
''' decides which dialog opens. SetCurrentFilter and SetBtnDelVisible only take effect once Init has
''' supplied settings. The text box content is set separately through SetValue and is not tied to
''' the selected row.
''' </summary>
Public Class UCObjectPicker

	Public Event ContentChanged As EventHandler
	''' <summary>
	''' Выбранный объект
	''' </summary>
	Public _select_item As DataRow

	''' <summary>
	''' Выбранный объект
	''' </summary>
	Public ReadOnly Property SelectItem() As DataRow
		Get
			Return _select_item
		End Get
	End Property
	''' <summary>
	''' Проверка на наличие выбранного объекта
	''' </summary>
	Public ReadOnly Property IsSelected() As Boolean
		Get
			Return Not _select_item Is Nothing
		End Get
	End Property
	''' <summary>
	''' LookupSettings
	''' </summary>
	Private _lookup_settings As Lookup.LookupSettings

	''' <summary>
	''' Sets FilterDefault on the shared settings object, so the next dialog opened with it starts
	''' on this filter; before Init, this does nothing.
	''' </summary>
	Public Sub SetCurrentFilter(ByVal filter As Lookup.LookupFilter)
		If _lookup_settings IsNot Nothing Then
			_lookup_settings.FilterDefault = filter
		End If
	End Sub
	''' <summary>
	''' Прячем
	''' </summary>
	Public Sub SetBtnDelVisible(ByVal isVisible As Boolean)
		If _lookup_settings IsNot Nothing Then
			_lookup_settings.IsBtnDelVisible = isVisible
		End If
	End Sub
	''' <summary>
	''' Устанавливает настройки
	''' </summary>
    Public Sub Init(ByVal settings As Lookup.LookupSettings, ByVal read_only As Boolean)
        _lookup_settings = settings
        txtText.ReadOnly = read_only
    End Sub
	''' <summary>
	''' Обработка нажатия на выбрать
	''' </summary>
	Private Sub lnkOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkOpen.Click
		If _lookup_settings IsNot Nothing Then
			' The previous selection is dropped before the dialog opens, so cancelling leaves
			' IsSelected False.
			_select_item = Nothing
			Dim form_lookup As UIBase.Lookup.StandartLookup.FormLookup
			Dim light_lookup As UIBase.Lookup.LightLookup.FormLightLookup
			' Lookup types not listed in these cases open no dialog.
			Select Case _lookup_settings.TypeOfLookup
				Case UIBase.Lookup.TypeLookup.Lookup, UIBase.Lookup.TypeLookup.NewCounterparty
					form_lookup = New UIBase.Lookup.StandartLookup.FormLookup(_lookup_settings)
					' The selection is taken only if the dialog returned OK and its grid has a
					' current row. An analytics row, when present, takes priority over the grid
					' row.
					If form_lookup.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso form_lookup.MyState.IsSelected Then
						If IsNothing(form_lookup.MyState.SelectItemAnalytics) Then
							SetSelectedItem(form_lookup.MyState.SelectItem)
						Else
							SetSelectedItem(form_lookup.MyState.SelectItemAnalytics)
						End If
					End If
					form_lookup.Dispose()
				Case UIBase.Lookup.TypeLookup.LightLookup
					light_lookup = New UIBase.Lookup.LightLookup.FormLightLookup(_lookup_settings)
					If light_lookup.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso light_lookup.MyState.IsSelected Then
						SetSelectedItem(light_lookup.MyState.SelectItem)
					End If
					light_lookup.Dispose()
			End Select
		End If
	End Sub
	''' <summary>
	''' Выбранно
	''' </summary>
	Public Event Selected As DelegateSelection
	''' <summary>
	''' Устанавливаем выбранный объект
	''' </summary>
	Private Sub SetSelectedItem(ByVal row As DataRow)
		_select_item = row
		RaiseEvent Selected(Me, row)
	End Sub
	''' <summary>
	''' Изменение текста
	''' </summary>
	Private Sub txtText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText.TextChanged
		OnTextChanged(e)
		' ContentChanged fires on every text change, including changes made through SetValue and
		' SetEmpty.
		RaiseEvent ContentChanged(Me, System.EventArgs.Empty)
	End Sub
	''' <summary>
	''' Очищаем поле 
	''' </summary>
	Public Sub SetEmpty()
		SetValue(String.Empty, Nothing)
	End Sub
	''' <summary>
	''' Устанавливаем новое значение поля
	''' </summary>
	Public Sub SetValue(ByVal text As String)
		SetValue(text, Nothing)
	End Sub
	''' <summary>
	''' Устанавливаем новое значение поля
	''' </summary>
	Public Sub SetValue(ByVal text As String, ByVal tag As Object)
		txtText.Text = text
		' The tag is stored on the control's own Tag, not on the text box.
		Me.Tag = tag
	End Sub
	''' <summary>
	''' Устанавливаем новый размер контрола
	''' </summary>
	Public Sub SetWidthText(ByVal width As Integer)
		' The control's width becomes the link's width plus the requested text width.
		Me.Width = Me.lnkOpen.Width + width
	End Sub

	Public Delegate Sub DelegateSelection(ByVal sender As UCObjectPicker, ByVal row As DataRow)

End Class
