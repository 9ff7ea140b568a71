Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The groups of the estate: the system groups (no procedure) and the procedure's own. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ItemGroupBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ItemGroupDS
            Try
                Dim ds As New ItemGroupDS()
                DataAccess.Fill(ds.ItemGroup, "SELECT * FROM ItemGroup " & where & " ORDER BY report_order_by, name", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении групп конкурсной массы", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal groupId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemGroupDS
            Return Load("WHERE group_id = @p0", trans, groupId)
        End Function

        ''' <summary>The groups a procedure's items can stand in: the system groups and the procedure's own.</summary>
        Public Shared Function GetList(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ItemGroupDS
            Return Load("WHERE manproc_id IS NULL OR manproc_id = @p0", trans, manprocId)
        End Function

        ''' <summary>The groups of GetList but those whose ids are listed.</summary>
        Public Shared Function GetListExcludeId(ByVal manprocId As Guid, ByVal excluded As IEnumerable(Of Guid)) As ItemGroupDS
            Dim ds = GetList(manprocId)
            For Each row In ds.ItemGroup.Where(Function(g) excluded.Contains(g.group_id)).ToList()
                ds.ItemGroup.Rows.Remove(row)
            Next
            Return ds
        End Function

        ''' <summary>The groups of GetList ordered as a tree: each parent followed by its children.</summary>
        Public Shared Function GetGroupTree(ByVal manprocId As Guid) As ItemGroupDS
            Dim source = GetList(manprocId)
            Dim ds As New ItemGroupDS()
            Dim addChildren As Action(Of Guid?) = Nothing
            addChildren = Sub(parentId)
                              For Each row In source.ItemGroup.Where(Function(g) If(g.Isparent_group_idNull(), Nothing, CType(g.parent_group_id, Guid?)).Equals(parentId))
                                  ds.ItemGroup.ImportRow(row)
                                  addChildren(row.group_id)
                              Next
                          End Sub
            addChildren(Nothing)
            Return ds
        End Function

        ''' <summary>The top groups (no parent) of the procedure's list.</summary>
        Public Shared Function GetAllParentGroup(ByVal manprocId As Guid) As ItemGroupDS
            Return Load("WHERE (manproc_id IS NULL OR manproc_id = @p0) AND parent_group_id IS NULL", Nothing, manprocId)
        End Function

        ''' <summary>The manager's own groups of the citizen's personal property.</summary>
        Public Shared Function GetCustomGroupForPhysicList() As ItemGroupDS
            Return Load("WHERE COALESCE(iscustom, false) AND COALESCE(is_personal_property_group, false)", Nothing)
        End Function

        ''' <summary>The kinds of assets (AssetsTag) the group holds: its kind when it names one, else every kind.</summary>
        Public Shared Function GetContainsTag(ByVal group As ItemGroupDS.ItemGroupRow) As DBCommon.AssetsTag()
            Dim all = CType([Enum].GetValues(GetType(DBCommon.AssetsTag)), DBCommon.AssetsTag())
            If group IsNot Nothing AndAlso Not group.IskindNull() AndAlso [Enum].IsDefined(GetType(DBCommon.AssetsTag), group.kind) Then
                Return {CType(group.kind, DBCommon.AssetsTag)}
            End If
            Return all
        End Function

        ''' <summary>A new custom group with its own id, not yet added to the table.</summary>
        Public Shared Function NewItemGroupRow(ByVal ds As ItemGroupDS) As ItemGroupDS.ItemGroupRow
            Dim row = ds.ItemGroup.NewItemGroupRow()
            row.group_id = Guid.NewGuid()
            row.iscustom = True
            row.showall = False
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As ItemGroupDS, Optional ByVal trans As IDbTransaction = Nothing)
            Update(ds, trans)
        End Sub

        Public Shared Sub Update(ByVal ds As ItemGroupDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.ItemGroup, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении группы конкурсной массы", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal groupId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM ItemGroup WHERE group_id = @p0", trans, groupId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении группы конкурсной массы", ex)
            End Try
        End Sub

    End Class

End Namespace
