Imports GARTARO.ServerLicense.Models

Namespace GALRIRIX.GARTARO.Data.BO

    ' A registration key with a debtor limit binds the manager to the debtors it lists: the list is
    ' kept packed and hidden in Manager.deptor_info, with its checksum in deptor_check_sum. The
    ' packing and the checksum are the key maker's and are not held here: no list is packed or
    ' unpacked and no checksum is made or verified. So the check of the list answers "not
    ' correct", and what would need the list (the correction journal, the restoring of the
    ' debtors) refuses; the licence limit stays in force.
    Partial Public NotInheritable Class ManagerBO

        Private Const DeptorListUnavailable As String = "Список должников ключа регистрации не может быть проверен. Обратитесь в сервисный центр."

        ''' <summary>
        ''' The manager of the licence in the database: the manager of that name, else a new one with
        ''' a user to log in as (the login comes back; empty when he was there already). With a debtor
        ''' limit the key's debtor list belongs in deptor_info; it can't be packed here, so it stays
        ''' empty and the login refuses the manager (IsDeptorInfoEmpty).
        ''' </summary>
        Public Shared Function CreateManagerRecord(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String,
                                                   ByVal efirNumber As String, ByVal hasDeptorLimit As Boolean) As create_manager_record
            Dim result As New create_manager_record()
            Dim id = FindIdByName(firstName, middleName, lastName)
            If id IsNot Nothing Then
                result.manager_id = id.ToString()
                Return result
            End If
            Dim ds As New ManagerDS()
            Dim row = NewManagerRow(ds)
            row.firstname = firstName
            row.middlename = middleName
            row.lastname = lastName
            row.efir_regnum = efirNumber
            row.default_post_address = 0
            ds.Manager.AddManagerRow(row)
            result.manager_id = Create(ds, Nothing).ToString()
            result.login = UserBO.GetByManagerId(row.manager_id).User(0).login
            Return result
        End Function

        ''' <summary>True when the manager holds no packed debtor list of the key.</summary>
        Public Shared Function IsDeptorInfoEmpty(ByVal row As ManagerDS.ManagerRow) As Boolean
            Return row.Isdeptor_infoNull() OrElse row.deptor_info = String.Empty
        End Function

        ''' <summary>Whether the manager's debtors are those of the key's list: it can't be verified here, so never.</summary>
        Public Shared Function IsDeptorInfoCorrect(ByVal managerId As Guid) As Boolean
            Return False
        End Function

        ''' <summary>What restoring the debtors of the key's list would change: needs the list, so it refuses.</summary>
        Public Shared Function MakeCorrectionJournal(ByVal managerId As Guid) As CorrectionInfo
            Throw New BOException(DeptorListUnavailable)
        End Function

    End Class

    ''' <summary>The changes that bring the manager's debtors back to the key's list, as the login shows them.</summary>
    Public Class CorrectionInfo

        Public ReadOnly Property Entries As New List(Of String)

        Public Sub FormatJournal(ByVal text As StringBuilder)
            For Each entry In Entries
                text.AppendLine(entry)
            Next
        End Sub

    End Class

    ''' <summary>The key's debtor list as it is packed into Manager.deptor_info.</summary>
    <Serializable>
    Public Class DeptorList
        <Xml.Serialization.XmlElement("list", GetType(DeptorInfo))>
        Public List As ArrayList
    End Class

    <Serializable>
    Public Class DeptorInfo
        Public Name As String
        Public FullName As String
        Public DeptorId As Guid

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal fullName As String, ByVal deptorId As Guid)
            Me.Name = name
            Me.FullName = fullName
            Me.DeptorId = deptorId
        End Sub
    End Class

End Namespace
