Namespace gartaro.datamart
''' <summary>Who sees an exposed object: everyone, and/or the selected organisers.</summary>
Public Class ExposureRecipients
    Public Property ToAll As Boolean
    Public Property ToSelectedPro As Boolean
    Public Property SelectedPro As New List(Of ExposureRecipientPro)

    ''' <summary>True when nobody is chosen.</summary>
    <Newtonsoft.Json.JsonIgnore>
    Public ReadOnly Property Empty As Boolean
        Get
            Return Not ToAll AndAlso Not (ToSelectedPro AndAlso SelectedPro IsNot Nothing AndAlso SelectedPro.Count > 0)
        End Get
    End Property
End Class
End Namespace
