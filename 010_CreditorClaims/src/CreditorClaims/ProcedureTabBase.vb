' Serves as the base for the procedure property tabs, keeping the parent form and the procedure,
' debtor and manager rows passed to the constructor and exposing them read-only to subclasses. Its
' helpers turn DataRow columns into display values. On a null row, a DBNull value or a swallowed
' exception they fall back to an empty string, False or an empty ManProcContact, so tab code can
' copy columns without its own checks. Contact lookups go through ContactBO.GetById and prefer the
' short name over the full name.
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
Public MustInherit Class ProcedureTabBase
    Private ReadOnly _parent As Form
    Private ReadOnly _ManProc As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private ReadOnly _debtor As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow
    Private ReadOnly _manager As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow

    Protected ReadOnly Property ManProc As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
        Get
            Return _ManProc
        End Get
    End Property

    Protected ReadOnly Property Debtor As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow
        Get
            Return _debtor
        End Get
    End Property

    Protected ReadOnly Property Manager As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow
        Get
            Return _manager
        End Get
    End Property

    ''' <summary>
    ''' Returns the Form stored by the constructor, converted back to the interface on each read.
    ''' </summary>
    Protected ReadOnly Property Parent As IManagerProcedureForm
        Get
            Return _parent
        End Get
    End Property

    Protected ReadOnly Property IsEnterprise As Boolean
        Get
            Return GALRIRIX.GARTARO.Common.Common.g_IsEnterprise
        End Get
    End Property

    Public Sub New(parentForm As IManagerProcedureForm, procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow, debtorRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow, managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow)
        ' The interface argument must be a Form, or this cast throws.
        _parent = CType(parentForm, Form)
        _ManProc = procedureRow
        _debtor = debtorRow
        _manager = managerRow
    End Sub

    ''' <summary>
    ''' Reads a Guid column and resolves it to a contact; a null row, DBNull or Guid.Empty gives an
    ''' empty contact. An error in this check, such as a value that is not a Guid, is swallowed and
    ''' the lookup below is still tried, where any failure also returns whatever result has been
    ''' filled so far.
    ''' </summary>
    Protected Function GetContactFromRow(row As DataRow, columnName As String) As GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcContact
        Dim result As New GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcContact()

        If (row Is Nothing) Then
            Return result
        End If

        Try
            If (row.IsNull(columnName) OrElse CType(row(columnName), Guid) = Guid.Empty) Then
                Return result
            End If
        Catch ex As Exception
        End Try

        Try
            ' FirstOrDefault gives Nothing when no contact matches; the next line then throws, and
            ' the catch leaves the result empty.
            Dim contact = GALRIRIX.GARTARO.Data.BO.ContactBO.GetById(CType(row(columnName), Guid), Nothing).Contact.FirstOrDefault()
            result.ContactId = contact.contact_id
            ' Title uses shortname when it is not empty and ContactFullName otherwise.
            result.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
        Catch ex As Exception
        End Try

        Return result
    End Function

    Protected Function GetContactById(contactId As Guid) As GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcContact

        Dim result As New GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcContact()

        ' Guid.Empty gives an empty contact without a lookup; a contact that is not found is
        ' handled as in GetContactFromRow.
        If (IsNothing(contactId) OrElse contactId = Guid.Empty) Then
            Return result
        End If

        Try
            Dim contact = GALRIRIX.GARTARO.Data.BO.ContactBO.GetById(contactId, Nothing).Contact.FirstOrDefault
            result.ContactId = contact.contact_id
            result.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
        Catch ex As Exception
        End Try

        Return result
    End Function

    Protected Function FormatDate(row As DataRow, columnName As String) As String
        If (row Is Nothing) Then Return String.Empty

        Try
            ' Util.MinDate is treated as "no date", like DBNull, and gives an empty string; any
            ' other date uses the current culture's short date pattern.
            If (row.IsNull(columnName) OrElse row(columnName) = GALRIRIX.GARTARO.Common.Util.MinDate) Then
                Return String.Empty
            End If
            Return row(columnName).ToShortDateString()
        Catch ex As Exception
        End Try

        Return String.Empty
    End Function

    Protected Function FormatTime(row As DataRow, columnName As String) As String
        If (row Is Nothing) Then Return String.Empty

        Try
            If (row.IsNull(columnName) OrElse row(columnName) = GALRIRIX.GARTARO.Common.Util.MinDate) Then
                Return String.Empty
            End If
            ' Uses 24-hour hours and minutes, so a value at 14:05 gives "14:05".
            Return Format(row(columnName), "HH:mm")
        Catch ex As Exception
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' A null row or DBNull gives an empty string; any other value is converted to String
    ''' implicitly.
    ''' </summary>
    Protected Function GetStringValue(row As DataRow, columnName As String) As String
        If (row Is Nothing) Then Return String.Empty
        If (row.IsNull(columnName)) Then Return String.Empty
        Return row(columnName)
    End Function

    Protected Function GetBoolValue(row As DataRow, columnName As String) As Boolean
        ' Gives False for a null row, a null or empty column name, or DBNull; otherwise CType
        ' converts the value and throws if it cannot become a Boolean.
        Return If(row Is Nothing OrElse columnName Is Nothing OrElse columnName = String.Empty OrElse row.IsNull(columnName), False, CType(row(columnName), Boolean))
    End Function

    ''' <summary>
    ''' Joins lastname, firstname and middlename with single spaces and skips DBNull parts. For
    ''' example, lastname "L", a null firstname and middlename "M" give "L M".
    ''' </summary>
    Protected Function GetFullName(row As DataRow) As String
        If (row Is Nothing) Then Return String.Empty

        Dim result As String = String.Empty

        If (Not row.IsNull("lastname")) Then
            result += CType(row("lastname"), String)
        End If

        If (Not row.IsNull("firstname")) Then
            If (Not String.IsNullOrEmpty(result)) Then
                result += " "
            End If

            result += CType(row("firstname"), String)
        End If

        If (Not row.IsNull("middlename")) Then
            If (Not String.IsNullOrEmpty(result)) Then
                result += " "
            End If

            result += CType(row("middlename"), String)
        End If

        Return result
    End Function
End Class
End Namespace
