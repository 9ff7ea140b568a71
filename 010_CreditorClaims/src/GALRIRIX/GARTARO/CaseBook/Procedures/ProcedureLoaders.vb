' Loads a manager's bankruptcy procedures as Procedure objects from four sources.
' DatabaseProceduresLoader reads them from the local tables. DatamartProcedureLoader requests JSON
' from the data service through its client and deserializes it. EfirProcedureLoader and
' BankrotechProcedureLoader throw a connection-failure WebException on every call. All four
' loaders take the manager's row and return a List(Of Procedure), so a caller can try one source
' after another and treat a WebException as an unreachable server.
Imports System.Net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.CaseBook.Procedures

''' <summary>The manager's procedures kept in the local database.</summary>
Public Class DatabaseProceduresLoader
    Public Function GetProcedures(manager As ManagerDS.ManagerRow) As List(Of Procedure)
        Dim result As New List(Of Procedure)
        ' The name is built once for all rows, with each missing name part passed as "" rather
        ' than DBNull.
        Dim managerName = StringUtils.ShortName(If(manager.IsfirstnameNull, "", manager.firstname), If(manager.IsmiddlenameNull, "", manager.middlename), If(manager.IslastnameNull, "", manager.lastname))
        Dim manProcs = ManagerProcedureBO.GetByManagerId(manager.manager_id, True)
        For Each manProc In manProcs.ManagerProcedure
            Dim deptors = DeptorBO.GetById(manProc.deptor_id)
            ' A procedure whose debtor row no longer exists is skipped rather than failing the
            ' whole list.
            If deptors.Deptor.Count = 0 Then Continue For
            Dim deptor = deptors.Deptor(0)
            ' DebtorName prefers name, then fullname, then "". IsActive is True unless closed is
            ' set and True. A missing procedure_start gives a Nothing date rather than
            ' DateTime.MinValue. InGartaro is True for every row this loader builds.
            result.Add(New Procedure With {
                .CaseNumber = If(manProc.Isverdict_idNull, "", manProc.verdict_id),
                .DebtorName = If(deptor.IsnameNull, If(deptor.IsfullnameNull, "", deptor.fullname), deptor.name),
                .Inn = If(deptor.IsinnNull, "", deptor.inn),
                .Ogrn = If(deptor.IsogrnNull, "", deptor.ogrn),
                .Snils = If(deptor.IssnilsNull, "", deptor.snils),
                .ManagerName = managerName,
                .ManagerInn = If(manager.IsinnNull, "", manager.inn),
                .InGartaro = True,
                .IsActive = manProc.IsclosedNull OrElse Not manProc.closed,
                .RegistrationDate = If(manProc.Isprocedure_startNull, CType(Nothing, DateTime?), manProc.procedure_start),
                .ProcedureTypeId = manProc.procedure_id})
        Next
        Return result
    End Function
End Class

''' <summary>The manager's procedures from the data service (its client: gartaro.datamart.Client).</summary>
Public Class DatamartProcedureLoader
    ''' <summary>
    ''' The license, key and enterprise flag are fixed at construction and sent with every request.
    ''' </summary>
    Private ReadOnly m_licenseId As String
    Private ReadOnly m_keyPc As String
    Private ReadOnly m_isEnterprise As Boolean

    Public Sub New(licenseId As String, keyPc As String, isEnterprise As Boolean)
        m_licenseId = licenseId
        m_keyPc = keyPc
        m_isEnterprise = isEnterprise
    End Sub

    ''' <summary>
    ''' A new client for Settings.Instance.DatamartAPILink is made on each call. Manager credentials
    ''' are sent only for non-enterprise licenses when a manager is given; otherwise auth stays
    ''' Nothing.
    ''' </summary>
    Private Function Request(method As String, manager As ManagerDS.ManagerRow) As String
        Dim client As New Global.gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
        Dim auth As Global.gartaro.datamart.Client.Manager_for_auth = Nothing
        If Not m_isEnterprise AndAlso manager IsNot Nothing Then
            ' A missing register number or INN is sent as "".
            auth = New Global.gartaro.datamart.Client.Manager_for_auth() With {.name = manager.firstname, .surname = manager.lastname, .patronymic = manager.middlename, .efrsb_number = If(manager.Isefir_regnumNull, "", manager.efir_regnum), .inn = If(manager.IsinnNull, "", manager.inn)}
        End If
        ' The URL is the method, "?" and the prepared arguments, such as "procedures?" followed by
        ' the license arguments.
        Return client.Request(method & "?" & Global.gartaro.datamart.Client.PrepareUrlArgument_auth(m_licenseId, m_keyPc, auth, Nothing))
    End Function

    Public Function GetProcedures(manager As ManagerDS.ManagerRow) As List(Of Procedure)
        ' The response body must be a JSON array of procedures.
        Return JsonConvert.DeserializeObject(Of List(Of Procedure))(Request("procedures", manager))
    End Function

    Public Function GetDetailProcedureInfo(procedure As Procedure, manager As ManagerDS.ManagerRow) As ProcedureDetailInfo
        ' The case number is escaped as one path segment, so "A40-1/2020" becomes
        ' "procedure/A40-1%2F2020".
        Return JsonConvert.DeserializeObject(Of ProcedureDetailInfo)(Request("procedure/" & Uri.EscapeDataString(procedure.CaseNumber), manager))
    End Function
