' Migration for version 1.8.0.0. It adds a quantity column to "MassaGroups grid" and an is_return
' Bool column to "MailOut grid", and it rewrites titles, widths and sort settings of existing
' columns in three grids. Nothing is deleted. The base class asks for these lists by grid name,
' and any other grid gets empty tables and is left unchanged.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting1800
    Inherits BaseUpdateUserSettings

    ''' <summary>
    ''' The logger and version set here are what the base Update logs through and GetVersion
    ''' returns; Update fails on its first log call without m_Log.
    ''' </summary>
    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting1800))
        m_version = New Version(1, 8, 0, 0)
    End Sub

    ''' <summary>
    ''' visibale, the grid's IsDefault flag, reaches only the quantity column; the is_return entry
    ''' passes a fixed True in that position.
    ''' </summary>
    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "MassaGroups grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(3, _
                "quantity", "Единиц", 70, True, visibale))
            Case "MailOut grid"
                CollumnInfoList.Add( _
                                   New GALRIRIX.Common.UI.Grids.ColumnInfo(7, _
                                   "is_return", "Возврат", 70, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Bool))
        End Select
        ' Both grids add a single column, so no duplicate key can reach MakeHashtable here.
        ColumnList = MakeHashtable(CollumnInfoList)
        Return ColumnList
    End Function

    ''' <summary>
    ''' In Update, each listed field already saved in a layout gets its title, minwidth and sort
    ''' direction overwritten; a listed field missing from a layout is not added to it.
    ''' </summary>
    Public Overloads Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "MassaAllByGroup grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo("quantity", "Единиц", 100, True, True))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo("price_balance", "Первонач. стоим.", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo("price_permanent", "Остат. стоимость", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo("price_estimation", "Оценочн. стоим.", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
            Case "MassaGroups grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(4, "balans_sum", "Первонач. стоим.", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(5, "ostat_sum", "Остат. стоимость", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(6, "otsen_sum", "Оценочн. стоим.", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(7, "prodazh_sum", "Цена продажи", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
            Case "DebtorsDebt grid"
                ' DebtNumber is the only entry here given an explicit sort direction, so Update
                ' stores the integer value of Ascending for it.
                CollumnInfoList.Add(New GALRIRIX.Common.UI.Grids.ColumnInfo("DebtNumber", "Номер", 20, True, True, Xceed.Grid.SortDirection.Ascending, 0))
                CollumnInfoList.Add( _
           New GALRIRIX.Common.UI.Grids.ColumnInfo("Summ", "Сумма задолженности", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Numeric))
        End Select
        ColumnList = MakeHashtable(CollumnInfoList)
        Return ColumnList
    End Function

    ''' <summary>
    ''' Returns an empty list, so Update removes no entries for any grid in this version.
    ''' </summary>
    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        Dim DeleteColumnNames As System.Collections.Specialized.StringCollection
        DeleteColumnNames = New System.Collections.Specialized.StringCollection()
        Return DeleteColumnNames
    End Function
End Class
