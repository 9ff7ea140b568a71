Imports System.IO
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon

Namespace GARTARO.Data.CS.AttachedFile
''' <summary>
''' Where the files of an item stand: a folder named by the item's id in the folder of its kind,
''' in the procedure's file storage.
''' </summary>
Public NotInheritable Class AttachedFileHelper

    Private Sub New()
    End Sub

    ''' <summary>The procedure's own files (its folder in the file storage).</summary>
    Public Shared Function GetCurrentFilesPath(ByVal manProcId As Guid) As String
        Return FileStorageBO.GetProcedureFolderPath(manProcId)
    End Function

    ''' <summary>The files of a money transaction.</summary>
    Public Shared Function GetCurrentFilesPath(ByVal manProcId As Guid, ByVal itemId As Guid, ByVal accountingType As AccountingTypeEnum) As String
        Return Path.Combine(FileStorageBO.GetProcedureFolderPath(manProcId), "Денежные операции", itemId.ToString())
    End Function

    ''' <summary>The files of an item of the procedure's property.</summary>
    Public Shared Function GetCurrentFilesPath(ByVal manProcId As Guid, ByVal itemId As Guid, ByVal kind As AttachedFilePath) As String
        Return Path.Combine(FileStorageBO.GetProcedureFolderPath(manProcId), "Фотографии", itemId.ToString())
    End Function

    ''' <summary>The files of the procedure's meetings of one kind (creditors', committee, workers', shareholders').</summary>
    Public Shared Function GetCurrentFilesPath(ByVal manProcId As Guid, ByVal assemblyType As AssemblyType) As String
        Dim folder As String = "Собрания кредиторов"
        Select Case assemblyType
            Case AssemblyType.CommitteeCreditor
                folder = "Комитет кредиторов"
            Case AssemblyType.WorkerAssembly
                folder = "Собрания работников"
            Case AssemblyType.DevelopersAssembly
                folder = "Собрания дольщиков"
        End Select
        Return Path.Combine(FileStorageBO.GetProcedureFolderPath(manProcId), folder)
    End Function

End Class
End Namespace