End Class

''' <summary>
''' The manager's procedures from the federal bankruptcy register (EFRSB). Stands in for its service,
''' which can't be had here: every request fails as an unreachable server does.
''' </summary>
Public Class EfirProcedureLoader
    Private ReadOnly m_licenseId As String

    Public Sub New(licenseId As String)
        m_licenseId = licenseId
    End Sub

    ''' <summary>
    ''' Fails as an unreachable BaseEfrsbUrl would, with status ConnectFailure.
    ''' </summary>
    Public Function GetProcedures(manager As ManagerDS.ManagerRow) As List(Of Procedure)
        Throw Unreachable(Settings.Instance.BaseEfrsbUrl)
    End Function

    Public Function GetDetailProcedureInfo(procedure As Procedure, registrationNumber As String) As ProcedureDetailInfo
        Throw Unreachable(Settings.Instance.BaseEfrsbUrl)
    End Function

    ''' <summary>
    ''' Shared with BankrotechProcedureLoader so both sources fail with the same message and status.
    ''' </summary>
    Friend Shared Function Unreachable(url As String) As WebException
        Return New WebException(String.Format("Сервер недоступен: {0}", url), WebExceptionStatus.ConnectFailure)
    End Function
End Class

''' <summary>
''' Procedures from the arbitration courts' case files (BankroTECH). Stands in for that service, which
''' can't be had here: every request fails as an unreachable server does.
''' </summary>
Public Class BankrotechProcedureLoader
    ''' <summary>
    ''' The service name stands where a URL would in the failure message.
    ''' </summary>
    Private Const ServiceName As String = "BankroTECH"

    ''' <summary>
    ''' Each method of this loader throws the same connection failure.
    ''' </summary>
    Public Function GetProcedures(manager As ManagerDS.ManagerRow) As List(Of Procedure)
        Throw EfirProcedureLoader.Unreachable(ServiceName)
    End Function

    Public Function GetProceduresByDebtorInn(inn As String, managers As ManagerDS) As List(Of Procedure)
        Throw EfirProcedureLoader.Unreachable(ServiceName)
    End Function

    Public Function GetProcedureByCaseNumber(caseNumber As String, managers As ManagerDS) As Procedure
        Throw EfirProcedureLoader.Unreachable(ServiceName)
    End Function

    Public Function GetDetailProcedureInfo(procedure As Procedure) As ProcedureDetailInfo
        Throw EfirProcedureLoader.Unreachable(ServiceName)
    End Function
End Class

End Namespace
