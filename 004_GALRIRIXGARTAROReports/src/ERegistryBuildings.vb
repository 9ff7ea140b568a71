' Builds the registry of claims for transfer of residential premises from a
' RegistryBuildingsContext. Evaluation fills the header attributes from the context and resolves
' the procedure type from the procedure row. It then appends one EBuilding child per building
' record, numbered from 1.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.Extensions
Imports GALRIRIX.ReportLib

Public Class ERegistryBuildings : Inherits Element

    <ElementAttribute("registry_date", "")> Protected registrydate As Attribute
    <ElementAttribute("close_date", "")> Protected closedate As Attribute
    <ElementAttribute("manager_name", "")> Protected managername As Attribute
    <ElementAttribute("old_holder_name", "________________________")> Protected oldholdername As Attribute
    <ElementAttribute("old_holder_name_short", "")> Protected oldholdernameshort As Attribute
    <ElementAttribute("is_old_holder", "")> Protected isoldholder As Attribute

    <ElementAttribute("procedure_type", "")> Protected procedure_type As Attribute
    <ElementAttribute("is_extract", "")> Protected isextract As Attribute
    <ElementAttribute("creditorname", "")> Protected creditorname As Attribute

    Public Sub New()
        MyBase.New("registry_buildings", ElementKind.Parent, "Реестр требований о передаче жилых помещений")
        MyBase.Value = "registry_buildings"
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' The context must be a RegistryBuildingsContext; CType cannot convert any other object.
        Dim ctx As RegistryBuildingsContext = CType(context, RegistryBuildingsContext)
        ' Date.MinValue stands for no date and leaves registrydate unevaluated.
        If ctx.RegistryDate <> Date.MinValue Then registrydate.Eval(ctx.RegistryDate.ToString("d MMMM yyyy г."))

        Dim currentProcType As Guid = ctx.ProcedureId
        ' When the procedure row has a parent, the parent's id replaces the procedure's own id, so
        ' both the type check below and procedure_type use the parent.
        Dim prTypeRow As ProcedureDS.ProcedureRow = Data.BO.ProcedureBO.GetById(ctx.ProcedureId, Nothing).Procedure(0)
        If Not prTypeRow.Isparent_idNull Then
            currentProcType = prTypeRow.parent_id
        End If

        ' Nothing for a Date equals Date.MinValue, so an unset close date is skipped; a set one is
        ' still left out when the type is Реструктуризация or Конкурсное_производство.
        If Not Date.Equals(ctx.CloseDate, Nothing) _
            AndAlso currentProcType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Реструктуризация) _
            AndAlso currentProcType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Конкурсное_производство) Then
            closedate.Eval(ctx.CloseDate.ToString("d MMMM yyyy г."))
        End If

        managername.Value = ctx.ManagerName
        oldholdername.Eval(ctx.OldHolderName)
        oldholdernameshort.Value = ctx.OldHolderName
        isoldholder.Eval(ctx.IsOldHolder)
        isextract.Eval(ctx.IsExtract)
        creditorname.Eval(ctx.CreditorName)

        procedure_type.Eval(currentProcType.ToString())

        ' Numbers follow the order of BuildingsRegistryData: three records become EBuilding
        ' children 1, 2 and 3.
        Dim num As Integer = 1
        For Each buildingrd As GALRIRIX.GARTARO.Data.BuildingRegistryData In ctx.Registry.BuildingsRegistryData
            Me.AppendChild(New EBuilding(buildingrd, num))
            num += 1
        Next

    End Sub

End Class
