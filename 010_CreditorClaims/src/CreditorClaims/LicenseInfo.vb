' Holds one manager's registration record and derives the key state from it: trial or full,
' expired, support active or lapsed, plus two Russian status strings for display. Trial versus
' full is decided only by comparing KeyDate's year with UnlimitedDate's year. A 45-day grace added
' to KeyDate drives both the expiry test and the validity date shown to the user. KeyState and
' ToString apply the same branch order. ToString also prefixes FullName and wraps the first clause
' in parentheses, so a change to one status rule has to be made in both. The two constructors
' differ only in whether TerminalCount is supplied.
Namespace CreditorClaims

  Public Class LicenseInfo

    Friend LastName As String
    Friend MiddleName As String
    Friend FirstName As String
    Friend FullName As String
    Friend KeyDate As DateTime = EmptyDate
    Friend Login As String = String.Empty
    Friend IsRegistered As Boolean = False
    ''' <summary>
    ''' Zero is treated as no limit by both status strings, which print "НЕОГРАНИЧЕНО" instead of a
    ''' number.
    ''' </summary>
    Friend MaxDeptors As Integer = 0
    Friend SupportKeyDate As DateTime = EmptyDate
    ''' <summary>
    ''' Zero means the terminal-server clause is left out of the status text; the ten-argument
    ''' constructor never sets it, so it stays zero there.
    ''' </summary>
    Friend TerminalCount As Integer
    Friend EfirNumber As String = String.Empty
    Friend ContractNumber As String = String.Empty

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseInfo))
    ''' <summary>
    ''' Only the year of this value is ever compared, so any key date in that year or later counts
    ''' as a full, non-trial key.
    ''' </summary>
    Friend Shared UnlimitedDate As DateTime = New DateTime(2099, 10, 1)
    ''' <summary>
    ''' Year 1900 marks a date that was never set; the status strings treat a SupportKeyDate whose
    ''' year is not after it as support not activated.
    ''' </summary>
    Friend Shared EmptyDate As DateTime = New DateTime(1900, 1, 1)

    Public Sub New(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal fullName As String,
                   ByVal keyDate As DateTime, ByVal isRegistered As Boolean, ByVal maxDeptors As Integer,
                   ByVal supportKeyDate As DateTime, ByVal terminalCount As Integer, ByVal efirNumber As String, ByVal contractNumber As String)
      Me.LastName = lastName
      Me.MiddleName = middleName
      Me.FirstName = firstName
      Me.FullName = fullName
      Me.KeyDate = keyDate
      Me.IsRegistered = isRegistered
      Me.MaxDeptors = maxDeptors
      Me.SupportKeyDate = supportKeyDate
      Me.TerminalCount = terminalCount
      Me.EfirNumber = efirNumber
      Me.ContractNumber = contractNumber
    End Sub

    ''' <summary>
    ''' Same as the first constructor but without a terminal count, so TerminalCount keeps its
    ''' default of zero and the status text omits the terminal clause.
    ''' </summary>
    Public Sub New(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal fullName As String,
                   ByVal keyDate As DateTime, ByVal isRegistered As Boolean, ByVal maxDeptors As Integer,
                   ByVal supportKeyDate As DateTime, ByVal efirNumber As String, ByVal contractNumber As String)
      Me.LastName = lastName
      Me.MiddleName = middleName
      Me.FirstName = firstName
      Me.FullName = fullName
      Me.KeyDate = keyDate
      Me.IsRegistered = isRegistered
      Me.MaxDeptors = maxDeptors
      Me.SupportKeyDate = supportKeyDate
      Me.EfirNumber = efirNumber
      Me.ContractNumber = contractNumber
    End Sub

    Friend ReadOnly Property IsTrial() As Boolean
      Get
        ' A key date in UnlimitedDate's year gives False; a key date in any earlier year gives
        ' True, whatever its month or day.
        Return KeyDate.Year < UnlimitedDate.Year
      End Get
    End Property

    Friend ReadOnly Property IsExpired() As Boolean
      Get
        ' Only trial keys can expire: a full key returns False at any date. The comparison is
        ' strictly greater, so the key is still valid at exactly KeyDate plus 45 days.
        Return IsTrial AndAlso DateTime.Compare(DateTime.Now, KeyDate.AddDays(45)) > 0
      End Get
    End Property

    ''' <summary>Normal for a registered full key, Trial while the key is a trial key (the menu offers the action log only in Normal).</summary>
    Friend ReadOnly Property ProtectionMode() As ProtectionMode
      Get
        ' An unregistered record also yields Trial, even when its key date is unlimited.
        Return If(IsRegistered AndAlso Not IsTrial, CreditorClaims.ProtectionMode.Normal, CreditorClaims.ProtectionMode.Trial)
      End Get
    End Property

    Friend ReadOnly Property IsSupportExpired() As Boolean
      Get
        ' With SupportKeyDate left at EmptyDate this is True, which is why KeyState and ToString
        ' check for the empty year before they call it.
        Return DateTime.Compare(DateTime.Now, SupportKeyDate) > 0
      End Get
    End Property

    Public ReadOnly Property KeyState() As String
      Get
        ' The branch order matters. A trial key reports only its grace date and never a support
        ' state. The empty-date test comes before IsSupportExpired, because an unset support date
        ' would otherwise be reported as ended.
        If IsRegistered Then
          Dim state As String
          If IsTrial Then
            state = String.Format("ключ регистрации годен до {0:d}", KeyDate.AddDays(45))
          ElseIf SupportKeyDate.Year <= EmptyDate.Year Then
            state = String.Format("зарегистрирован, поддержка не активирована")
          ElseIf IsSupportExpired Then
            state = String.Format("зарегистрирован, поддержка ЗАКОНЧЕНА {0:d}", SupportKeyDate)
          Else
            state = String.Format("зарегистрирован, обновления до {0:d}", SupportKeyDate)
          End If
          If MaxDeptors = 0 Then
            state &= ", число предприятий НЕОГРАНИЧЕНО "
          Else
            state &= String.Format(", число предприятий {0}", MaxDeptors)
          End If
          ' For example, TerminalCount 3 appends the terminal-server clause with 3; zero appends
          ' nothing.
          If TerminalCount <> 0 Then
            state &= String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
          End If
          Return state
        Else
          Return String.Format("ожидание ключа")
        End If
      End Get
    End Property

    ''' <summary>
    ''' Mirrors KeyState with FullName in front. The unregistered wording differs slightly: it says
    ''' "ожидание ключа регистрации" instead of "ожидание ключа".
    ''' </summary>
    Public Overrides Function ToString() As String
      If IsRegistered Then
        Dim state As String
        If IsTrial Then
          state = String.Format("{0} (ключ регистрации годен до {1:d})", FullName, KeyDate.AddDays(45))
        ElseIf SupportKeyDate.Year <= EmptyDate.Year Then
          state = String.Format("{0} (зарегистрирован, поддержка не активирована)", FullName)
        ElseIf IsSupportExpired Then
          state = String.Format("{0} (зарегистрирован, поддержка ЗАКОНЧЕНА {1:d})", FullName, SupportKeyDate)
        Else
          state = String.Format("{0} (зарегистрирован, обновления до {1:d})", FullName, SupportKeyDate)
        End If
        If MaxDeptors = 0 Then
          state &= ", число предприятий НЕОГРАНИЧЕНО "
        Else
          state &= String.Format(", число предприятий {0}", MaxDeptors)
        End If
        If TerminalCount <> 0 Then
          state &= String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
        End If
        Return state
      Else
        Return String.Format("{0} (ожидание ключа регистрации)", FullName)
      End If
    End Function
  End Class

End Namespace
