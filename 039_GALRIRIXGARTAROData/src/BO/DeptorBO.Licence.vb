Namespace GALRIRIX.GARTARO.Data.BO

    ' The members of DeptorBO over the registration key's debtor list (see ManagerBO.Licence.vb):
    ' the list's packing and checksum are the key maker's and are not held here, so each refuses.
    Partial Public NotInheritable Class DeptorBO

        Private Const DeptorListUnavailable As String = "Список должников ключа регистрации не может быть прочитан или записан. Обратитесь в сервисный центр."

        ''' <summary>Brings the manager's debtors back to the key's list: needs the list, so it refuses.</summary>
        Public Shared Sub RestoreDeptors(ByVal managerId As Guid, ByVal info As CorrectionInfo)
            Throw New BOException(DeptorListUnavailable)
        End Sub

        ''' <summary>Packs a debtor list for deptor_info with its checksum: the maker's packing, so it refuses.</summary>
        Public Shared Function GetEncryptDeveloperPackage(ByVal list As DeptorList, ByRef checkSum As String) As String
            Throw New BOException(DeptorListUnavailable)
        End Function

        ''' <summary>Unpacks the debtor list of deptor_info: the maker's packing, so it refuses.</summary>
        Public Shared Function UnPackDeptorList(Of T)(ByVal data As String) As T
            Throw New BOException(DeptorListUnavailable)
        End Function

    End Class

End Namespace
