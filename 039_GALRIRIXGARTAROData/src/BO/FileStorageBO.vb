Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' Where the files of the program lie: under Settings' file root each manager has a folder
    ''' (Manager.filestorage, else "Документы" and the manager's name), in it a folder per
    ''' procedure ("debtor (procedure)"), and in that the folders of the sections.
    ''' </summary>
    Public NotInheritable Class FileStorageBO

        Private Sub New()
        End Sub

        ''' <summary>The text with the characters a folder name may not hold replaced or dropped.</summary>
        Private Shared Function CleanName(ByVal name As String) As String
            Dim builder As New StringBuilder(If(name, ""))
            builder.Replace("«", "").Replace("»", "").Replace("\", "-").Replace("/", "-").Replace("<", " ").Replace(">", " ") _
                   .Replace("?", "_").Replace("""", "").Replace("|", " ").Replace(":", " ").Replace("*", "-")
            Return builder.ToString().Trim().TrimEnd("."c)
        End Function

        Private Shared Function Ensure(ByVal path As String) As String
            Directory.CreateDirectory(path)
            Return path
        End Function

        ''' <summary>The name of the manager's own folder: "Документы" with the surname and initials.</summary>
        Public Shared Function GenerateManagerRootFolderName(ByVal manager As ManagerDS.ManagerRow, ByVal trans As IDbTransaction) As String
            Dim name = "Документы " & manager.lastname & " " &
                If(manager.IsfirstnameNull() OrElse manager.firstname = "", "", manager.firstname.Substring(0, 1)) &
                If(manager.IsmiddlenameNull() OrElse manager.middlename = "", "", manager.middlename.Substring(0, 1))
            Return CleanName(name)
        End Function

        Public Shared Function GetManagerFolderPath(ByVal manager As ManagerDS.ManagerRow, ByVal trans As IDbTransaction) As String
            Dim folder = If(Not manager.IsfilestorageNull() AndAlso manager.filestorage <> "", manager.filestorage, GenerateManagerRootFolderName(manager, trans))
            Return Path.Combine(Settings.Instance.AConnectedFMRoot, folder)
        End Function

        Public Shared Function GetManagerFolderPath(ByVal manager As ManagerDS, ByVal trans As IDbTransaction) As String
            Return GetManagerFolderPath(manager.Manager(0), trans)
        End Function

        Public Shared Function GetManagerFolderPath(ByVal managerId As Guid, ByVal trans As IDbTransaction) As String
            Return GetManagerFolderPath(ManagerBO.GetById(managerId, trans), trans)
        End Function

        ''' <summary>The name of a procedure's folder: the debtor and the short name of the procedure type.</summary>
        Public Shared Function CombineProcedureFolderName(ByVal deptorName As String, ByVal procedureId As Guid, ByVal trans As IDbTransaction) As String
            Dim procedure = ProcedureBO.GetById(procedureId, trans).Procedure.FirstOrDefault()
            Dim shortName = If(procedure Is Nothing OrElse procedure.IsshortnameNull(), "", procedure.shortname)
            Return CleanName(If(shortName = "", deptorName, deptorName & " (" & shortName & ")"))
        End Function

        Public Shared Function GetProcedureFolderPath(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim deptor = DeptorBO.GetById(deptorId, trans).Deptor.FirstOrDefault()
            Dim name = If(deptor Is Nothing OrElse deptor.IsnameNull(), deptorId.ToString(), deptor.name)
            Return Path.Combine(GetManagerFolderPath(managerId, trans), CombineProcedureFolderName(name, procedureId, trans))
        End Function

        ''' <summary>The folder of the debtor's procedure of that type, under the manager who runs it.</summary>
        Public Shared Function GetProcedureFolderPath(ByVal deptorId As Guid, ByVal procedureId As Guid) As String
            Dim own = ManagerProcedureBO.GetByDeptorId(deptorId).ManagerProcedure.FirstOrDefault(Function(r) r.procedure_id = procedureId)
            Return GetProcedureFolderPath(If(own Is Nothing, Guid.Empty, own.manager_id), deptorId, procedureId)
        End Function

        Public Shared Function GetProcedureFolderPath(ByVal manProcId As Guid) As String
            Dim row = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Return GetProcedureFolderPath(row.manager_id, row.deptor_id, row.procedure_id)
        End Function

        Public Shared Function GetFolderByManProcId(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim row = ManagerProcedureBO.GetByManProcId(manProcId, trans).ManagerProcedure(0)
            Return GetProcedureFolderPath(row.manager_id, row.deptor_id, row.procedure_id, trans)
        End Function

        Public Shared Function CreateCorespondenceFolder(ByVal manProcId As Guid, ByVal trans As IDbTransaction) As String
            Return Ensure(Path.Combine(GetFolderByManProcId(manProcId, trans), "Корреспонденция"))
        End Function

        Public Shared Function CreateMoneyOperationFolder(ByVal manProcId As Guid, ByVal trans As IDbTransaction) As String
            Return Ensure(Path.Combine(GetFolderByManProcId(manProcId, trans), "Денежные операции"))
        End Function

        Public Shared Function GetOutcomesPath(ByVal manProcId As Guid) As String
            Return Ensure(Path.Combine(GetFolderByManProcId(manProcId), "Исходящие"))
        End Function

        Public Shared Function GetWorkerOrdersPath(ByVal manProcId As Guid) As String
            Return Ensure(Path.Combine(GetFolderByManProcId(manProcId), "Приказы"))
        End Function

        Public Shared Function GetDataTransferLogsPath() As String
            Return Ensure(Path.Combine(Settings.Instance.AConnectedFMRoot, "Журналы обмена данными"))
        End Function

        ''' <summary>Makes the manager's folder and its archive folder.</summary>
        Public Shared Sub InitArchFolder(ByVal managerId As Guid)
            Ensure(Path.Combine(GetManagerFolderPath(managerId, Nothing), "Архив"))
        End Sub

        ''' <summary>Moves the procedure's folder to its new name (a folder that isn't there is left alone).</summary>
        Public Shared Sub RenameProcedureFolder(ByVal oldPath As String, ByVal newPath As String)
            If oldPath <> newPath AndAlso Directory.Exists(oldPath) AndAlso Not Directory.Exists(newPath) Then Directory.Move(oldPath, newPath)
        End Sub

    End Class

End Namespace
