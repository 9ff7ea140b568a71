' Drives the settlement search as a user would. The AddressPicker button opens FormFindSettlement,
' and a polling timer selects a listed row and raises the list's double click. The picker is then
' expected to hold the chosen city, region, post index and phone code and to have raised
' CitySelected. FindByName with a name that matches nothing returns 0 without opening the window.
' Each test ends by closing the settlement database connection.
Imports System.Reflection
Imports GALRIRIX.GARTARO.Settlements

''' <summary>016's search of a settlement over the tables of 009's sql/settlements.sql.</summary>
Public Class SettlementLookupTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>Picks the row of that text in the search window once it is open, as a double click does.</summary>
    Private Shared Function PickWhenListed(ByVal text As String) As Timer
        ' A Windows Forms timer ticks on the UI thread through its message loop, so it can act
        ' while the button's click is still running the search window.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim found = Application.OpenForms.OfType(Of FormFindSettlement)().FirstOrDefault()
                ' The window is not open yet, so the timer waits for the next tick.
                If found Is Nothing Then Return
                ' The timer stops before picking, so no later tick picks a second time.
                timer.Stop()
                Dim list = found.Controls.OfType(Of ListView)().Single()
                ' First throws if no row has exactly this text.
                list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Selected = True
                ' OnDoubleClick is protected on Control, so it is reached by reflection on the
                ' instance to raise the list's DoubleClick.
                GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {EventArgs.Empty})
            End Sub
        timer.Start()
        Return timer
    End Function

    <Fact>
    Public Sub ACityChosenInTheSearchFillsTheAddress()
        Using form As New Form()
            Dim picker As New AddressPicker()
            Dim selected = False
            AddHandler picker.CitySelected, Sub() selected = True
            form.Controls.Add(picker)
            form.Show()
            ' The partial text is what the search starts from.
            picker.City = "Завьял"

            Using timer = PickWhenListed("село Завьялово")
                ' The picker must hold exactly one Button. The asserts after this block expect the
                ' pick to have happened during the click.
                picker.Controls.OfType(Of Button)().Single().PerformClick()
            End Using

            Assert.True(selected)
            Assert.Equal("село Завьялово", picker.City)
            Assert.Equal("Удмуртская Республика, Завьяловский район", picker.AddressRegion)
            Assert.Equal("427000", picker.PostIndex)
            Assert.Equal("3412", picker.PhoneCode)
        End Using
        ' The settlement database connection is closed once the form is disposed.
        Settlement.CloseDatabaseConnection()
    End Sub

    <Fact>
    Public Sub ANameNoSettlementBearsGivesZeroWithoutAWindow()
        Using box As New TextBox()
            ' Zero means nothing matched. The call is expected to return without showing a window.
            Assert.Equal(0L, Settlement.FindByName(box, "Несуществующий пункт"))
        End Using
        Settlement.CloseDatabaseConnection()
    End Sub

End Class
