' Resolves the folders that hold a case's money operations, one folder per operation Guid inside a
' subfolder named for the accounting type. GetOperationFolder calls GetTypeFolder for the type
' path, ensures that folder exists, then finds the operation folder or optionally creates it. An
' empty string means either an unsupported accounting type or an absent operation folder when
' creation was not requested.
Imports GALRIRIX.GARTARO.Data

Namespace Hashing
Public Class OperationFolders

    Public Shared Function GetTypeFolder(ByVal caseId As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum) As String
        Dim folderPath As String
        ' The case folder path is fetched before the type is checked, so this call runs even for
        ' unsupported types.
        Dim caseFolderPath As String = BO.FileStorageBO.CreateMoneyOperationFolder(caseId, Nothing)
        Select Case accountingType
            Case DBCommon.AccountingTypeEnum.Cost
                folderPath = IO.Path.Combine(caseFolderPath, "Расходы")
            Case DBCommon.AccountingTypeEnum.Revenue
                folderPath = IO.Path.Combine(caseFolderPath, "Доходы")
            Case DBCommon.AccountingTypeEnum.Transfer
                folderPath = IO.Path.Combine(caseFolderPath, "Переносы")
            Case Else
                ' Only Cost, Revenue and Transfer get a folder; GetOperationFolder treats this
                ' empty result as "no folder".
                folderPath = String.Empty
        End Select
        Return folderPath
    End Function

    Public Shared Function GetOperationFolder(ByVal caseId As Guid, ByVal moneyOperationId As Guid _
                                                       , ByVal accountingType As DBCommon.AccountingTypeEnum _
                                                       , ByVal createIfNotExists As Boolean) As String
        Dim moFolderPath As String
        Dim contaierFolderPath As String = GetTypeFolder(caseId, accountingType)
        If String.IsNullOrEmpty(contaierFolderPath) Then Return String.Empty
        Dim contaierFolderInfo As New IO.DirectoryInfo(contaierFolderPath)

        ' The type folder is created regardless of createIfNotExists; the flag governs only the
        ' operation's own folder.
        If Not IO.Directory.Exists(contaierFolderPath) Then
            IO.Directory.CreateDirectory(contaierFolderPath)
        End If

        ' The Guid string is passed as the search pattern, and the Name comparison keeps only an
        ' exact match.
        Dim moFolderInfo = contaierFolderInfo.GetDirectories(moneyOperationId.ToString).FirstOrDefault(
                               Function(folder) folder.Name = moneyOperationId.ToString)
        If moFolderInfo Is Nothing Then
            If createIfNotExists Then
                contaierFolderInfo.CreateSubdirectory(moneyOperationId.ToString)
                moFolderPath = IO.Path.Combine(contaierFolderPath, moneyOperationId.ToString)
            Else
                moFolderPath = String.Empty
            End If
        Else
            moFolderPath = moFolderInfo.FullName
        End If

        Return moFolderPath
    End Function

End Class
End Namespace
