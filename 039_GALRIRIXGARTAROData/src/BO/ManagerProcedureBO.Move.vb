Namespace GALRIRIX.GARTARO.Data.BO

    ' The moves of a procedure to another type: in place (RI to RD) or as a new procedure that takes copies of the old one's data.
    Partial Public NotInheritable Class ManagerProcedureBO

        ' The tables whose rows a new procedure of a move takes as copies, in the order their references need.
        Private Shared ReadOnly RelatedTables As String()() = {
            ({"ManagerProcedureTeam", "team_id"}), ({"Building", "building_id"}), ({"CreditorRegistry", "registry_id"}),
            ({"CreditorClaim", "claim_id"}), ({"CreditorClaimHistory", "hist_id"}), ({"CreditorClaimPawn", "pawn_id"})}

        ''' <summary>
        ''' The property realization (RI) of the debtor becomes the debt restructuring (RD) of the
        ''' row: the stored procedure keeps its id and data and takes the row's values, its actions
        ''' are those of the new type, and its folder moves to the new type's path (a failure is
        ''' told to onFileMoveError with the new and the old path).
        ''' </summary>
        Public Shared Sub MoveRIToRD(ByVal ds As ManagerProcedureDS, ByVal user As Object, ByVal onFileMoveError As Action(Of String, String))
            Dim row = ds.ManagerProcedure(0)
            Dim stored = GetById(row.manager_id, DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмущества), row.deptor_id)
            If stored.ManagerProcedure.Count = 0 Then Throw New BOException("Процедура реализации имущества для перевода не найдена")
            Dim target = stored.ManagerProcedure(0)
            Dim oldPath = FileStorageBO.GetProcedureFolderPath(target.manager_id, target.deptor_id, target.procedure_id)
            Dim manprocId = target.manproc_id
            Dim trans = DBCommon.GetConnection().BeginTransaction()
            Dim actions As ActionDS
            Try
                target.ItemArray = row.ItemArray
                target.manproc_id = manprocId
                Update(stored, trans)
                actions = ActionBO.GetByProcedureId(target.procedure_id, trans)
                DataAccess.Execute("DELETE FROM ActionStatus WHERE manproc_id = @p0", trans, manprocId)
                DataAccess.Execute("DELETE FROM Appointments WHERE manproc_id = @p0 AND type = @p1", trans, manprocId, CInt(Global.GARTARO.Domain.AppointmentTypeEnum.Action))
                ActionStatusBO.InsertActionStatuses(trans, actions, manprocId)
                AppointmentBO.CreateAppointmentsByManProc(target, actions, user, trans)
                trans.Commit()
            Catch ex As Exception
                trans.Rollback()
                Throw New BOException("Ошибка при переводе процедуры", ex)
            End Try
            Dim newPath = FileStorageBO.GetProcedureFolderPath(target.manager_id, target.deptor_id, target.procedure_id)
            If oldPath = newPath OrElse Not Directory.Exists(oldPath) Then Return
            Try
                Directory.Move(oldPath, newPath)
            Catch ex As Exception
                onFileMoveError(newPath, oldPath)
            End Try
        End Sub

        ''' <summary>
        ''' The new procedure of a move takes copies of the old one's team, buildings and claims
        ''' registry (lines, claims, payments, pledges) under new ids, their references kept.
        ''' </summary>
        Public Shared Sub DuplicateRelated(ByVal oldManprocId As Guid, ByVal newManprocId As Guid)
            Dim ids As New Dictionary(Of Guid, Guid)
            Dim trans = DBCommon.GetConnection().BeginTransaction()
            Try
                Dim tables = RelatedTables.Select(Function(t) DataAccess.Fill(New DataTable(t(0)), "SELECT * FROM " & t(0) & " WHERE manproc_id = @p0", trans, oldManprocId)).ToList()
                For i = 0 To tables.Count - 1
                    For Each row As DataRow In tables(i).Rows
                        ids(CType(row(RelatedTables(i)(1)), Guid)) = Guid.NewGuid()
                    Next
                Next
                For Each table In tables
                    Dim columns = table.Columns.Cast(Of DataColumn)().ToList()
                    Dim sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", table.TableName, String.Join(", ", columns.Select(Function(c) """" & c.ColumnName & """")),
                                            String.Join(", ", columns.Select(Function(c, i) "@p" & i)))
                    For Each row As DataRow In table.Rows
                        Dim values = columns.Select(Function(c) If(c.ColumnName = "manproc_id", newManprocId,
                                                                   If(TypeOf row(c) Is Guid AndAlso ids.ContainsKey(CType(row(c), Guid)), ids(CType(row(c), Guid)), row(c)))).ToArray()
                        DataAccess.Execute(sql, trans, values)
                    Next
                Next
                trans.Commit()
            Catch ex As Exception
                trans.Rollback()
                Throw New BOException("Ошибка при переносе данных процедуры", ex)
            End Try
        End Sub

        ''' <summary>Gives every procedure the actions of its type that it lacks; the state of those it has stays.</summary>
        Public Shared Sub RecreateActionForAllProcedures()
            Dim actions As New Dictionary(Of Guid, ActionDS)
            For Each procedure In GetAll(True).ManagerProcedure
                If Not actions.ContainsKey(procedure.procedure_id) Then actions(procedure.procedure_id) = ActionBO.GetByProcedureId(procedure.procedure_id, Nothing)
                ActionStatusBO.InsertActionStatuses(Nothing, actions(procedure.procedure_id), procedure.manproc_id)
            Next
        End Sub

    End Class

End Namespace
