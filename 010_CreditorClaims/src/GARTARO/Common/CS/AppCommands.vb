' Holds the string keys of operations and menu commands whose rights are checked, grouped in
' nested classes by the object or menu they concern. Each value is the key the check is made with,
' so changing a value changes which right guards the operation. Because these are Const, the
' strings are copied into every compiled caller, so any assembly that uses them must be rebuilt
' when one changes.
Namespace GARTARO.Common.CS

''' <summary>
''' The operations whose rights the enterprise edition checks (PermissionChecker.IsOperationAvailable),
''' by the object they act on. CommonEmployer's are every employee's; the others are the leader's.
''' </summary>
Public NotInheritable Class AppCommands

    ''' <summary>
    ''' Keys here are the nested class name, a dot and the member name: Create under CommonEmployer
    ''' gives "CommonEmployer.Create".
    ''' </summary>
    Public NotInheritable Class CommonEmployer
        Public Const Create As String = "CommonEmployer.Create"
        Public Const Update As String = "CommonEmployer.Update"
        Public Const Delete As String = "CommonEmployer.Delete"
    End Class

    Public NotInheritable Class CommonLeader
        Public Const Update As String = "CommonLeader.Update"
    End Class

    Public NotInheritable Class Debtor
        Public Const Update As String = "Debtor.Update"
    End Class

    Public NotInheritable Class Manager
        Public Const Create As String = "Manager.Create"
        Public Const ShowAll As String = "Manager.ShowAll"
    End Class

    Public NotInheritable Class ManagerProcedure
        Public Const Create As String = "ManagerProcedure.Create"
        Public Const Update As String = "ManagerProcedure.Update"
        Public Const Delete As String = "ManagerProcedure.Delete"
    End Class

    Public NotInheritable Class ProjectGroup
        Public Const ShowAll As String = "ProjectGroup.ShowAll"
    End Class

    Public NotInheritable Class Service
        Public Const ActionTemplate As String = "Service.ActionTemplate"
        Public Const FormTemplate As String = "Service.FormTemplate"
    End Class

    Public NotInheritable Class User
        Public Const ShowAll As String = "User.ShowAll"
    End Class

    Public NotInheritable Class UserRole
        Public Const ShowAll As String = "UserRole.ShowAll"
    End Class

End Class

''' <summary>The menu commands whose rights the enterprise edition checks, by menu.</summary>
Public NotInheritable Class AppMenuCommands

    ''' <summary>
    ''' Export keys do not follow the dotted "Menu." scheme of Import. They are plain command names
    ''' such as "ServiceExportContact", so they cannot be derived from the class path.
    ''' </summary>
    Public NotInheritable Class Export
        Public Const Contacts As String = "ServiceExportContact"
        Public Const Procedure As String = "ServiceExportProcedure"
    End Class

    Public NotInheritable Class Import
        Public Const Procedure As String = "Menu.Import.Procedure"

        ''' <summary>
        ''' Import keys repeat the full nesting path after "Menu.": StandartForms.Creditors is
        ''' "Menu.Import.StandartForms.Creditors".
        ''' </summary>
        Public NotInheritable Class StandartForms
            Public Const Creditors As String = "Menu.Import.StandartForms.Creditors"
            Public Const MassaObject As String = "Menu.Import.StandartForms.MassaObject"
        End Class

        ''' <summary>
        ''' Each constant names the Excel import of one kind of data. Its key is
        ''' Menu.Import.UniversalFromExcel followed by the member name.
        ''' </summary>
        Public NotInheritable Class UniversalFromExcel
            Public Const Contacts As String = "Menu.Import.UniversalFromExcel.Contacts"
            Public Const IncomeOutcome As String = "Menu.Import.UniversalFromExcel.IncomeOutcome"
            Public Const MassaCash As String = "Menu.Import.UniversalFromExcel.MassaCash"
            Public Const MassaDeptorsDebt As String = "Menu.Import.UniversalFromExcel.MassaDeptorsDebt"
            Public Const MassaNDS As String = "Menu.Import.UniversalFromExcel.MassaNDS"
            Public Const MassaObject As String = "Menu.Import.UniversalFromExcel.MassaObject"
        End Class
    End Class

End Class

End Namespace
