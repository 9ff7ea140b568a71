Imports Newtonsoft.Json

Namespace GARTARO.ServerLicense.Models

    ''' <summary>The licence server's answer to a licence request: the licence (unpacked) or an error.</summary>
    Public Class license_response
        Public Property contract_number As String
        Public Property license_envelope As license_envelope
        Public Property license_unpacked As license_unpacked
        Public Property [error] As String
    End Class

    ''' <summary>A licence as the server signs it: the packed licence text and its signature.</summary>
    Public Class license_envelope
        Public Property license As String
        Public Property license_signature As String
    End Class

    ''' <summary>The terms of a licence once its envelope has been opened and checked.</summary>
    Public Class license_unpacked
        Public Property license_id As String
        Public Property trial_date_start As String
        Public Property trial_manager As Boolean
        Public Property tech_support As String
        Public Property subscription_date_end As String
        Public Property probili_date_end As String
        Public Property debtors_count As Integer
        Public Property manager_count As Integer
        Public Property active_manager_count As Integer
        Public Property terminal_count As Integer
        Public Property phone As String
        Public Property email As String
    End Class

    ''' <summary>A manager the licence names; registering one online also sends its EFRSB number, procedures and source.</summary>
    Public Class managers
        Public Property Name As String
        Public Property efrsb As String
        Public Property procedures As List(Of procedure)
        Public Property source As source_manager

        Public Sub New()
        End Sub

        Public Sub New(efrsb As String, fio As String, procedures As List(Of procedure), source As source_manager)
            Me.efrsb = efrsb
            Me.Name = fio
            Me.procedures = procedures
            Me.source = source
        End Sub
    End Class

    ''' <summary>A procedure of a manager registered online.</summary>
    Public Class procedure
    End Class

    ''' <summary>How a manager came to the licence.</summary>
    Public Enum source_manager
        add
    End Enum

    ''' <summary>What the licence file keeps: the last envelope, its managers and the dates of its use.</summary>
    Public Class license_file
        Public Property managers As List(Of managers)
        Public Property license_envelope As license_envelope
        Public Property usage_date As Date
        Public Property date_recording As Date
        Public Property hours_active_license As Integer
        <JsonIgnore>
        Public Property license_unpacked As license_unpacked
    End Class

End Namespace

Namespace GARTARO.ServerLicense.Models

    ''' <summary>The program's versions as the licence server lists them.</summary>
    Public Class versions
        Inherits List(Of versionItem)
    End Class

    ''' <summary>One version: its number, release date, installer link and the installer's MD5 sum.</summary>
    Public Class versionItem
        Public Property version As String
        Public Property [date] As String
        Public Property download_link As String
        Public Property md5_file As String
    End Class

End Namespace
