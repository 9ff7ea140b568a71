Imports GALRIRIX.GARTARO.Common
' The business objects follow one pattern, and this file is its model: a NotInheritable class
' XxxBO in GALRIRIX.GARTARO.Data.BO with Shared members only; each read fills a new typed
' DataSet through DataAccess.Fill with parameterized SQL (@p0, @p1, ... in the order of the
' arguments) and each write hands the typed table to DataAccess.Update; every member takes an
' optional transaction last (Nothing: g_Connection) and wraps a failure in a BOException that
' names the step.
Namespace GALRIRIX.GARTARO.Data.BO

    Partial Public NotInheritable Class ManagerBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As ManagerDS
            Try
                Dim ds As New ManagerDS()
                DataAccess.Fill(ds.Manager, "SELECT *, CONCAT_WS(', ', NULLIF(a_index, ''), NULLIF(a_region, ''), NULLIF(a_city, ''), NULLIF(a_address, '')) AS full_address " &
                                "FROM Manager ORDER BY lastname, firstname, middlename", trans)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка арбитражных управляющих", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerDS
            Try
                Dim ds As New ManagerDS()
                DataAccess.Fill(ds.Manager, "SELECT * FROM Manager WHERE manager_id = @p0", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении арбитражного управляющего", ex)
            End Try
        End Function

        Public Shared Function GetManagersCount(Optional ByVal trans As IDbTransaction = Nothing) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Manager", trans))
        End Function

        ''' <summary>True when a manager of that name (case and outer spaces aside) is in the database.</summary>
        Public Shared Function CheckName(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String) As Boolean
            Return FindIdByName(firstName, middleName, lastName) IsNot Nothing
        End Function

        ''' <summary>The id of the manager of that name (case and outer spaces aside), Nothing when there is none.</summary>
        Private Shared Function FindIdByName(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String) As Object
            Return DataAccess.ExecuteScalar("SELECT manager_id FROM Manager WHERE lower(trim(coalesce(firstname, ''))) = lower(@p0) " &
                                            "AND lower(trim(coalesce(middlename, ''))) = lower(@p1) AND lower(trim(coalesce(lastname, ''))) = lower(@p2) LIMIT 1",
                                            Nothing, If(firstName, "").Trim(), If(middleName, "").Trim(), If(lastName, "").Trim())
        End Function

        ''' <summary>
        ''' "Фамилия Имя Отчество", or with shortName "Фамилия И.О." ("И.О. Фамилия" with
        ''' initialsFirst); empty when there is no such manager.
        ''' </summary>
        Public Shared Function GetManagerName(ByVal managerId As Guid, Optional ByVal shortName As Boolean = False,
                                              Optional ByVal trans As IDbTransaction = Nothing, Optional ByVal initialsFirst As Boolean = False) As String
            Dim ds = GetById(managerId, trans)
            If ds.Manager.Count = 0 Then Return String.Empty
            Dim row = ds.Manager(0)
            Dim first = DBCommon.StringDBValue(row, "firstname"), middle = DBCommon.StringDBValue(row, "middlename"), last = DBCommon.StringDBValue(row, "lastname")
            If Not shortName Then Return StringUtils.FullName(first, middle, last)
            If initialsFirst Then Return (StringUtils.Initial(first) & StringUtils.Initial(middle) & " " & last).Trim()
            Return StringUtils.ShortName(first, middle, last)
        End Function

        ''' <summary>The manager's post address: the one default_post_address names (0 legal, 1 home, 2 for letters).</summary>
        Public Shared Function GetManagerAddress(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim ds = GetById(managerId, trans)
            If ds.Manager.Count = 0 Then Return String.Empty
            Dim row = ds.Manager(0)
            Select Case DBCommon.IntDBValue(row, "default_post_address", 0)
                Case ManagerDS.enAdressType.place
                    Return StringUtils.Address(DBCommon.StringDBValue(row, "a_index"), DBCommon.StringDBValue(row, "a_region"), DBCommon.StringDBValue(row, "a_city"), DBCommon.StringDBValue(row, "a_address"))
                Case ManagerDS.enAdressType.garant
                    Return StringUtils.Address(DBCommon.StringDBValue(row, "h_index"), DBCommon.StringDBValue(row, "h_region"), DBCommon.StringDBValue(row, "h_city"), DBCommon.StringDBValue(row, "h_address"))
                Case ManagerDS.enAdressType.correspondence
                    Return DBCommon.StringDBValue(row, "c_address")
            End Select
            Return String.Empty
        End Function

        ''' <summary>What the documents and messages say of the manager (Nothing when there is no such manager).</summary>
        Public Shared Function GetManagerInfo(ByVal managerId As Guid) As Object
            Dim ds = GetById(managerId)
            If ds.Manager.Count = 0 Then Return Nothing
            Dim row = ds.Manager(0)
            Return New Dictionary(Of String, Object) From {
                {"полноеИмя", GetManagerName(managerId)},
                {"сокрИмя", GetManagerName(managerId, True)},
                {"инн", DBCommon.StringDBValue(row, "inn")},
                {"снилс", DBCommon.StringDBValue(row, "snils")},
                {"адрес", GetManagerAddress(managerId)},
                {"телефон", DBCommon.StringDBValue(row, "phone")},
                {"email", DBCommon.StringDBValue(row, "email")},
                {"сро", DBCommon.StringDBValue(row, "memberof")},
                {"регНомер", DBCommon.StringDBValue(row, "efir_regnum")}}
        End Function

        ''' <summary>The name of the manager's SRO in the case given.</summary>
        Public Shared Function GetSroNameToPadezh(ByVal sroName As String, ByVal padezh As Padezh) As String
            Return StringUtils.GetTextToPadezh(sroName, padezh)
        End Function

        ''' <summary>True until the manager's Bankro.TECH account is registered (need_account_register).</summary>
        Public Shared Function IsNeedBankrotechAccountRegister(ByVal managerId As Guid) As Boolean
            Dim ds = GetById(managerId)
            Return ds.Manager.Count = 0 OrElse DBCommon.BoolDBValue(ds.Manager(0), "need_account_register", True)
        End Function

        ''' <summary>
        ''' Writes the new manager of the edit form (the first added row) with a user to log in as
        ''' (ManagerBO.AddManagerUser) and returns its id. licenseId: the licence he is entered under;
        ''' the database keeps no link to it.
        ''' </summary>
        Public Shared Function Create(ByVal ds As ManagerDS, ByVal licenseId As Object) As Guid
            Dim trans = DBCommon.GetConnection().BeginTransaction()
            Try
                Dim row = ds.Manager.First(Function(r) r.RowState = DataRowState.Added)
                DataAccess.Update(ds.Manager, trans)
                AddManagerUser(row.manager_id, DBCommon.StringDBValue(row, "lastname"), trans)
                trans.Commit()
                Return row.manager_id
            Catch ex As Exception
                trans.Rollback()
                Throw New BOException("Ошибка при создании арбитражного управляющего", ex)
            End Try
        End Function

        ''' <summary>Writes the new manager of a managing company (no user of his own) and returns its id.</summary>
        Public Shared Function CreateEnterprise(ByVal ds As ManagerDS) As Guid
            Dim row = ds.Manager.First(Function(r) r.RowState = DataRowState.Added)
            Update(ds)
            Return row.manager_id
        End Function

        ''' <summary>
        ''' Adds the user the manager logs in as: the login is his last name (numbered when taken),
        ''' the password the default one (Settings.DefaultUserPassword, stored as its hash). Returns the login.
        ''' </summary>
        Friend Shared Function AddManagerUser(ByVal managerId As Guid, ByVal lastName As String, ByVal trans As IDbTransaction) As String
            Dim baseLogin = If(String.IsNullOrWhiteSpace(lastName), "user", lastName.Trim())
            Dim login = baseLogin
            Dim n = 1
            While UserBO.GetByLogin(login, trans).User.Count > 0
                n += 1
                login = baseLogin & n
            End While
            DataAccess.Execute("INSERT INTO UserList (user_id, manager_id, login, password, fullname, accesslevel) VALUES (@p0, @p1, @p2, @p3, @p4, 1)",
                               trans, Guid.NewGuid(), managerId, login, Util.ComputeHashValue(Settings.Instance.DefaultUserPassword), lastName)
            Return login
        End Function

        ''' <summary>A new manager row with its own id, not yet added to the table.</summary>
        Public Shared Function NewManagerRow(ByVal ds As ManagerDS) As ManagerDS.ManagerRow
            Dim row = ds.Manager.NewManagerRow()
            row.manager_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Sub Update(ByVal ds As ManagerDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Manager, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении арбитражного управляющего", ex)
            End Try
        End Sub

    End Class

End Namespace
