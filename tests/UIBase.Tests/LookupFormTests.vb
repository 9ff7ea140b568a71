Imports System.Threading
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup

' Runs against the PostgreSQL of scripts/db.sh with the default settings (localhost, gartaro).
Public Class LookupFormTests

    ''' <summary>The contacts of the card index, read through the data layer as a lookup filter reads them.</summary>
    Private Class ContactsFilter
        Inherits LookupFilter

        Public Sub New()
            Title = "Все контрагенты"
            Columns = {New ColumnInfo("lastname", "Наименование", 300, True), New ColumnInfo("inn", "ИНН", 100, True)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            Return ContactBO.GetAll(Nothing).Contact
        End Function
    End Class

    Public Sub New()
        Settings.SettingsFileName = IO.Path.Combine(IO.Path.GetTempPath(), "gartaro-tests-" & Guid.NewGuid().ToString() & ".config")
    End Sub

    ''' <summary>
    ''' The lookup opened on the contacts filter loads them from the database; text typed into its
    ''' search box leaves in the grid only the contacts that hold it.
    ''' </summary>
    <Fact>
    Public Sub TypedTextFindsTheContactFromTheDatabase()
        Dim ds As New ContactDS()
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 10)
        Dim row = ContactBO.NewContactRow(ds)
        ds.Contact.AddContactRow(row)
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)
        row.lastname = "Банк Лукап " & mark
        Dim id = ContactBO.Create(ds)
        Try
            Using form As New FormLookup(New LookupSettings("Выбор контрагента", {New ContactsFilter()}, TypeLookup.Lookup) With {.IsUnderTesting = True})
                form.Show()
                form.SetSearchText(mark.ToUpper())
                Dim found = WaitForRows(form)
                Assert.Equal({"Банк Лукап " & mark}, found)
            End Using
        Finally
            ContactBO.Delete(id)
        End Try
    End Sub

    Private Shared Function WaitForRows(form As FormLookup) As String()
        Dim until = DateTime.Now.AddSeconds(20)
        Dim rows As String() = {}
        While DateTime.Now < until
            System.Windows.Forms.Application.DoEvents()
            rows = form.GetTextInGrid().Where(Function(t) t <> "").ToArray()
            If rows.Length > 0 Then Return rows
            Thread.Sleep(50)
        End While
        Return rows
    End Function

End Class
