' View-model items for the procedure list and title menu. ProcedureItem copies one
' ViewManagerProcedureListRow into fields in its constructor, using empty strings for nullable
' columns, then builds a one-line Description from those fields and composes Title lazily on first
' read. The parameterless constructor leaves every field unset, and the small subclasses below use
' it for placeholder rows. SelectProcedureItem overrides DebtorName and CreateProcedureItem fixes
' Title, while SearchEmptyProcedureItem and AllProceduresIsClosedItem differ from ProcedureItem
' only by type.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.viewManagerProcedureListDS

Namespace GALRIRIX.GARTARO.UI
    Public Class ProcedureItem
        Inherits BaseProcedureItem

        Private _debtorName As String
        Private _firstname As String
        Private _lastname As String
        Private _middlename As String
        Private _shortDebtorName As String
        Private _procTpl As String
        Private _isClosed As Boolean
        Private _isCurrent As Boolean
        Private _title As String
        Private _row As ViewManagerProcedureListRow
        Private _deptorId As Guid
        Private _procedureID As Guid
        Private _managerId As Guid
        Private _inn As String
        Private _ogrn As String
        Private _snils As String
        Private _formattedSnils As String
        Private _region As String
        Private _city As String
        Private _description As String

        ''' <summary>
        ''' Overridable so placeholder subclasses can supply fixed text; Title reads it through the
        ''' property, so an override also changes the composed title.
        ''' </summary>
        Public Overridable ReadOnly Property DebtorName As String
            Get
                Return _debtorName
            End Get
        End Property

        Public Overridable ReadOnly Property Firstname() As String
            Get
                Return _firstname
            End Get
        End Property

        Public Overridable ReadOnly Property Lastname() As String
            Get
                Return _lastname
            End Get
        End Property

        Public Overridable ReadOnly Property Middlename() As String
            Get
                Return _middlename
            End Get
        End Property

        ''' <summary>
        ''' Empty string when the row's d_shortname is null; Title prefers it over DebtorName
        ''' whenever it is non-empty.
        ''' </summary>
        Public Overridable ReadOnly Property ShortDebtorName As String
            Get
                Return _shortDebtorName
            End Get
        End Property

