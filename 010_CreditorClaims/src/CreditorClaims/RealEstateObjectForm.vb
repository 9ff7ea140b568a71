' Collects one real-estate object for the procedure whose GUID is passed to the constructor, and
' either stores it as an item-list row or hands it to a personal-property controller. Typing in
' the key fields reruns Validate, which enables or disables both save buttons. The same changes
' rebuild an automatic description in txtNameNewObject until the user types there by hand. Picking
' an object type refills the owner-drawn appointment combo. On save, a debtor for which
' DeptorBO.IsPhysical is true gets an ImmovableItem built by ImmovableObject; any other debtor
' goes through AddToKM, which checks for a duplicate cadastral number and then inserts a
' JSON-carrying row. btnToNext keeps the form open for another entry, while btnAddObject closes it
' and refreshes the calling section.
#Region "Imports"

Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
Imports GALRIRIX.GARTARO.Model
Imports GARTARO.PersonalProperty.Core
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.PersonalProperty.Core.Interfaces

#End Region

Namespace CreditorClaims
Partial Public Class RealEstateObjectForm

#Region "State"

    ''' <summary>Идентификатор процедуры для редактирования юр. лица</summary>
    Dim _manprocId As Guid = Guid.Empty
    ''' <summary>Объект недвижимости</summary>
    Public _realEstateInfo As New RealEstateInfo()
