Imports GALRIRIX.Filters.Interface

Namespace GALRIRIX.GARTARO.Data.FO
''' <summary>The fields of the outgoing letters' filters (the MailOut table) and their presets.</summary>
Public Class MailOutFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailOut", "Исходящая корреспонденция",
        "mail_number", SqlDbType.NVarChar, "Номер", "document_name", SqlDbType.NVarChar, "Документ",
        "send_date", SqlDbType.DateTime, "Дата отправки", "notes", SqlDbType.NVarChar, "Примечание")

    Public Shared ReadOnly Instance As New MailOutFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the incoming letters' filters (the MailIn table) and their presets.</summary>
Public Class MailInFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailIn", "Входящая корреспонденция",
        "mail_number", SqlDbType.NVarChar, "Номер", "sender", SqlDbType.NVarChar, "Отправитель",
        "document_name", SqlDbType.NVarChar, "Документ", "receipt_date", SqlDbType.DateTime, "Дата получения")

    Public Shared ReadOnly Instance As New MailInFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the mail registries' filters (the MailRegistry table) and their presets.</summary>
Public Class MailRegistryFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailRegistry", "Реестры почтовых отправлений",
        "registry_number", SqlDbType.NVarChar, "Номер", "registry_name", SqlDbType.NVarChar, "Наименование",
        "send_date", SqlDbType.DateTime, "Дата отправки")

    Public Shared ReadOnly Instance As New MailRegistryFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the agreements' filters (the MailOther table) and their presets.</summary>
Public Class MailAgreementFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailOther", "Соглашения",
        "mail_number", SqlDbType.NVarChar, "Номер", "contact_name", SqlDbType.NVarChar, "Контрагент",
        "document_name", SqlDbType.NVarChar, "Документ", "send_date", SqlDbType.DateTime, "Дата")

    Public Shared ReadOnly Instance As New MailAgreementFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the orders' filters (the MailOther table) and their presets.</summary>
Public Class MailOrderFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailOther", "Приказы",
        "mail_number", SqlDbType.NVarChar, "Номер", "document_name", SqlDbType.NVarChar, "Документ",
        "send_date", SqlDbType.DateTime, "Дата", "notes", SqlDbType.NVarChar, "Примечание")

    Public Shared ReadOnly Instance As New MailOrderFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the other documents' filters (the MailOther table) and their presets.</summary>
Public Class MailOtherFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("MailOther", "Прочие документы",
        "mail_number", SqlDbType.NVarChar, "Номер", "contact_name", SqlDbType.NVarChar, "Контрагент",
        "document_name", SqlDbType.NVarChar, "Документ", "send_date", SqlDbType.DateTime, "Дата")

    Public Shared ReadOnly Instance As New MailOtherFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class

''' <summary>The fields of the accounting's filters (the Account table).</summary>
Public Class AccountingFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("Account", "Учет", "account_name", SqlDbType.NVarChar, "Счет", "notes", SqlDbType.NVarChar, "Примечание")

    Private Sub New()
        MyBase.New(FieldSpecs)
    End Sub
End Class
End Namespace
