Imports GALRIRIX.GARTARO.Model.Procedures

''' <summary>
''' The list of a procedure's measures (the procedure card's measures tab). The card owns the
''' measures (a BindingSource of MeasureInfo); the list shows them and raises an event per command.
''' Measures taken from document records (ИзДелопроизводства) carry an outgoing letter and its
''' incoming replies, which the mail events open by id.
''' </summary>
Partial Public Class UCMeasureList

    Public Event NewMeasureEvent()
    Public Event EditMeasureEvent(ByVal measure As MeasureInfo)
    Public Event DeleteMeasureEvent(ByVal measure As MeasureInfo)
    ''' <summary>
    ''' Raised with a copy of the selected measure, already added to the list; a copy the card
    ''' doesn't save (it redraws the list after a save) is taken out again.
    ''' </summary>
    Public Event CloneMeasureEvent(ByVal measure As MeasureInfo)
    ''' <summary>The outgoing letter of a document measure (its IDИсходящего).</summary>
    Public Event OpenMailOutPropsEvent(ByVal mailOutId As Guid)
    ''' <summary>A new incoming reply to the outgoing letter (its IDИсходящего).</summary>
    Public Event OpenNewMailInFormEvent(ByVal mailOutId As Guid)
    ''' <summary>An incoming reply (its IDВходящего).</summary>
    Public Event OpenMailInPropsEvent(ByVal mailInId As Guid)

    Private m_measures As BindingSource
    Private m_listUpdated As Boolean

    Public Sub Init(ByVal measures As BindingSource)
        UpdateMeasureList(measures)
    End Sub

    Public Sub UpdateMeasureList(ByVal measures As BindingSource)
        m_measures = measures
        m_listUpdated = True
        grdMeasures.ItemsSource = Nothing
        grdMeasures.ItemsSource = measures
    End Sub

    Public Sub SetFocusForLoading()
        grdMeasures.Focus()
    End Sub

    Public Sub RemoveAllHandlers()
        NewMeasureEventEvent = Nothing
        EditMeasureEventEvent = Nothing
        DeleteMeasureEventEvent = Nothing
        CloneMeasureEventEvent = Nothing
        OpenMailOutPropsEventEvent = Nothing
        OpenNewMailInFormEventEvent = Nothing
        OpenMailInPropsEventEvent = Nothing
    End Sub

    Private ReadOnly Property SelectedMeasure As MeasureInfo
        Get
            Return TryCast(grdMeasures.SelectedItem, MeasureInfo)
        End Get
    End Property

    Private Sub btnNew_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent NewMeasureEvent()
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SelectedMeasure IsNot Nothing Then RaiseEvent EditMeasureEvent(SelectedMeasure)
    End Sub

    Private Sub btnClone_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim measure = SelectedMeasure
        If measure Is Nothing OrElse measure.ИзДелопроизводства Then Return
        Dim copy As New MeasureInfo With {.ВидМеры = measure.ВидМеры, .ПринятаяМера = measure.ПринятаяМера,
            .ДатаПринятойМеры = measure.ДатаПринятойМеры, .Результат = measure.Результат}
        m_measures.Add(copy)
        m_listUpdated = False
        RaiseEvent CloneMeasureEvent(copy)
        If Not m_listUpdated Then m_measures.Remove(copy)
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SelectedMeasure IsNot Nothing Then RaiseEvent DeleteMeasureEvent(SelectedMeasure)
    End Sub

    Private Sub btnMailOut_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SelectedMeasure IsNot Nothing AndAlso SelectedMeasure.IDИсходящего <> Guid.Empty Then RaiseEvent OpenMailOutPropsEvent(SelectedMeasure.IDИсходящего)
    End Sub

    Private Sub btnNewMailIn_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SelectedMeasure IsNot Nothing AndAlso SelectedMeasure.IDИсходящего <> Guid.Empty Then RaiseEvent OpenNewMailInFormEvent(SelectedMeasure.IDИсходящего)
    End Sub

    Private Sub lstMailIn_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim reply = TryCast(lstMailIn.SelectedItem, MeasureMailReply)
        If reply IsNot Nothing Then RaiseEvent OpenMailInPropsEvent(reply.IDВходящего)
    End Sub
End Class