#Region "Менее значимые свойства"

        Public ReadOnly Property ProcedureTpl As String
            Get
                Return _procTpl
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return _isClosed
            End Get
        End Property

        Public ReadOnly Property IsCurrent As Boolean
            Get
                Return _isCurrent
            End Get
        End Property

        ''' <summary>
        ''' Используется в TitleMenu
        ''' </summary>
        Public Overrides ReadOnly Property Title As String
            Get
                ' Computed once and cached in _title. Example: ShortDebtorName "A" and
                ' ProcedureTpl "B" give "A, B". For a SelectProcedureItem built without a row, the
                ' short name is Nothing, so the overridden DebtorName is used. ProcedureTpl is
                ' also Nothing and interpolates as empty, giving "Выберите процедуру, ".
                If String.IsNullOrEmpty(_title) Then
                    If Not String.IsNullOrEmpty(_shortDebtorName) Then
                        _title = $"{ShortDebtorName}, {ProcedureTpl}"
                    Else
                        _title = $"{DebtorName}, {ProcedureTpl}"
                    End If
                End If

                Return _title
            End Get
        End Property

        ''' <summary>
        ''' Для получения данных
        ''' </summary>
        Public ReadOnly Property Row As ViewManagerProcedureListRow
            Get
                Return _row
            End Get
        End Property

        ''' <summary>
        ''' ID должника
        ''' </summary>
        Public ReadOnly Property DeptorId As Guid
            Get
                Return _deptorId
            End Get
        End Property

        ''' <summary>
        ''' Holds procedure_id, which IsOrganization compares against ManagerProcedureType GUIDs;
        ''' the row's manproc_id goes to the inherited Id instead.
        ''' </summary>
        Public ReadOnly Property ProcedureID As Guid
            Get
                Return _procedureID
            End Get
        End Property

        Public ReadOnly Property ManagerID As Guid
            Get
                Return _managerId
            End Get
        End Property

        Public ReadOnly Property Inn As String
            Get
                Return _inn
            End Get
        End Property

        Public ReadOnly Property Ogrn As String
            Get
                Return _ogrn
            End Get
        End Property

        ''' <summary>
        ''' Digits-only value from ClearSnilsFormat; FormattedSnils holds the formatted form of the
        ''' same column, and both are empty when the column is null.
        ''' </summary>
        Public ReadOnly Property Snils As String
            Get
                Return _snils
            End Get
        End Property

        Public ReadOnly Property FormattedSnils As String
            Get
                Return _formattedSnils
            End Get
        End Property

        Public ReadOnly Property Region As String
            Get
                Return _region
            End Get
        End Property

        Public ReadOnly Property City As String
            Get
                Return _city
            End Get
        End Property

        ''' <summary>
        ''' True for every procedure id other than the GUIDs GetGuid returns for the Personal and
        ''' Physical types; GetDescription uses it to show OGRN instead of SNILS.
        ''' </summary>
        Public ReadOnly Property IsOrganization As Boolean
            Get
                Return (_procedureID <> GetGuid(ManagerProcedureType.Personal)) AndAlso (_procedureID <> GetGuid(ManagerProcedureType.Physical))
            End Get
        End Property


        Public ReadOnly Property Description() As String
            Get
                Return _description
            End Get
        End Property

        ''' <summary>
        ''' Reads fields that are already set, so the constructor calls it only after the INN, OGRN,
        ''' SNILS, procedure id, region and city assignments. A missing INN, OGRN or SNILS shows as
        ''' "???". Region wins over city, and neither is appended when both are empty.
        ''' </summary>
        Private Function GetDescription() As String
            Dim EmptyValue As String = "???"
            Dim Description As StringBuilder = New StringBuilder
            Description.Append(ProcedureTpl)
            Dim Inn As String = Me.Inn
            If String.IsNullOrEmpty(Inn) Then
                Inn = EmptyValue
            End If
            ' The {0,5} item right-aligns an empty string in five characters, putting five spaces
            ' between the template name and the INN. Example: template "T" and INN "123" give "T
            ' ИНН: 123".
            Description.AppendFormat("{0,5}ИНН: {1}", String.Empty, Inn)
            If IsOrganization Then
                Dim ogrnValue As String = Me.Ogrn
                If String.IsNullOrEmpty(ogrnValue) Then
                    ogrnValue = EmptyValue
                End If
                Description.Append(", ")
                Description.AppendFormat("ОГРН: {0}", ogrnValue)
            Else
                Dim Snils As String = Me.Snils
                If String.IsNullOrEmpty(Snils) Then
                    Snils = EmptyValue
                Else
                    Snils = StringUtils.FormatSnils(Snils)
                End If
                Description.Append(", ")
                Description.AppendFormat("СНИЛС: {0}", Snils)
            End If
            If Not String.IsNullOrEmpty(Region) Then
                Description.Append(", ")
                Description.Append(Region)
            ElseIf Not String.IsNullOrEmpty(City) Then
                Description.Append(", ")
                Description.Append(City)
            End If

            Return Description.ToString
        End Function
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(procedureRow As ViewManagerProcedureListRow, isCurrentItem As Boolean)
            _row = procedureRow
            ' Id is the inherited property and receives manproc_id.
            Id = procedureRow.manproc_id
            _debtorName = procedureRow.d_name
            _procTpl = procedureRow.procedure_type_name
            _isClosed = procedureRow.closed
            _isCurrent = isCurrentItem
            _deptorId = procedureRow.deptor_id
            _procedureID = procedureRow.procedure_id
            _managerId = procedureRow.manager_id
            _inn = procedureRow.inn
            ' Nullable columns are checked with the typed Is...Null methods and fall back to empty
            ' strings; inn, region1, city and d_name are read without that check.
            _ogrn = String.Empty
            If (Not procedureRow.IsogrnNull()) Then
                _ogrn = procedureRow.ogrn
            End If
            _snils = String.Empty
            _formattedSnils = String.Empty
            If (Not procedureRow.IssnilsNull()) Then
                _snils = StringUtils.ClearSnilsFormat(procedureRow.snils)
                _formattedSnils = StringUtils.FormatSnils(procedureRow.snils)
            End If
            ' Trim strips dots only from both ends of the region text, leaving inner dots.
            _region = procedureRow.region1.Trim("."c)
            _city = procedureRow.city
            ' Placed after every field GetDescription reads; calling it earlier would build the
            ' text from unset fields.
            _description = GetDescription()
            _shortDebtorName = String.Empty
            If (Not procedureRow.Isd_shortnameNull()) Then
                _shortDebtorName = procedureRow.d_shortname
            End If
            _lastname = String.Empty
            _firstname = String.Empty
            _middlename = String.Empty
            If (Not procedureRow.Isd_lastnameNull()) Then
                _lastname = procedureRow.d_lastname
            End If
            If Not procedureRow.Isd_firstnameNull() Then
                _firstname = procedureRow.d_firstname
            End If
            If Not procedureRow.Isd_middlenameNull() Then
                _middlename = procedureRow.d_middlename
            End If
        End Sub
    End Class


    ''' <summary>
    ''' Row-less placeholder whose DebtorName is fixed text, so its Title becomes that text followed
    ''' by a comma and a space.
    ''' </summary>
    Public Class SelectProcedureItem
        Inherits ProcedureItem

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property DebtorName() As String
            Get
                Return "Выберите процедуру"
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Derives from BaseProcedureItem, not ProcedureItem, and adds only a Title fixed to
    ''' TitleCreateProc.
    ''' </summary>
    Public Class CreateProcedureItem
        Inherits BaseProcedureItem

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Title As String
            Get
                Return TitleCreateProc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Placeholder with no members of its own, told apart from other items only by its type.
    ''' </summary>
    Public Class SearchEmptyProcedureItem
        Inherits ProcedureItem

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Another row-less placeholder told apart only by type; every ProcedureItem field stays at its
    ''' default.
    ''' </summary>
    Public Class AllProceduresIsClosedItem
        Inherits ProcedureItem

        Public Sub New()
            MyBase.New()

        End Sub
    End Class
End Namespace
