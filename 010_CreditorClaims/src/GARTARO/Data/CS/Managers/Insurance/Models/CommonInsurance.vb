Imports Newtonsoft.Json

Namespace GARTARO.Data.CS.Managers.Insurance.Models
''' <summary>
''' The insurance list being shown or edited: loaded from the manager's insurance_json, changed by
''' the insurance dialog, and written back as JSON ("[]" for none).
''' </summary>
Public NotInheritable Class CommonInsurance
    Private Shared _list As New List(Of ManagerInsurance)

    ''' <summary>Set by the manager form when it has no contract to show, so the dialog opens on a new one.</summary>
    Public Shared Property IsNullOrEmptyInsurance As Boolean

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property List As List(Of ManagerInsurance)
        Get
            Return _list
        End Get
    End Property

    Public Shared Sub SetListJson(json As String)
        _list = If(String.IsNullOrEmpty(json), Nothing, JsonConvert.DeserializeObject(Of List(Of ManagerInsurance))(json))
        If _list Is Nothing Then _list = New List(Of ManagerInsurance)
    End Sub

    Public Shared Function GetJson() As String
        Return JsonConvert.SerializeObject(_list)
    End Function

    ''' <summary>The contract in force today (the last of the list when several are); Nothing when none is.</summary>
    Public Shared Function GetFreshInsurance() As ManagerInsurance
        Return _list.LastOrDefault(Function(i) i.IsValidOn(Date.Today))
    End Function
End Class
End Namespace
