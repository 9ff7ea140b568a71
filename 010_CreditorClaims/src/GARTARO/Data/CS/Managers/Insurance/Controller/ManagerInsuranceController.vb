Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.Managers.Insurance.Forms
Imports GARTARO.Data.CS.Managers.Insurance.Models

Namespace GARTARO.Data.CS.Managers.Insurance.Controller
''' <summary>The insurance contracts of one manager, read from and saved to the manager's insurance_json.</summary>
Public Class ManagerInsuranceController
    Private ReadOnly _managerData As ManagerDS

    Public Sub New(managerData As ManagerDS)
        _managerData = managerData
    End Sub

    Private ReadOnly Property Manager As ManagerDS.ManagerRow
        Get
            Return _managerData.Manager(0)
        End Get
    End Property

    Public Function GetInsuranceList() As IList(Of ManagerInsurance)
        CommonInsurance.SetListJson(DBCommon.StringDBValue(Manager, "insurance_json"))
        Return CommonInsurance.List
    End Function

    ''' <summary>Opens the insurance dialog on a new contract and saves the manager when it is confirmed.</summary>
    Public Sub AddNewInsurance()
        CommonInsurance.SetListJson(DBCommon.StringDBValue(Manager, "insurance_json"))
        CommonInsurance.List.Add(New ManagerInsurance())
        Using form As New FormInsuranceMain(CommonInsurance.GetJson(), String.Empty, String.Empty)
            If form.ShowDialog() <> DialogResult.OK Then Return
        End Using
        DBCommon.SetDbValue(Manager, "insurance_json", CommonInsurance.GetJson(), DBCommon.DBTypeEnum.String)
        BO.ManagerBO.Update(_managerData)
    End Sub

    ''' <summary>The last contract of the manager's list; Nothing when it has none.</summary>
    Public Function GetLastInsurance() As ManagerInsurance
        Return GetInsuranceList().LastOrDefault()
    End Function
End Class
End Namespace
