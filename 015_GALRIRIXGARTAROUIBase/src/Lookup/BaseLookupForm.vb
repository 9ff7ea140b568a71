Namespace Lookup
''' <summary>
''' Base FORM for LOOKUP classes
''' </summary>
Public Class BaseLookupForm : Inherits System.Windows.Forms.Form
	''' <summary>
	''' Returns Nothing unless a derived lookup form overrides it, so callers must handle a Nothing
	''' state.
	''' </summary>
	Public Overridable ReadOnly Property BaseState() As ILookupState
		Get
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Does nothing by default; derived forms override it to move the selection to the first row.
	''' </summary>
	Public Overridable Sub SelectFirst()
	End Sub
End Class
End Namespace
