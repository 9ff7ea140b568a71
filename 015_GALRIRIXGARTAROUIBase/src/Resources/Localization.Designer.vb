Option Strict On
Option Explicit On


Imports GALRIRIX.GARTARO.UIBase
Namespace Global.Resources
'''<summary>
'''  Класс ресурса со строгой типизацией для поиска локализованных строк и т.д.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module Localization

	Private resourceMan As Global.System.Resources.ResourceManager

	Private resourceCulture As Global.System.Globalization.CultureInfo

	'''<summary>
	'''  Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
	'''</summary>
	<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
	Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
		Get
			If Object.ReferenceEquals(resourceMan, Nothing) Then
				Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GALRIRIX.GARTARO.UIBase.Resources", GetType(Localization).Assembly)
				resourceMan = temp
			End If
			Return resourceMan
		End Get
	End Property

	'''<summary>
	'''  Перезаписывает свойство CurrentUICulture текущего потока для всех
	'''  обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
	'''</summary>
	<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
	Friend Property Culture() As Global.System.Globalization.CultureInfo
		Get
			Return resourceCulture
		End Get
		Set(ByVal value As Global.System.Globalization.CultureInfo)
			resourceCulture = value
		End Set
	End Property
End Module
End Namespace
