' Fills WinForms combo boxes with creditor claims, accounts and debtor bank accounts for a
' procedure, and builds JSON-serialisable lists of claims. The claim methods decide which queue
' and secured-type pairs to load and pass each pair to AddCreditorClaimItems (for combos) or
' GetCreditorClaimItems (for lists). Both helpers query CreditorClaimBO and merge the claims of
' one claim group into a single entry. FillAccountCombo stores each account group in
' NameIdComboItem.Group, and ExcludeAccountComboItemsByDeptorAccountGroups later filters on that
' value, so the fill has to run before the filter.
Imports GARTARO.Domain
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Namespace GALRIRIX.GARTARO

    ''' <summary>
    ''' Holds only shared helpers; the private constructor prevents instances.
    ''' </summary>
    Friend NotInheritable Class DataUtils

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each matching queue and secured-type pair adds one headed section. securedType 3 means
        ''' both secured (1) and unsecured (2), so securedType=3 with queueNo=43 yields the secured
        ''' section and then the unsecured section. A queueNo other than 3, 43, 44 or 50 adds
        ''' nothing unless securedType is 0.
        ''' </summary>
        Public Shared Sub FillCreditorClaimCombo(ByVal combo As ComboBox, ByVal manProcId As System.Guid, ByVal queueNo As Byte, ByVal securedType As Byte, Optional ByVal isBuilder As Boolean = False, Optional ByVal onlyIncluded As Boolean = True)
            combo.Items.Clear()
            ' Sorting is turned off so that each header stays directly above its own claims in
            ' insertion order.
            combo.Sorted = False
            If securedType = 0 Then
                ' With securedType 0, secured-type 1 claims are loaded for whatever queueNo was
                ' passed, always under the second-queue header.
                AddCreditorClaimItems(combo, manProcId, queueNo, 1, "2-я очередь", onlyIncluded)
            End If
            If securedType = 1 OrElse securedType = 3 Then
                If queueNo = 3 Then
                    ' isBuilder only changes the header number, so true gives "4-я очередь…" and
                    ' false gives "3-я очередь…". The data loaded is still queueNo with secured
                    ' type 1.
                    AddCreditorClaimItems(combo, manProcId, queueNo, 1, CStr(IIf(isBuilder, "4", "3")) + "-я очередь. Требования, обеспеченные залогом", onlyIncluded)
                End If
            End If
            If securedType = 2 OrElse securedType = 3 Then
                If queueNo = 3 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 2, CStr(IIf(isBuilder, "4", "3")) + "-я очередь. Требования, не обеспеченные залогом", onlyIncluded)
                End If
            End If

            If securedType = 1 OrElse securedType = 3 Then
                If queueNo = 43 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 1, "За реестром, 3-я очередь. Требования, обеспеченные залогом", onlyIncluded)
                End If
            End If
            If securedType = 2 OrElse securedType = 3 Then
                If queueNo = 43 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 2, "За реестром, 3-я очередь. Требования, не обеспеченные залогом", onlyIncluded)
                End If
            End If

            If securedType = 1 OrElse securedType = 3 Then
                If queueNo = 44 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", onlyIncluded)
                End If
            End If
            If securedType = 2 OrElse securedType = 3 Then
                If queueNo = 44 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 2, "За реестром, 4-я очередь. Требования, не обеспеченные залогом", onlyIncluded)
                End If
            End If

            If securedType = 1 OrElse securedType = 3 Then
                If queueNo = 50 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 1, "Перед распределением ликвидационной квоты (1-я часть)", onlyIncluded)
                End If
            End If
            If securedType = 2 OrElse securedType = 3 Then
                If queueNo = 50 Then
                    AddCreditorClaimItems(combo, manProcId, queueNo, 2, "Перед распределением ликвидационной квоты (2-я часть)", onlyIncluded)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads secured (type 1) claims only, in the fixed order 10, 3, 43, 44, 50. Queue 10 is
        ''' included only when isBuilder is true.
        ''' </summary>
        Public Shared Sub FillCreditorClaimComboForMassaItem(ByVal combo As ComboBox, ByVal manProcId As System.Guid, Optional ByVal isBuilder As Boolean = False, Optional ByVal onlyIncluded As Boolean = True)
            combo.Items.Clear()
            combo.Sorted = False
            If isBuilder Then
                AddCreditorClaimItems(combo, manProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом", onlyIncluded)
            End If
            AddCreditorClaimItems(combo, manProcId, 3, 1, CStr(IIf(isBuilder, "4", "3")) + "-я очередь. Требования, обеспеченные залогом", onlyIncluded)
            AddCreditorClaimItems(combo, manProcId, 43, 1, "За реестром. 3-я очередь. Требования, обеспеченные залогом", onlyIncluded)
            AddCreditorClaimItems(combo, manProcId, 44, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", onlyIncluded)
            AddCreditorClaimItems(combo, manProcId, 50, 1, "Перед ликвид. квотой 3-я очередь. Требования, обеспеченные залогом", onlyIncluded)
        End Sub

        ''' <summary>
        ''' Returns three lists keyed "Main" (queue 3), "OutOfRegistry" (queue 43) and "Liq" (queue
        ''' 50), all for secured type 1. Each list is sorted by ClaimNo, and a claim with no number
        ''' has ClaimNo 0 and sorts first.
        ''' </summary>
        Public Shared Function GetCreditorClaimForPersonalItem(ByVal manProcId As System.Guid, Optional ByVal isBuilder As Boolean = False, Optional ByVal onlyIncluded As Boolean = True) As Dictionary(Of String, List(Of CreditorClaimSerializeItem))
            Dim result As New Dictionary(Of String, List(Of CreditorClaimSerializeItem))
            result.Add("Main", GetCreditorClaimItems(manProcId, 3, 1, CStr(IIf(isBuilder, "4", "3")) + "-я очередь. Требования, обеспеченные залогом", onlyIncluded).OrderBy(Function(f) f.ClaimNo).ToList())
            result.Add("OutOfRegistry", GetCreditorClaimItems(manProcId, 43, 1, "За реестром. 3-я очередь. Требования, обеспеченные залогом", onlyIncluded).OrderBy(Function(f) f.ClaimNo).ToList())
            result.Add("Liq", GetCreditorClaimItems(manProcId, 50, 1, "Перед распределением ликвидационной квоты. 3-я очередь. Требования, обеспеченные залогом", onlyIncluded).OrderBy(Function(f) f.ClaimNo).ToList())
            Return result
        End Function

        ''' <summary>
        ''' Loads queue 10 secured claims and then its unsecured claims, always limited to included,
        ''' non-archived rows.
        ''' </summary>
        Public Shared Sub FillCreditorClaimComboForBuilderPercent(ByVal combo As ComboBox, ByVal manProcId As System.Guid)
            combo.Items.Clear()
            combo.Sorted = False
            AddCreditorClaimItems(combo, manProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом", True)
            AddCreditorClaimItems(combo, manProcId, 10, 2, "3-я очередь. Требования, не обеспеченные залогом", True)
        End Sub

        ''' <summary>
        ''' Each account becomes a NameIdComboItem. Its Group is the account_group value, or -1 when
        ''' that column is null, and later filtering relies on this value.
        ''' </summary>
        Public Shared Sub FillAccountCombo(ByVal combo As ComboBox, ByVal manProcId As System.Guid)
            combo.Items.Clear()
            Dim accounts As AccountDS = Data.BO.AccountBO.GetAll(manProcId)
            For Each accountRow In accounts.Account
                Dim index As Integer = -1

                If Not accountRow.Isaccount_groupNull Then
                    index = accountRow.account_group
                End If

                combo.Items.Add(New NameIdComboItem(accountRow.account_id, accountRow.account_name, index))
            Next
        End Sub

        ''' <summary>
        ''' Removes group-4 account items when the debtor has no accounts of type 2, and group-3
        ''' items when it has none of type 3. A group named in keepGroup is never removed. The
        ''' default of -1 matches neither group, so both rules apply.
        ''' </summary>
        Public Shared Sub ExcludeAccountComboItemsByDeptorAccountGroups(ByVal combo As System.Windows.Forms.ComboBox, ByVal manProcId As System.Guid, Optional ByVal keepGroup As AccountingGroupsEnum = CType(-1, AccountingGroupsEnum))
            ' Indexes the first ManagerProcedure row, so the procedure id must resolve to at least
            ' one row.
            Dim deptorAccounts As DeptorAccountDS = Data.BO.DeptorAccountBO.GetByDeptorId(Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).deptor_id)

            Dim type2Count As Integer = 0
            Dim type3Count As Integer = 0

            For Each accountRow In deptorAccounts.DeptorAccount
                ' Rows with a null account_type are not counted toward either type.
                If Not accountRow.Isaccount_typeNull Then
                    If accountRow.account_type = 2 Then
                        type2Count += 1
                    End If

                    If accountRow.account_type = 3 Then
                        type3Count += 1
                    End If
                End If
            Next

            ' Walks backwards so that RemoveAt shifts only items that have already been checked.
            ' Every item must be a NameIdComboItem or DirectCast throws.
            For i As Integer = combo.Items.Count - 1 To 0 Step -1
                Dim item As NameIdComboItem = DirectCast(combo.Items(i), NameIdComboItem)

                ' Items with Group -1, which have no account group, are always kept.
                If item.Group <> -1 Then
                    If (item.Group = 4 AndAlso type2Count = 0 AndAlso keepGroup <> CType(4, AccountingGroupsEnum)) Or (item.Group = 3 AndAlso type3Count = 0 AndAlso keepGroup <> CType(3, AccountingGroupsEnum)) Then
                        combo.Items.RemoveAt(i)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lists the debtor's bank accounts as "bank full name - account number" and selects the
        ''' one whose id equals selectedAccountId. When nothing matches, the selection is cleared
        ''' (-1). The optional empty item is never chosen by this match, even when selectedAccountId
        ''' is empty.
        ''' </summary>
        Public Shared Sub FillDeptorAccountCombo(ByVal combo As System.Windows.Forms.ComboBox, ByVal addEmptyItem As Boolean, ByVal deptorId As System.Guid, Optional ByVal selectedAccountId As System.Guid = Nothing)
            combo.Items.Clear()

            If addEmptyItem Then
                combo.Items.Add(New NameIdComboItem(System.Guid.Empty, String.Empty, -1))
            End If

            Dim selectedIndex As Integer = -1
            Dim deptorAccounts As DeptorAccountDS = Data.BO.DeptorAccountBO.GetByDeptorId(deptorId)
            For Each accountRow As DeptorAccountDS.DeptorAccountRow In deptorAccounts.DeptorAccount
                ' Items.Add returns the index of the new item, and that index already counts the
                ' leading empty item when one was added.
                Dim index As Integer = combo.Items.Add(New NameIdComboItem(accountRow.deptor_account_id, accountRow.bank_fullname & " - " & accountRow.account, -1))
                If accountRow.deptor_account_id = selectedAccountId Then
                    selectedIndex = index
                End If
            Next
            combo.SelectedIndex = selectedIndex
        End Sub

        ''' <summary>
        ''' Selects the item whose ID equals id, and falls back to defaultIndex otherwise. An empty
        ''' id skips the search. The For Each casts every item, so the combo must contain only
        ''' NameIdComboItem objects.
        ''' </summary>
        Public Shared Sub SelectNameGuidComboItem(ByVal combo As ComboBox, ByVal id As Guid, Optional ByVal defaultIndex As Integer = -1)
            Dim found As NameIdComboItem = Nothing

            If id <> Guid.Empty Then
                For Each item As NameIdComboItem In combo.Items
                    If item.ID = id Then
                        found = item
                        Exit For
                    End If
                Next
            End If

            If Not IsNothing(found) Then
                combo.SelectedItem = found
            Else
                ' The fallback applies only when defaultIndex is in range. With 3 items,
                ' defaultIndex 0 selects the first item and 5 leaves the selection unchanged. The
                ' default -1 always passes this test and clears the selection.
                If combo.Items.Count > defaultIndex Then
                    combo.SelectedIndex = defaultIndex
                End If
            End If
        End Sub

        ''' <summary>
        ''' A combo entry that pairs a Guid with display text. Group is -1 when the entry has no
        ''' account group.
        ''' </summary>
        Public NotInheritable Class NameIdComboItem
            Friend ID As Guid
            Friend Name As String
            Friend Group As Integer

            Public Sub New(ByVal itemId As Guid, ByVal itemName As String, Optional ByVal itemGroup As Integer = -1)
                ID = itemId
                Name = itemName
                Group = itemGroup
            End Sub

            ''' <summary>
            ''' ComboBox displays whatever ToString returns, so only Name is visible to the user.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Name
            End Function

            Public NotInheritable Class Comparer
                Implements System.Collections.IComparer

                ''' <summary>
                ''' Orders items by Name with String.CompareTo. The Name of x must not be Nothing,
                ''' or the call throws.
                ''' </summary>
                Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
                    Return DirectCast(x, NameIdComboItem).Name.CompareTo(DirectCast(y, NameIdComboItem).Name)
                End Function
            End Class
        End Class

        ''' <summary>
        ''' One line of a claim combo. Header lines carry empty Guids and an empty name. A grouped
        ''' claim lists every registry id of its group in RegistryIdList, while ungrouped claims and
        ''' headers keep that list empty.
        ''' </summary>
        Public NotInheritable Class CreditorClaimComboItem
            Friend RegistryID As Guid
            Friend RegistryIdList As List(Of Guid)
            Friend ClaimID As Guid
            Friend Name As String
            Friend ClaimGroupId As Guid
            Friend CreditorNameText As String

            Public Sub New(ByVal registryGuid As Guid, ByVal registryGuids As List(Of Guid), ByVal claimGuid As Guid, ByVal itemName As String, ByVal groupGuid As Guid, ByVal creditorName As String)
                RegistryID = registryGuid
                RegistryIdList = registryGuids
                ClaimID = claimGuid
                Name = itemName
                ClaimGroupId = groupGuid
                CreditorNameText = creditorName
            End Sub

            Public Overrides Function ToString() As String
                Return Name
            End Function
        End Class

        ''' <summary>
        ''' Loads the claims for one queue and secured type, then adds a header followed by indented
        ''' claim lines. When no rows pass the filter, nothing is added, not even the header.
        ''' </summary>
        Private Shared Sub AddCreditorClaimItems(ByVal combo As ComboBox, ByVal manProcId As Guid, ByVal queueNo As Byte, ByVal securedType As Byte, ByVal headerText As String, Optional ByVal onlyIncluded As Boolean = True)
            Dim registry As New CreditorRegistryDS
            Data.BO.CreditorClaimBO.GetList(manProcId, queueNo, securedType, registry, False, Nothing)

            ' With onlyIncluded set, only included and non-archived rows are kept; otherwise every
            ' loaded row is used.
            Dim claimRows = CType(IIf(onlyIncluded, registry.CreditorClaim.Select("include = True AND is_archive=False"), registry.CreditorClaim.Select), CreditorRegistryDS.CreditorClaimRow())
            If claimRows.Count() > 0 Then
                Dim claimGroupList As New List(Of Guid)
                ' The header and all ungrouped items share this one list instance, so any change
                ' to it would show in every one of them.
                Dim emptyIdList As New List(Of Guid)

                combo.Items.Add(New CreditorClaimComboItem(System.Guid.Empty, emptyIdList, System.Guid.Empty, headerText, System.Guid.Empty, String.Empty))

                For Each claimRow In claimRows
                    ' Rows that have a claim_ref_id are not listed as separate items.
                    If claimRow.Isclaim_ref_idNull Then
                        Dim claimNo As String = String.Empty
                        If Not claimRow.Isclaim_noNull Then
                            claimNo = claimRow.claim_no
                        End If

                        If claimRow.Isclaim_group_idNull Then
                            combo.Items.Add(New CreditorClaimComboItem(claimRow.registry_id, emptyIdList, claimRow.claim_id, String.Format("    №{1}, {0}", claimRow._name, claimNo), System.Guid.Empty, claimRow._name))
                        Else
                            ' Only the first row of each claim group produces an item, and that
                            ' item uses the first row's registry_id, claim_id and number. Rows A
                            ' (group G, number 5) and B (group G) therefore give the single line "
                            ' №5, A; B".
                            Dim claimGroupId As Guid = claimRow.claim_group_id
                            If claimGroupList.FindIndex(Function(id As Guid) id = claimGroupId) = -1 Then
                                claimGroupList.Add(claimGroupId)

                                ' Group members are gathered from all filtered rows, including
                                ' rows that have a claim_ref_id.
                                Dim claimList = claimRows.Where(Function(row As CreditorRegistryDS.CreditorClaimRow) Not row.Isclaim_group_idNull() AndAlso row.claim_group_id = claimGroupId).ToList()

                                Dim registryIdList = (From row As CreditorRegistryDS.CreditorClaimRow In claimList Select row.registry_id).ToList()

                                Dim CreditorName As String = String.Empty

                                For Each creditorRow As CreditorRegistryDS.CreditorClaimRow In claimList
                                    If Not String.IsNullOrEmpty(CreditorName) Then
                                        CreditorName &= "; "
                                    End If
                                    CreditorName &= creditorRow._name
                                Next
                                combo.Items.Add(New CreditorClaimComboItem(claimRow.registry_id, registryIdList, claimRow.claim_id, String.Format("    №{1}, {0}", CreditorName, claimNo), claimGroupId, CreditorName))
                            End If

                        End If
                    End If
                Next
            End If
        End Sub

#Region "PersonalRegion"

        ''' <summary>
        ''' Builds the same entries as AddCreditorClaimItems but returns them as serialisable items,
        ''' with no header and no indentation. Any exception is swallowed, and the items collected
        ''' up to that point are returned.
        ''' </summary>
        Private Shared Function GetCreditorClaimItems(ByVal manProcId As Guid, ByVal queueNo As Byte, ByVal securedType As Byte, ByVal headerText As String, Optional ByVal onlyIncluded As Boolean = True) As IList(Of CreditorClaimSerializeItem)
            Dim registry As New CreditorRegistryDS
            Dim result As New List(Of CreditorClaimSerializeItem)

            Try
                Data.BO.CreditorClaimBO.GetList(manProcId, queueNo, securedType, registry, False, Nothing)

                Dim creditorClaimRows = CType(IIf(onlyIncluded, registry.CreditorClaim.Select("include = True AND is_archive=False"), registry.CreditorClaim.Select), CreditorRegistryDS.CreditorClaimRow())
                If creditorClaimRows.Count() = 0 Then Return result
                Dim claimGroupList As New List(Of Guid)
                Dim emptyIdList As New List(Of Guid)

                For Each claimRow In creditorClaimRows
                    ' This step also drops rows that are not included and rows whose status is 1,
                    ' even when onlyIncluded is false.
                    If Not claimRow.include OrElse (Not claimRow.IsstatusNull AndAlso claimRow.status = 1) Then Continue For
                    If claimRow.Isclaim_ref_idNull Then
                        Dim claimNo As String = String.Empty
                        Dim claimNoInt As Integer = 0
                        If Not claimRow.Isclaim_noNull Then
                            claimNo = claimRow.claim_no
                            ' Keeps the numeric claim number for the ClaimNo sort, and leaves it
                            ' at 0 when claim_no is null.
                            claimNoInt = claimRow.claim_no
                        End If

                        If claimRow.Isclaim_group_idNull Then
                            result.Add(New CreditorClaimSerializeItem(claimRow.registry_id, emptyIdList, claimRow.claim_id, String.Format("№{1}, {0}", claimRow._name, claimNo), System.Guid.Empty, claimRow._name, claimNoInt))
                        Else
                            Dim claimGroupId As Guid = claimRow.claim_group_id
                            If claimGroupList.FindIndex(Function(id As Guid) id = claimGroupId) = -1 Then
                                claimGroupList.Add(claimGroupId)

                                ' Matches rows by group id just as the combo version does, and
                                ' joins creditor names with "; " in row order.
                                Dim claimList = creditorClaimRows.ToList().Where(Function(row As CreditorRegistryDS.CreditorClaimRow) Not row.Isclaim_group_idNull() AndAlso row.claim_group_id = claimGroupId).ToList()

                                Dim registryIdList = (From row As CreditorRegistryDS.CreditorClaimRow In claimList Select row.registry_id).ToList()

                                Dim CreditorName As String = String.Empty

                                For Each creditorRow As CreditorRegistryDS.CreditorClaimRow In claimList
                                    If Not String.IsNullOrEmpty(CreditorName) Then
                                        CreditorName &= "; "
                                    End If
                                    CreditorName &= creditorRow._name
                                Next
                                result.Add(New CreditorClaimSerializeItem(claimRow.registry_id, registryIdList, claimRow.claim_id, String.Format("№{1}, {0}", CreditorName, claimNo), claimGroupId, CreditorName, claimNoInt))
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return result
        End Function

        ''' <summary>
        ''' The JsonProperty attributes fix the serialised names so they match the property names.
        ''' Json.NET can use the parameterless constructor to deserialise these items.
        ''' </summary>
        Public Class CreditorClaimSerializeItem
            <JsonProperty("RegistryId")>
            Public Property RegistryId As Guid
            <JsonProperty("RegistryIdList")>
            Public Property RegistryIdList As List(Of Guid)
            <JsonProperty("ClaimId")>
            Public Property ClaimId As Guid
            <JsonProperty("Name")>
            Public Property Name As String
            <JsonProperty("ClaimGroupId")>
            Public Property ClaimGroupId As Guid
            <JsonProperty("CreditorNameText")>
            Public Property CreditorNameText As String
            <JsonProperty("ClaimNo")>
            Public Property ClaimNo As Integer

            Public Sub New()

            End Sub

            ''' <summary>
            ''' claimNumber arrives as a String and is converted to Integer when it is assigned to
            ''' ClaimNo.
            ''' </summary>
            Public Sub New(ByVal registryGuid As Guid, ByVal registryGuids As List(Of Guid), ByVal claimGuid As Guid, ByVal itemName As String, ByVal groupGuid As Guid, ByVal creditorName As String, ByVal claimNumber As String)
                RegistryId = registryGuid
                RegistryIdList = registryGuids
                ClaimId = claimGuid
                Name = itemName
                ClaimGroupId = groupGuid
                CreditorNameText = creditorName
                ClaimNo = claimNumber
            End Sub

        End Class

#End Region

    End Class


End Namespace