#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Designer initialisation runs first, because it sets the form's Text, which is then sent as
    ''' the screen name to the analytics singleton.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>Конструктор</summary>
    Public Sub New(ManProcId As Guid)
        ' Chains to the parameterless constructor so every designer control exists before the
        ' lines below touch the buttons.
        Me.New()

        ' Declares that the layout was designed at 96 DPI and makes the form scale by DPI, so on a
        ' 144 DPI screen sizes grow by 1.5.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        _manprocId = ManProcId

        ' Both save buttons start disabled, because no field has been filled yet; validateData
        ' turns them on once Validate returns True.
        btnAddObject.Enabled = False
        btnToNext.Enabled = False

    End Sub

#End Region

#Region "Control events"

    ''' <summary>
    ''' When True, UpdateNameNewObject overwrites txtNameNewObject with the generated description.
    ''' txtNameNewObject_KeyDown sets it to False once the user types a letter or digit there.
    ''' </summary>
    Private _isTextFromKey As Boolean = True

    ''' <summary>Событие на изменение в cmb</summary>
    Private Sub validateData(sender As System.Object, e As System.EventArgs) Handles txtKadastrNumber.TextChanged, txtSquareObject.TextChanged, comboNameObject.TextChanged, txtAddress.TextChanged
        ' Each handled text change reruns the full validation, and both buttons take the same
        ' result. comboAppointmentObject, txtInfo and txtNameNewObject are not in the handler list
        ' because Validate does not read them.
        btnAddObject.Enabled = Validate()
        btnToNext.Enabled = Validate()
    End Sub

    ''' <summary>
    ''' Id of the row created by the latest AddToKM call, or Guid.Empty when that call created
    ''' nothing; btnAddObject_Click uses it to open the edit form.
    ''' </summary>
    Private _itemIdNew As Guid
    ''' <summary>
    ''' System group GUID chosen in AddToKM from the object-type index; it keeps its last value
    ''' between calls.
    ''' </summary>
    Private _credentialNumber As Guid = Guid.Empty
    ''' <summary>
    ''' True unless the duplicate prompt in AddToKM was declined; btnToNext_Click clears the fields
    ''' only while it is True. The physical-debtor path never changes it.
    ''' </summary>
    Dim flagObjectCreate As Boolean = True

    ''' <summary>Действия при нажатии кнопки отмена</summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Closes without saving anything; rows written by earlier btnToNext clicks remain.
        Me.Close()
    End Sub

    ''' <summary>Отрисовка комбо бокса</summary>
    Private Sub DrawItemComboAppointmentObject(sender As Object, e As DrawItemEventArgs) Handles comboAppointmentObject.DrawItem
        'проверка на нулевой элемент
        If e.Index > -1 Then
            ' Reads the item's text, which also decides how many rows of height it is drawn over
            ' below.
            Dim str As String = Me.comboAppointmentObject.Items(e.Index).ToString()
            'If the item is highlighted (for instance the mouse is hovering over the item)
            If ((e.State And DrawItemState.Focus) = DrawItemState.Focus) Then
                ' The focused item is painted with the inactive-caption brush so it stands out;
                ' every other item gets the plain window background.
                e.Graphics.FillRectangle(System.Drawing.SystemBrushes.InactiveCaption, e.Bounds)
            Else
                'Else, just cover the item with the standard colour for a listbox
                e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Window, e.Bounds)
            End If
            ' The character count picks how tall a rectangle DrawString gets, so that long entries
            ' wrap onto extra lines instead of being cut off. For example, a 70-character entry
            ' falls in the 51–90 band and is drawn over two ItemHeight rows. A length of exactly
            ' 90 is caught by the second branch first.
            Dim str_size = str.Length

            ' Copies the combo's font with regular style; the Using block disposes the copy after
            ' each drawn item.
            Using itemFont As New Font(Me.comboAppointmentObject.Font, FontStyle.Regular)
                If (str_size <= 50) Then
                    ' Drawing into a rectangle, rather than at a point, lets DrawString wrap words
                    ' at the item width.
                    e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, Me.comboAppointmentObject.ItemHeight))
                ElseIf (str_size > 50 AndAlso str_size <= 90) Then
                    e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, Me.comboAppointmentObject.ItemHeight * 2))
                ElseIf (str_size >= 90 AndAlso str_size <= 149) Then
                    e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, Me.comboAppointmentObject.ItemHeight * 3))

                Else
                    e.Graphics.DrawString(str, itemFont, Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, Me.comboAppointmentObject.ItemHeight * 4))
                End If
            End Using
        End If
    End Sub

    ''' <summary>Отрисовка комбо бокса(массив)</summary>
    Private Sub DrawItemComboAppointmentObject(sender As Object, e As System.Windows.Forms.MeasureItemEventArgs) Handles comboAppointmentObject.MeasureItem
        ' Runs only in OwnerDrawVariable mode and gives each entry the height that DrawItem fills:
        ' 15 px up to 50 characters, 30 px for 51–90, 45 px for 91–149, and 60 px beyond. For
        ' example, a 120-character building appointment gets 45 px, which is three 15-px lines.
        Dim str As String = Me.comboAppointmentObject.Items(e.Index).ToString()
        Dim str_size = str.Length
        If (str_size <= 50) Then
            e.ItemHeight = 15
        ElseIf (str_size > 50 AndAlso str_size <= 90) Then
            e.ItemHeight = 30
        ElseIf (str_size > 90 AndAlso str_size <= 149) Then
            e.ItemHeight = 45
        Else
            e.ItemHeight = 60
        End If
    End Sub

    ''' <summary>Событие смены типа объекта</summary>
    Private Sub comboNameObject_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comboNameObject.SelectedIndexChanged
        ' Must come before the AddRange calls, because MeasureItem is only raised for items added
        ' while variable owner-draw mode is active.
        Me.comboAppointmentObject.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        ' Index 0 to 3 selects the list for land plots, buildings, structures or premises; AddToKM
        ' maps the same indexes to system groups. Index -1 after a reset matches no case, so the
        ' previous list stays in place.
        Select Case comboNameObject.SelectedIndex
            Case 0
                ' Clearing before AddRange keeps lists from different types from piling up when
                ' the user switches type.
                Me.comboAppointmentObject.Items.Clear()
                Me.comboAppointmentObject.Items.AddRange(New Object() {"Земельный участок", "Земельный участок сельскохозяйственного назначения", "Земельный участок для ведения товарного сельского хозяйства", "Земельный участок для ведения подсобного сельского хозяйства", "Земельный участок для ведения сельского хозяйства в исследовательских целях", "Земельный участок для ведения сельского хозяйства в учебных целях",
                                                                       "Земельный участок для ведения крестьянского (фермерского) хозяйства", "Земельный участок для огородничества", "Земельный участок для сенокошения и выпаса скота", "Земельный участок под служебный надел", "Земельный участок для иных сельскохозяйственных целей", "Земельный участок для ведения личного подсобного хозяйства", "Земельный участок для садоводства", "Земельный участок для индивидуального садоводства", "Земельный участок для коллективного садоводства",
                                                                       "Земельный участок для дачного строительства", "Земельный участок для традиционных народных промыслов", "Земельный участок для ведения охотничьего хозяйства", "Земельный участок для разведения диких животных", "Земельный участок для рыбоводства", "Земельный участок для размещения объектов жилой застройки", "Земельный участок для размещения объектов многоквартирной жилой застройки",
                                                                       "Земельный участок для размещения объектов усадебной застройки", "Земельный участок для размещения объектов многоквартирной жилой застройки с объектами обслуживания", "Земельный участок для размещения объектов усадебной застройки (строительства и обслуживания жилого дома) с объектами обслуживания", "Земельный участок для размещения объектов улично-дорожной сети общего пользования",
                                                                       "Земельный участок для размещения объектов промышленности", "Земельный участок для размещения объектов горнодобывающей промышленности", "Земельный участок для размещения объектов обрабатывающей промышленности", "Земельный участок для размещения объектов транспорта", "Земельный участок для размещения объектов железнодорожного транспорта", "Земельный участок для размещения объектов автомобильного транспорта",
                                                                       "Земельный участок для размещения объектов городского электрического транспорта", "Земельный участок для размещения объектов трубопроводного транспорта", "Земельный участок для размещения объектов внутреннего водного транспорта", "Земельный участок для размещения объектов воздушного транспорта", "Земельный участок для размещения объектов связи", "Земельный участок для размещения объектов энергетики", "Земельный участок для размещения объектов обороны и государственной безопасности", "Земельный участок для размещения объектов иного назначения",
                                                                       "Земельный участок для размещения объектов административного назначения", "Земельный участок для размещения объектов финансового назначения", "Земельный участок для размещения объектов розничной торговли", "Земельный участок для размещения объектов по ремонту и обслуживанию автомобилей (в том числе автомобильных заправочных и газонаполнительных станций)", "Земельный участок для размещения автостоянок и гаражей", "Земельный участок для размещения объектов оптовой торговли, материально-технического и продовольственного снабжения, заготовок и сбыта продукции",
                                                                       "Земельный участок для размещения объектов общественного питания", "Земельный участок для размещения объектов гостиничного назначения",
                                                                       "Земельный участок для размещения объектов здравоохранения и предоставления социальных услуг", "Земельный участок для размещения объектов образования и воспитания", "Земельный участок для размещения объектов научного назначения и научного обслуживания", "Земельный участок для размещения объектов религиозного (культового) назначения", "Земельный участок для размещения мест погребения", "Земельный участок для размещения объектов физкультурно-оздоровительного и спортивного назначения", "Земельный участок для размещения объектов культурно-просветительного и зрелищного назначения", "Земельный участок для размещения объектов бытового обслуживания населения",
                                                                       "Земельный участок для размещения объектов коммунального хозяйства", "Земельный участок для размещения объектов экстерриториального назначения", "Земельный участок для размещения объектов гидрометеорологического назначения", "Земельный участок для размещения объектов неустановленного назначения", "Земельный участок природоохранного назначения", "Земельный участок оздоровительного назначения", "Земельный участок рекреационного назначения", "Земельный участок историко-культурного назначения", "Земельный участок лесохозяйственного назначения", "Земельный участок водохозяйственного назначения",
                                                                       "Земельный участок запаса", "Земельный участок неустановленного назначения"})
            Case 1
                Me.comboAppointmentObject.Items.Clear()
                Me.comboAppointmentObject.Items.AddRange(New Object() {"Здание", "Здание жилое", "Здание жилое общего назначения", "Здание многоквартирного жилого дома",
                                                                       "Здание блокированного жилого дома",
                                                                       "Здание одноквартирного жилого дома",
                                                                       "Здание жилое специального назначения", "Здание общежития", "Здание спального корпуса школ-интернатов, детских домов", "Здание дома для престарелых и инвалидов", "Памятник исторический, идентифицированный в основном как жилой дом", "Здание нежилое", "Здание специализированное сельскохозяйственного назначения", "Здание специализированное растениеводства", "Здание специализированное животноводства",
                                                                       "Здание специализированное лесохозяйственного назначения", "Здание специализированное для рыбоводства", "Здание специализированное горнодобывающей промышленности", "Здание специализированное для добычи и переработки торфа", "Здание специализированное для добычи нефти и газа", "Здание горнодобывающей промышленности иного назначения", "Здание специализированное обрабатывающей промышленности", "Здание специализированное для производства продуктов питания, включая напитки, и табака",
                                                                       "Здание специализированное для производства текстильных, швейных и кожаных изделий", "Здание специализированное для обработки древесины и производства изделий из дерева, включая мебель", "Здание специализированное для переработки нефти и газа, производства химических веществ, резиновых и пластмассовых изделий, прочих неметаллических минеральных продуктов", "Здание специализированное для производства строительных материалов", "Здание специализированное для металлургического производства и металлообработки", "Здание специализированное для производства машин и оборудования (машиностроения)", "Здание специализированное для производства электротехнического, электронного и оптического оборудования",
                                                                       "Здание специализированное для производства транспортных средств и оборудования", "Здание обрабатывающей промышленности иного назначения", "Здание специализированное транспорта", "Здание специализированное железнодорожного транспорта", "Здание специализированное автомобильного транспорта", "Здание специализированное городского электрического транспорта", "Здание специализированное трубопроводного транспорта", "Здание специализированное внутреннего водного транспорта", "Здание специализированное воздушного транспорта", "Здание специализированное связи", "Здание специализированное энергетики", "Здание специализированное иного назначения",
                                                                       "Здание специализированное для ремонта и технического обслуживания автомобилей (в том числе автомобильные заправочные и газонаполнительные станции)", "Здание специализированное организаций оптовой торговли, материально-технического снабжения и сбыта продукции", "Здание специализированное розничной торговли", "Здание гостиниц, мотелей, кемпингов", "Здание специализированное здравоохранения и предоставления социальных услуг", "Здание специализированное лечебно-санитарного назначения (морг)", "Здание специализированное для общественного питания", "Здание специализированное складов, торговых баз, баз материально-технического снабжения, хранилищ", "Здание специализированное научно-исследовательских, проектных, конструкторских организаций, информационных центров, общественных организаций и государственных архивов",
                                                                       "Здание административно-хозяйственное", "Здание специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Здание специализированное для размещения представительств иностранных государств", "Здание специализированное финансового назначения", "Здание специализированное для образования и воспитания",
                                                                       "Здание специализированное для лечебно-профилактических и санаторно-курортных целей", "Здание специализированное коммунального хозяйства", "Здание специализированное культурно-просветительного и зрелищного назначения", "Здание специализированное религиозного (культового) назначения", "Здание специализированное для ритуально-похоронного обслуживания", "Здание специализированное физкультурно-оздоровительного и спортивного назначения", "Здание специализированное для бытового обслуживания населения", "Здание специализированное для оказания ветеринарных услуг",
                                                                       "Здание специализированное для размещения подразделений по чрезвычайным ситуациям", "Здание специализированное для организации азартных игр", "Здание многофункциональное", "Памятник исторический, идентифицированный в основном как нежилой дом",
                                                                       "Садовый, дачный домик (дача)", "Здание неустановленного назначения"})
            Case 2
                Me.comboAppointmentObject.Items.Clear()
                Me.comboAppointmentObject.Items.AddRange(New Object() {"Сооружение", "Сооружение специализированное сельскохозяйственного назначения", "Сооружение специализированное лесохозяйственного назначения", "Сооружение специализированное для рыбоводства", "Сооружение специализированное горнодобывающей промышленности",
                                                                       "Сооружение специализированное обрабатывающей промышленности", "Сооружение специализированное транспорта", "Сооружение специализированное железнодорожного транспорта", "Сооружение специализированное автомобильного транспорта и автодорожного хозяйства", "Сооружение специализированное городского электрического транспорта", "Сооружение специализированное трубопроводного транспорта", "Сооружение специализированное внутреннего водного транспорта", "Сооружение специализированное воздушного транспорта",
                                                                       "Сооружение специализированное связи", "Сооружение специализированное энергетики", "Сооружение специализированное водохозяйственного назначения", "Сооружение специализированное коммунального хозяйства", "Сооружение специализированное складов, хранилищ", "Сооружение специализированное природоохранного назначения", "Сооружение специализированное оздоровительного назначения", "Сооружение специализированное рекреационного назначения", "Сооружение специализированное историко-культурного назначения", "Сооружение специализированное для культурно-просветительного и зрелищного назначения",
                                                                       "Сооружение специализированное религиозного (культового) назначения", "Сооружение специализированное физкультурно-оздоровительного и спортивного назначения", "Сооружение специализированное научного назначения", "Сооружение специализированное геодезического назначения", "Сооружение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Сооружение специализированное для размещения подразделений по чрезвычайным ситуациям",
                                                                       "Сооружение специализированное гражданской обороны", "Сооружение многофункциональное", "Сооружение неустановленного назначения"})
            Case 3
                Me.comboAppointmentObject.Items.Clear()
                Me.comboAppointmentObject.Items.AddRange(New Object() {"Изолированное помещение", "Помещение, относящееся к жилищному фонду", "Квартира", "Секция (ячейка жилая) общежития", "Жилая комната", "Вспомогательное помещение жилого дома",
                                                                       "Специальное жилое помещение", "Помещение, не относящееся к жилищному фонду", "Производственное помещение", "Административное помещение", "Торговое помещение", "Административно-торговое помещение", "Складское помещение", "Помещение образовательного, воспитательного и научного назначения",
                                                                       "Помещение санитарно-бытового назначения", "Помещение здравоохранения", "Помещение общественного питания", "Помещение коммунального хозяйства",
                                                                       "Помещение для оказания ветеринарных услуг", "Помещение культурно-просветительного и зрелищного назначения", "Помещение физкультурно-оздоровительного и спортивного назначения", "Помещение транспортного назначения",
                                                                       "Вспомогательное (подсобное) помещение, не относящееся к жилищному фонду", "Помещение связи", "Помещение для размещения представительств иностранных государств", "Помещение финансового назначения",
                                                                       "Помещение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Помещение для ритуально-похоронного обслуживания", "Помещение бытового обслуживания населения", "Помещение для размещения подразделений по чрезвычайным ситуациям", "Помещение гражданской обороны",
                                                                       "Помещение для организации азартных игр", "Помещение многофункциональное", "Машино-место", "Помещение неустановленного назначения"})
        End Select
        ' Reruns the checks after the type changes; the return value is not used here, since
        ' validateData sets the buttons on comboNameObject.TextChanged.
        Validate()

    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Passes only when an object type is chosen, at least one of address and cadastral number is
    ''' filled, and the area passes ValidateDouble. The result of the last check run is reported
    ''' through Validated.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim validationContext As New ValidationContext(tipValidation)
        ' The type check feeds pvNameObject.ControlValidate as well as the shared context.
        pvNameObject.ControlValidate(validationContext.ValidateRequired(Me.comboNameObject, -1, False))
        ' Address and cadastral number are alternatives. If both are empty, both are flagged. If
        ' the address is filled, only it is checked and the cadastral field is marked valid even
        ' when empty. If only the cadastral number is filled, the address is marked valid. For
        ' example, address "ул. Мира, 1" with no number takes the second branch.
        If Me.txtAddress.Text.Equals(String.Empty) AndAlso Me.txtKadastrNumber.Text.Equals(String.Empty) Then
            validationContext.ValidateRequired(Me.txtAddress, -1, False)
            validationContext.ValidateRequired(Me.txtKadastrNumber, -1, False)
        ElseIf Not Me.txtAddress.Text.Equals(String.Empty) Then
            validationContext.ValidateRequired(Me.txtAddress, -1, False)
            validationContext.MarkValid(Me.txtKadastrNumber)
        ElseIf Not Me.txtKadastrNumber.Text.Equals(String.Empty) Then
            validationContext.ValidateRequired(Me.txtKadastrNumber, -1, False)
            validationContext.MarkValid(Me.txtAddress)
        End If
        ' The bounds span the whole Double range, so any value ValidateDouble can parse is
        ' accepted; AddToKM relies on this before calling CDbl.
        validationContext.ValidateDouble(Me.txtSquareObject, Double.MinValue, Double.MaxValue)
        Return validationContext.Validated
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Writes the entry as an item-list row in the system group that matches the chosen type, after
    ''' asking the user when that group already holds the same cadastral number.
    ''' </summary>
    Private Sub AddToKM()

        ' Resets both outputs first so that a declined duplicate leaves _itemIdNew empty and
        ' btnAddObject_Click does not open an edit form for an earlier row.
        flagObjectCreate = True
        _itemIdNew = Guid.Empty

        ' Used only to read back the JSON of existing rows for the duplicate check; the new row's
        ' JSON is produced by StringHelpers.ToJsonString.
        Dim javascript = New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim index = comboNameObject.SelectedIndex
        ' Type index to system group: 0 lands, 1 buildings, 2 structures, 3 separate premises.
        ' Index -1 matches no case and leaves _credentialNumber unchanged, but Validate requires a
        ' type, so the buttons are disabled then.
        Select Case index
            Case 0
                _credentialNumber = DBCommon.GetGuid(DBCommon.SystemItemGroups.LANDS)
            Case 1
                _credentialNumber = DBCommon.GetGuid(DBCommon.SystemItemGroups.BUILDINGS)
            Case 2
                _credentialNumber = DBCommon.GetGuid(DBCommon.SystemItemGroups.CONSTRUCT)
            Case 3
                _credentialNumber = DBCommon.GetGuid(DBCommon.SystemItemGroups.SEPARATE)
        End Select
        ' Loads every item of this procedure in the chosen group; only rows with a json value take
        ' part in the comparison.
        Dim _d = ItemListBO.GetByGroup(_manprocId, _credentialNumber)
        For Each item In _d.ItemList
            If (Not item.IsjsonNull) Then
                ' Rows whose JSON lacks a cadastral number deserialize with KadastrNumber Nothing
                ' and are skipped by the next test.
                Dim immovItem = javascript.Deserialize(Of RealEstateInfo)(item.json)
                If (Not immovItem Is Nothing AndAlso Not immovItem.KadastrNumber Is Nothing AndAlso txtKadastrNumber.Text <> String.Empty) Then
                    ' An empty number is not compared, so no prompt appears for it.
                    If (txtKadastrNumber.Text.Equals(immovItem.KadastrNumber)) Then
                        ' The user's answer becomes flagObjectCreate, and Exit For means only the
                        ' first matching row triggers a prompt. A negative answer skips row
                        ' creation and keeps the form's fields for editing.
                        flagObjectCreate = Alert.YesNo(Me, $"Объект с кадастровым номером: {txtKadastrNumber.Text} в группе {comboNameObject.SelectedItem.ToString()} уже существует. Добавить объект в КМ?")
                        Exit For
                    End If
                End If
            End If
        Next

        If (flagObjectCreate = True) Then
            ' _realEstateInfo is reused for every entry of this form. Appointment and SquareObject
            ' are cleared when absent, so the JSON does not keep the previous entry's
            ' values.
            _realEstateInfo.Address = txtAddress.Text
            If (comboAppointmentObject.SelectedIndex <> -1) Then
                _realEstateInfo.Appointment = comboAppointmentObject.SelectedItem.ToString()
            Else
                _realEstateInfo.Appointment = Nothing
            End If
            _realEstateInfo.KadastrNumber = txtKadastrNumber.Text
            If Not txtSquareObject.Text.Equals(String.Empty) Then
                ' CDbl converts the text that Validate already accepted as a double; an empty
                ' field stores Nothing.
                _realEstateInfo.SquareObject = CDbl(txtSquareObject.Text)
            Else
                _realEstateInfo.SquareObject = Nothing
            End If
            ' Double quotes in the extra information become apostrophes in the JSON copy only; the
            ' comment column below keeps the text unchanged.
            _realEstateInfo.Info = Replace(txtInfo.Text, Chr(34), Chr(39))
            Dim jsonItem As String = StringHelpers.ToJsonString(_realEstateInfo)
            ' A fresh id is assigned only here, so a non-empty _itemIdNew after the call means a
            ' row was built.
            _itemIdNew = Guid.NewGuid()
            Dim ds = New ItemListDS
            ' The row is created with placeholder keys and attached to the table, then its columns
            ' are filled through SetDbValue. The Empty group_id here is replaced by the chosen
            ' group below.
            Dim drNew = ItemListBO.NewItemListRow(ds)
            drNew.item_id = _itemIdNew
            drNew.manproc_id = _manprocId
            drNew.group_id = Guid.Empty
            ds.ItemList.AddItemListRow(drNew)
            DBCommon.SetDbValue(drNew, "manproc_id", Util.FormatGuid(_manprocId), DBCommon.DBTypeEnum.DB_GUID)
            ' Numbering continues after the procedure's highest item number; for example, a last
            ' number of 7 gives the new row 8.
            DBCommon.SetDbValue(drNew, "item_number", CStr(ItemListBO.GetLastNumber(_manprocId, Nothing) + 1), DBCommon.DBTypeEnum.DB_LONG)
            DBCommon.SetDbValue(drNew, "group_id", Util.FormatGuid(_credentialNumber), DBCommon.DBTypeEnum.DB_GUID)
            DBCommon.SetDbValue(drNew, "g_name", comboNameObject.SelectedItem.ToString(), DBCommon.DBTypeEnum.DB_STRING)
            DBCommon.SetDbValue(drNew, "name", txtNameNewObject.Text, DBCommon.DBTypeEnum.DB_STRING)
            ' All price and sum columns start at zero; the user fills them later in ItemEditForm
            ' when saving through btnAddObject.
            DBCommon.SetDbValue(drNew, "price_balance", CStr(0), DBCommon.DBTypeEnum.DB_CURRENCY)
            DBCommon.SetDbValue(drNew, "price_permanent", CStr(0), DBCommon.DBTypeEnum.DB_CURRENCY)
            DBCommon.SetDbValue(drNew, "price_estimation", CStr(0), DBCommon.DBTypeEnum.DB_CURRENCY)
            DBCommon.SetDbValue(drNew, "price_sold", "0", DBCommon.DBTypeEnum.DB_CURRENCY)
            DBCommon.SetDbValue(drNew, "json", jsonItem, DBCommon.DBTypeEnum.DB_STRING)
            ' The comment column stays empty when there is no extra information; otherwise it
            ' holds the info text after a fixed label.
            Dim comment = String.Empty
            If (Not txtInfo.Text.Equals(String.Empty)) Then
                comment += "Дополнительная информация: " + txtInfo.Text
            End If
            DBCommon.SetDbValue(drNew, "comment", comment, DBCommon.DBTypeEnum.DB_STRING)
            DBCommon.SetDbValue(drNew, "item_sum", CStr(0), DBCommon.DBTypeEnum.DB_CURRENCY)
            DBCommon.SetDbValue(drNew, "tag", CStr(0), DBCommon.DBTypeEnum.DB_LONG)

            ' Persists the single new row in the dataset; nothing is written before this call.
            ItemListBO.Create(ds, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Maps the form onto an ImmovableItem for the physical-debtor path. ItemType "0", "1" or "2"
    ''' is chosen by exact comparison of the type combo's text with the listed literals, and any
    ''' other text gets "4". Only the land-plot case keeps the type text as Name and puts the
    ''' appointment into Category. Every other case uses the appointment as Name and leaves Category
    ''' empty.
    ''' </summary>
    Private Function ImmovableObject() As ImmovableItem

        Dim immovableItem = New ImmovableItem()

        Dim objectType As String = "0"
        Dim objectName As String = String.Empty
        Dim objectSubType As String = String.Empty
        Dim objectBkn As String = String.Empty
        ' Requires a selected type, which Validate enforces before either button is enabled.
        Dim objectItem As String = comboNameObject.SelectedItem.ToString()
        Select Case objectItem
            Case "Земельный участок"
                objectType = "0"
                objectName = comboNameObject.SelectedItem.ToString()
                If comboAppointmentObject.SelectedIndex > -1 Then
                    objectSubType = comboAppointmentObject.SelectedItem.ToString()
                End If
            Case "Изолированное помещение", "Квартира"
                objectType = "2"
                If comboAppointmentObject.SelectedIndex > -1 Then
                    objectName = comboAppointmentObject.SelectedItem.ToString()
                End If
            Case "Здания", "Здание", "Здание жилое", "Здание жилое общего назначения", "Здание многоквартирного жилого дома", "Здание блокированного жилого дома", "Здание одноквартирного жилого дома", "Здание жилое специального назначения", "Здание общежития"
                objectType = "1"
                If comboAppointmentObject.SelectedIndex > -1 Then
                    objectName = comboAppointmentObject.SelectedItem.ToString()
                End If
            Case Else
                objectType = "4"
                If comboAppointmentObject.SelectedIndex > -1 Then
                    objectName = comboAppointmentObject.SelectedItem.ToString()
                End If
        End Select

        immovableItem.ItemType = objectType
        immovableItem.Address.FullAddress = txtAddress.Text
        immovableItem.Name = objectName
        immovableItem.Description = txtInfo.Text
        immovableItem.Category = objectSubType
        immovableItem.CadastralNumber = txtKadastrNumber.Text
        ' Area is passed as the raw text, unlike AddToKM, which converts it to Double.
        immovableItem.Area = txtSquareObject.Text
        ' Both report fields receive the description from txtNameNewObject, whether it was
        ' generated or typed.
        immovableItem.ReportString = txtNameNewObject.Text
        immovableItem.InventoryReport = txtNameNewObject.Text

        Return immovableItem
    End Function

    'если не ИП то просто загоним в конкурсную массу
    Private Sub btnToNext_Click(sender As System.Object, e As System.EventArgs) Handles btnToNext.Click

        ' Walks from procedure to debtor id to debtor row and takes the first row at each step.
        ' The physical-debtor branch saves through the personal-property controller; any other
        ' debtor goes through AddToKM.
        If DeptorBO.IsPhysical(DeptorBO.GetById(ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0).deptor_id).Deptor(0)) Then

            Dim immovItemNew = ImmovableObject()
            ' A new controller is built for each save on the shared connection.
            Dim personalPropertyController As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection)

            personalPropertyController.CreateImmovableObject(_manprocId, immovItemNew)

        Else

            AddToKM()

        End If

        ' Clears the form for the next entry unless a duplicate was declined. _isTextFromKey is
        ' restored first, so the description is generated again for the next object. Each cleared
        ' field fires validateData, which disables both buttons again.
        If (flagObjectCreate = True) Then
            _isTextFromKey = True
            txtSquareObject.Text = ""
            txtAddress.Text = ""
            txtInfo.Text = ""
            txtKadastrNumber.Text = ""
            txtNameNewObject.Text = ""
            comboAppointmentObject.SelectedIndex = -1
            ' Setting index -1 fires comboNameObject_SelectedIndexChanged, which matches no case,
            ' so the appointment list keeps its items.
            comboNameObject.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' CType requires the base controller singleton to be a MainMenuController at run time; the
    ''' shared state object is read from it.
    ''' </summary>
    Private ReadOnly Property ControllerState() As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property


    ''' <summary>
    ''' Reads the section through ControllerState, so the value comes from the shared state at call
    ''' time.
    ''' </summary>
    Private ReadOnly Property CurrentSection() As String
        Get

            Return ControllerState.CurrentSection

        End Get
    End Property

    ''' <summary>
    ''' Обработчик кнопки записи и добавления объекта в конкурсную массу
    ''' </summary>
    ''' <param name="sender">Элемент управления являющийся инициатором события</param>
    ''' <param name="e">Объект класса EventArgs содержащий данные о событии</param>
    Private Sub btnAddObject_Click(sender As System.Object, e As System.EventArgs) Handles btnAddObject.Click

        ' Same debtor test as btnToNext_Click; a physical debtor's object goes to the
        ' personal-property controller, and the form then closes.
        If DeptorBO.IsPhysical(DeptorBO.GetById(ManagerProcedureBO.GetByManProcId(_manprocId).ManagerProcedure(0).deptor_id).Deptor(0)) Then

            Dim immovItemNew = ImmovableObject()
            Dim personalPropertyController As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection)
            personalPropertyController.CreateImmovableObject(_manprocId, immovItemNew)

            ' The form is hidden and closed before the navigation commands run.
            Visible = False
            Close()

            ' Switches to the main section, then to the personal item list, and records that
            ' section in the shared state before the refresh test.
            GARTAROBaseController.Instance.DoCommand("MassaSection")

            GARTAROBaseController.Instance.DoCommand("PersonalItemList")
            ControllerState.CurrentSection = "PersonalItemList"

            If CurrentSection = "PersonalItemList" Then
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If
        Else

            ' Any other debtor: the item-list row is written by AddToKM, and the edit form opens
            ' only if a row was actually created.
            AddToKM()

            ' _itemIdNew is cleared at the start of AddToKM and only assigned when a row is
            ' created. _credentialNumber stays Empty until a group has been
            ' chosen.
            If (_itemIdNew <> Guid.Empty AndAlso _credentialNumber <> Guid.Empty) Then

                ' The form is hidden while the modal edit dialog is up, so only the dialog is
                ' visible.
                Visible = False


                ' Opens the editor for the row just inserted, in its group and procedure, so the
                ' user can complete the zero-valued fields.
                Dim frm As ItemEditForm = New ItemEditForm(_itemIdNew, _credentialNumber, _manprocId, Nothing, False, False)
                ' ShowDialog blocks until the editor closes; the confirmation and the Close below
                ' run only after that.
                frm.ShowDialog(Me)

                ' The message names the type's group, taken from the type combo's text.
                Alert.Info(Me, "Объект добавлен в группу """ + comboNameObject.SelectedItem.ToString() + """ раздела ""Конкурсная масса""")

                Close()

                ' The list is refreshed only when the active section is the one that displays the
                ' group the row went into.
                If CurrentSection = "MassaSection" Then
                    GARTAROBaseController.Instance.DoCommand("Refresh")
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Only the main-row digit keys and the letter keys A–Z mark the description as typed by hand.
    ''' Backspace, Delete, Space, punctuation and numpad digits leave the flag True, so edits made
    ''' with only those keys are overwritten by the next field change.
    ''' </summary>
    Private Sub txtNameNewObject_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNameNewObject.KeyDown
        Dim key_value As Integer = CType(e.KeyCode, Integer)
        If ((key_value >= CType(Keys.D0, Integer) AndAlso key_value <= CType(Keys.D9, Integer)) OrElse (key_value >= CType(Keys.A, Integer) AndAlso key_value <= CType(Keys.Z, Integer))) Then
            ' btnToNext sets the flag back to True when it clears the fields, so the description
            ' stays manual only until the next entry.
            _isTextFromKey = False
        End If


    End Sub

    ''' <summary>
    ''' Builds the description from the current fields as "[appointment or type] к/н [number], пл.
    ''' [area] кв. м., [join phrase] [address]", skipping empty parts. The join phrase takes the
    ''' masculine, feminine, neuter or plural form to agree with the object noun. For example,
    ''' appointment "Квартира", number "50:01:123", area "45.5" and address "ул. Мира, 1" give
    ''' "Квартира к/н 50:01:123, пл. 45.5 кв. м., находящаяся по адресу: ул. Мира, 1" when the type
    ''' text starts with neither "Здания" nor "Сооружения".
    ''' </summary>
    Private Sub UpdateNameNewObject(sender As System.Object, e As System.EventArgs) Handles txtKadastrNumber.TextChanged, txtSquareObject.TextChanged, comboNameObject.SelectedValueChanged, comboAppointmentObject.SelectedValueChanged, txtAddress.TextChanged
        If (_isTextFromKey) Then
            ' Despite its name, this variable accumulates the whole description, starting with the
            ' object noun.
            Dim CadastrNum_str = String.Empty
            Dim JoinType_str = "находящееся по адресу: "
            ' The appointment is preferred as the leading noun because it is more specific; the
            ' type text is used only when no appointment is chosen.
            If (comboAppointmentObject.SelectedIndex <> -1) Then
                CadastrNum_str = comboAppointmentObject.SelectedItem.ToString()
            Else
                If (comboNameObject.SelectedIndex <> -1) Then
                    CadastrNum_str = comboNameObject.SelectedItem.ToString()
                End If
            End If
            'Проверка типа объекта для заполнения 
            If ((comboNameObject.SelectedIndex <> -1 AndAlso comboNameObject.SelectedItem.ToString().StartsWith("Земельный участок")) OrElse (comboAppointmentObject.SelectedIndex <> -1 AndAlso (comboAppointmentObject.SelectedItem.ToString().IndexOf("Памятник") > -1 OrElse comboAppointmentObject.SelectedItem.ToString().IndexOf("домик") > -1))) Then
                ' Land plots, and appointments containing "Памятник" or "домик", take the
                ' masculine form.
                JoinType_str = "находящийся по адресу: "
            Else
                If (comboNameObject.SelectedIndex <> -1) Then
                    ' Tests the type combo's text. For types starting with "Здания" or
                    ' "Сооружения", a chosen appointment is singular and takes the neuter form,
                    ' while no appointment means the plural form.
                    If (comboNameObject.SelectedItem.ToString().StartsWith("Здания") OrElse comboNameObject.SelectedItem.ToString().StartsWith("Сооружения")) Then
                        If (comboAppointmentObject.SelectedIndex <> -1) Then
                            JoinType_str = "находящееся по адресу: "
                        Else
                            JoinType_str = "находящиеся по адресу: "
                        End If

                        ' Skips the feminine check and the neuter fallback so the form chosen
                        ' above is kept.
                        GoTo ExitFrom
                    End If
                End If

                If (comboAppointmentObject.SelectedIndex <> -1) Then
                    ' Apartments, hostel sections and rooms are feminine nouns, so they take the
                    ' feminine join phrase.
                    If (comboAppointmentObject.SelectedItem.ToString().IndexOf("Квартира") > -1 OrElse comboAppointmentObject.SelectedItem.ToString().IndexOf("Секция") > -1 OrElse comboAppointmentObject.SelectedItem.ToString().IndexOf("комната") > -1) Then
                        JoinType_str = "находящаяся по адресу: "
                        GoTo ExitFrom
                    End If
                End If

                ' Every case not matched above falls back to the neuter form.
                JoinType_str = "находящееся по адресу: "
            End If

ExitFrom:
            ' The cadastral prefix is lower case when it follows a noun and capitalised when it
            ' opens the text; for example, with no type and number "123" the text starts "К/н
            ' 123".
            If (txtKadastrNumber.Text <> String.Empty) Then
                If (CadastrNum_str <> String.Empty) Then
                    CadastrNum_str += " к/н "

                Else
                    CadastrNum_str = "К/н "
                End If

                CadastrNum_str += txtKadastrNumber.Text
            End If

            ' Whitespace-only area text is ignored; otherwise the untrimmed text is inserted, with
            ' a comma only when something precedes it.
            If (txtSquareObject.Text <> String.Empty) Then
                If (txtSquareObject.Text.Trim().Length > 0) Then
                    If (CadastrNum_str <> String.Empty) Then
                        CadastrNum_str += ", пл. " & txtSquareObject.Text & " кв. м."
                    Else
                        CadastrNum_str += "Пл. " & txtSquareObject.Text & " кв. м."
                    End If
                End If

            End If

            ' The address follows the same rule as the area: whitespace-only text is skipped, and
            ' a comma separates it from anything before it.
            If (txtAddress.Text <> String.Empty) Then
                If (txtAddress.Text.Trim().Length > 0) Then
                    If (CadastrNum_str <> String.Empty) Then
                        CadastrNum_str += ", " & JoinType_str & txtAddress.Text
                    Else
                        ' With nothing before the address, only the first letter of the join
                        ' phrase is capitalised. The result is "Находящееся по адресу: " followed by the
                        ' address.
                        CadastrNum_str += Char.ToUpper(JoinType_str(0)) & JoinType_str.Substring(1) & txtAddress.Text
                    End If
                End If

            End If

            ' Setting Text from code raises no KeyDown, so _isTextFromKey stays True and later
            ' field changes keep rewriting the description.
            txtNameNewObject.Text = CadastrNum_str
        End If

    End Sub

#End Region

End Class
End Namespace
