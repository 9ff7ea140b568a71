Namespace CreditorClaims
''' <summary>
''' These strings are the values matched in DoCommand and bound to buttons and menus. The "Deptors"
''' spelling in the values is what gets matched, so changing a value breaks every binding to the old
''' string.
''' </summary>
Public NotInheritable Class DebtorsPropertyCommands

#Region " ОПРЕДЕЛЕНИЕ КОМАНД "

    ''' <summary>
    ''' Команда создания записи делового имущества
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NewDebtorsProperty As String = "NewDeptorsProperty"

    ''' <summary>
    ''' Команда просмотра свойств записи делового имущества
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ShowDebtorsPropertyProps As String = "ShowDeptorsPropertyProps"
    ''' <summary>
    ''' Команда удаления записи делового имущества
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DeleteDebtorsProperty As String = "DeleteDeptorsProperty"
    ''' <summary>
    ''' Команда фильтрации грида делового имущества
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FilterDebtorsProperty As String = "FilterDeptorsProperty"

#End Region
End Class
End Namespace
