' Edits a postal address (post index, region, city, street address) and fills the first three from
' the settlement lookup. The search button passes the typed city to Settlement.FindByName, then
' loads the chosen ID through SettlementLookup.GetById and overwrites the index, region and city
' boxes and the phone code. Any text change raises ContentChanged, so a successful search raises
' it several times before CitySelected. While the city box has focus, the search button is the
' form's accept button.
Imports GALRIRIX.GARTARO.Settlements.Settlement
Imports GALRIRIX.GARTARO.Common
Namespace GALRIRIX.GARTARO.Settlements
Public Class AddressPicker
    Public Event ContentChanged As EventHandler
    Public Event CitySelected As EventHandler
    ''' <summary>
    ''' Holds the parent form's accept button while the city box has focus, so it can be put back.
    ''' </summary>
    Private theDefaultButton As IButtonControl = Nothing

    Public Property PostIndex() As String
        Get
            Return txtPostIndex.Text.Trim
        End Get
        Set(ByVal value As String)
            ' Longer values keep their first six characters, the length ValidateControls demands:
            ' "1234567" becomes "123456".
            If value.Length > 6 Then
                txtPostIndex.Text = value.Substring(0, 6)
            Else
                txtPostIndex.Text = value
            End If
        End Set
    End Property

    Public Property AddressRegion() As String
        Get
            Return txtRegion.Text.Trim
        End Get
        Set(ByVal value As String)
            ' The getters all trim, so spaces set or typed at either end never come back out.
            If value.Length > 255 Then
                txtRegion.Text = value.Substring(0, 255)
            Else
                txtRegion.Text = value
            End If
        End Set
    End Property

    Public Property City() As String
        Get
            Return txtCity.Text.Trim
        End Get
        Set(ByVal value As String)
            If value.Length > 100 Then
                txtCity.Text = value.Substring(0, 100)
            Else
                txtCity.Text = value
            End If
        End Set
    End Property

    Public Property Address() As String
        Get
            Return txtAddress.Text.Trim
        End Get
        Set(ByVal value As String)
            If value.Length > 255 Then
                txtAddress.Text = value.Substring(0, 255)
            Else
                txtAddress.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Written only by this setter and by a successful search; editing the text boxes leaves it
    ''' unchanged.
    ''' </summary>
    Private myPhoneCode As String
    Public Property PhoneCode() As String
        Get
            Return myPhoneCode
        End Get
        Set(ByVal value As String)
            myPhoneCode = value
        End Set
    End Property

    Private Sub UserControl_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPostIndex.TextChanged, txtRegion.TextChanged, txtCity.TextChanged, txtAddress.TextChanged
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub


    Private Sub btnFindSettlement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFindSettlement.Click
        ' FindControl returns 0 for every outcome except a single chosen settlement, so only a
        ' positive ID reaches the lookup.
        Dim SelectedSettlement As Long = FindControl(txtCity, txtCity.Text)
        If SelectedSettlement > 0 Then
            Dim SettRow As SettlementDS.SettlementsRow = SettlementData.SettlementLookup.GetById(SelectedSettlement).Settlements(0)
            txtPostIndex.Text = SettRow.post_index
            txtRegion.Text = SettRow.RegionFullName
            ' Adds the comma only when both names are non-empty: "R" and "S" give "R, S", while
            ' "R" and "" give "R".
            If txtRegion.Text <> String.Empty AndAlso SettRow.SubRegionFullName <> String.Empty Then txtRegion.Text &= ", "
            txtRegion.Text &= SettRow.SubRegionFullName
            txtCity.Text = SettRow.SettlementFullName
            myPhoneCode = SettRow.phone_code
            RaiseEvent CitySelected(Me, EventArgs.Empty)
        End If
    End Sub
    Private Sub txtCity_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.Enter
        ' ParentForm must be non-null here and in Leave. Saving before replacing lets Leave
        ' restore the original, so pressing Enter in the city box runs the search.
        theDefaultButton = Me.ParentForm.AcceptButton
        Me.ParentForm.AcceptButton = btnFindSettlement
    End Sub
    Private Sub txtCity_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.Leave
        Me.ParentForm.AcceptButton = theDefaultButton
    End Sub

    ''' <summary>
    ''' A FindByName result of -2 means too many matches and warns; any other negative gives 0
    ''' silently; 0 means nothing matched. A DatabaseOperationException, like the one
    ''' DatabaseSession throws when it cannot connect, becomes a warning and 0.
    ''' </summary>
    Private Function FindControl(ByVal AdjustControl As Control, ByVal Pattern As String) As Long
        Dim lID As Long = 0
        Try
            If Pattern <> "" Then
                lID = Settlement.FindByName(AdjustControl, Pattern)
                If lID = -2 Then
                    Alert.Warning(Me, "Найдено очень много населенных пунктов, попробуйте указать условие поиска более конкретно")
                    lID = 0
                ElseIf lID < 0 Then : lID = 0
                ElseIf lID = 0 Then
                    Alert.Warning(Me, "Не найден ни один населенный пункт")
                End If
            Else
                Alert.Warning(Me, "Для поиска введите часть названия населенного пункта")
            End If
        Catch ex As Common.DatabaseOperationException
            Alert.Warning(Me, ex.Message)
        End Try
        Return lID
    End Function

    ''' <summary>
    ''' Производит проверку правильности введенных данных: коды и т.п.
    ''' </summary>    
    Public Sub ValidateControls(ByVal context As Common.Validation.ValidationContext)
        ' The pattern accepts exactly six digits.
        context.ValidateRegEx(txtPostIndex, "^\d{6}$", "Введенное значение не является почтовым индексом")
    End Sub

    Public Sub SetReadOnly(ByVal ronly As Boolean)
        txtPostIndex.ReadOnly = ronly
        ' Only the post index box is recoloured; disabling the button stops a lookup from
        ' overwriting read-only fields.
        If ronly = True Then
            txtPostIndex.BackColor = Drawing.SystemColors.Control
        Else
            txtPostIndex.BackColor = Drawing.SystemColors.Window
        End If
        txtRegion.ReadOnly = ronly
        txtCity.ReadOnly = ronly
        txtAddress.ReadOnly = ronly
        btnFindSettlement.Enabled = Not ronly
    End Sub

    Public Sub UpdateControls()
        ' Right-aligns each label to the left edge of its box at the same height: a box at X=120
        ' and a 50-wide label put the label at X=70.
        lblPostIndex.Location = New Point(txtPostIndex.Location.X - lblPostIndex.Size.Width, lblPostIndex.Location.Y)
        lblRegion.Location = New Point(txtRegion.Location.X - lblRegion.Size.Width, lblRegion.Location.Y)
        lblCity.Location = New Point(txtCity.Location.X - lblCity.Size.Width, lblCity.Location.Y)
        lblAddress.Location = New Point(txtAddress.Location.X - lblAddress.Size.Width, lblAddress.Location.Y)
    End Sub

    Private Sub AddressPicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
