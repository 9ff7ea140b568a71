Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The scheduler's task of a creditors' meeting (Appointments.ref_id: the meeting).</summary>
    Public NotInheritable Class AssemblyAppointmentBO

        Private Sub New()
        End Sub

        ''' <summary>Puts the new meeting into the scheduler as a task of the user (any object with an Id, the program's current user).</summary>
        Public Shared Sub CreateAppointmentForAssembly(ByVal assembly As AssemblyDS.AssemblyRow, ByVal user As Object)
            If assembly.Isassembly_dateNull() Then Return
            Dim userId As Guid = If(user Is Nothing, Guid.Empty, CType(user.Id, Guid))
            Dim debtorId = DataAccess.ExecuteScalar("SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0", Nothing, assembly.manproc_id)
            DataAccess.Execute("INSERT INTO Appointments (appointment_id, manproc_id, debtor_id, ref_id, type, short_description, description, appointment_date, " &
                               "appointment_end_date, done, is_unread, updated_date, send_to_google_calendar, author_id, assignee_id, task_status) " &
                               "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p5, @p6, @p7, FALSE, TRUE, @p8, FALSE, @p9, @p9, @p10)", Nothing,
                               Guid.NewGuid(), assembly.manproc_id, If(debtorId Is Nothing OrElse IsDBNull(debtorId), Nothing, debtorId), assembly.assembly_id,
                               CInt(Global.GARTARO.Domain.AppointmentTypeEnum.Appointment), "Собрание кредиторов", assembly.assembly_date, assembly.assembly_date.AddHours(1),
                               DateTime.Now, userId, CInt(Global.GARTARO.Domain.TaskStatusType.Assigned))
        End Sub

    End Class

End Namespace
