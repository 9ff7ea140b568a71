' Starts the desktop application and holds its shared helpers. Main checks for another running
' copy through a named mutex, attaches the two global exception handlers in ExceptionHandlers,
' configures log4net, loads window state and opens the single shared database connection. Only
' then does it create MainForm and run the message loop, after which it saves window state and
' closes the connection. The exception handlers send faults to ShowExceptionDialog, and if that
' fails they fall back to LogAndShowError and then exit. The other members wrap message boxes and
' convert DataRow values to and from strings according to DataFieldType.
Imports System.Threading
Imports System.Text
Imports System.Globalization
Imports System.Data.OleDb
Imports log4net

''' <summary>
''' Both handlers take the same path. They show the error form first. If that throws, they log the
''' second exception behind an empty-text message box, and the Finally exits the application even if
''' logging itself fails.
''' </summary>
Public Class ExceptionHandlers
    Public Shared Sub OnThreadException(ByVal sender As Object, ByVal t As ThreadExceptionEventArgs)
        Try
            Program.ShowExceptionDialog(t.Exception)
        Catch ex As Exception
            Try
                Program.LogAndShowError("", ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub
    Public Shared Sub OnUnhandledException(ByVal sender As Object, ByVal t As UnhandledExceptionEventArgs)
        Try
            ' If ExceptionObject is not an Exception, DirectCast throws InvalidCastException. The
            ' Catch below takes that path and the application exits.
            Program.ShowExceptionDialog(DirectCast(t.ExceptionObject, Exception))
        Catch ex As Exception
            Try
                Program.LogAndShowError("", ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub
End Class

Module Program
#Region "Properties"
    ''' <summary>
    ''' Application.Run ends its loop when this context's MainForm closes, so control then returns
    ''' to Main.
    ''' </summary>
    Public MainContext As ApplicationContext
    ''' <summary>
    ''' Held in a module field so the named mutex stays referenced for as long as the application
    ''' runs.
    ''' </summary>
    Public _singleInstanceMutex As Mutex
    Private _log As ILog = log4net.LogManager.GetLogger(GetType(Program))
    Friend _databaseFilePath As String
#End Region

    <STAThread()>
    Public Sub Main(ByVal CmdArgs() As String)
        Try
            ' IsFirstInstance returns True when another copy already holds the mutex, so this run
            ' stops before any logging or handler setup.
            If IsFirstInstance() Then
                Return
            End If

            Application.EnableVisualStyles()
            Control.CheckForIllegalCrossThreadCalls = False
            ' Attached before any form exists, so faults during setup, in the form or in the loop
            ' reach the handlers.
            AddHandler Application.ThreadException, AddressOf ExceptionHandlers.OnThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ExceptionHandlers.OnUnhandledException
            log4net.Config.XmlConfigurator.Configure()
            _log.Info("=== Application started ===")

            AppSettings.Instance.LoadWindowState()

            ' The warning has already been shown on failure; returning here means no form is ever
            ' created.
            If Not OpenDatabaseConnection() Then
                Return
            End If

            ' Instantiate the ApplicationContext as normal.
            _log.Info("Creating app context and main form...")
            MainContext = New ApplicationContext()

            ' Instantiate an instance of your Main Form.
            MainContext.MainForm = New MainForm()
            MainContext.MainForm.Show()

            ' Run the application, but don't create a new form.
            Application.Run(MainContext)

            ' Runs only after the message loop has ended.
            AppSettings.Instance.SaveWindowState()

            CloseDatabaseConnection()

            Try
                GC.Collect()
            Catch e1 As InvalidOperationException
                _log.Error(e1)
            End Try

            _log.Info("=== Application finished ===")
        Catch exProgram As InvalidOperationException
            _log.Error(exProgram)
        End Try
    End Sub

    ''' <summary>
    ''' Builds "SOFTWARE\&lt;CompanyName&gt;\&lt;ProductName&gt;\1.0\" from the assembly attributes.
    ''' For example, company Acme and product Ledger give "SOFTWARE\Acme\Ledger\1.0\".
    ''' </summary>
    Public ReadOnly Property ApplicationRegistryKey() As String
        Get
            Dim m_strApplicationRegistryKey As New StringBuilder()
            m_strApplicationRegistryKey.Append("SOFTWARE\").Append(Application.CompanyName)
            m_strApplicationRegistryKey.Append("\").Append(Application.ProductName).Append("\1.0\")
            ApplicationRegistryKey = m_strApplicationRegistryKey.ToString()
        End Get
    End Property

    Public Function IsFirstInstance() As Boolean
        ' Check to see if the current process name is the same 'Application.exe?
        ' Check to see if '.EXE' is in the Process name, remove it 
        ' Check to see if there is another process with that name.
        Dim strApplicationTitle As String = Application.ProductName & " " & Application.ProductVersion

        Dim bNew As Boolean
        ' bNew is True when this call created the mutex, meaning no process holds that
        ' product-and-version name. The mutex name includes the version, so different versions do
        ' not block each other.
        _singleInstanceMutex = New Mutex(False, strApplicationTitle, bNew)
        If bNew Then
            Return False
        End If

        Try
            Dim thisProcess As Process = Process.GetCurrentProcess()
            Dim runningProcess As Process
            Dim strModule As String = thisProcess.MainModule.ModuleName
            ' drops extension .exe
            strModule = strModule.Substring(0, UCase(strModule).IndexOf(".EXE"))

            ' A process counts only if it has the same name and the same full executable path, and
            ' is not this process.
            For Each runningProcess In Process.GetProcessesByName(strModule)

                ' Ignore the current process
                If runningProcess.Id = thisProcess.Id Then Continue For

                ' Make sure that the process is running from the exact assembly
                If runningProcess.MainModule.FileName = thisProcess.MainModule.FileName Then

                    ' bring the window forward and show it
                    NativeMethods.SetForegroundWindow(runningProcess.MainWindowHandle)
                    NativeMethods.ShowWindow(runningProcess.MainWindowHandle, 4)

                    Return True
                End If
            Next runningProcess
        Catch ex As Exception
        End Try

        ' Reached when the mutex already existed but no matching process was found, or the lookup
        ' threw. The result is still True, so Main exits.
        Return True
    End Function

    Public Sub LogAndShowError(ByVal message As String, ByVal ex As Exception)
        ' The box is shown even when ex is Nothing. Logging happens only when there is an
        ' exception and the error level is enabled.
        MessageBox.Show(Nothing, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        If Not ex Is Nothing Then
            If _log.IsErrorEnabled Then
                _log.Error("Error", ex)
            End If
        End If
    End Sub

    Public Sub ShowWarning(ByVal owner As System.Windows.Forms.IWin32Window, ByVal message As String)
        MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub ShowInfo(ByVal owner As System.Windows.Forms.IWin32Window, ByVal message As String)
        MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Function ConfirmYesNo(ByVal owner As System.Windows.Forms.IWin32Window, ByVal message As String) As Boolean
        ' Only Yes returns True; any other result returns False.
        Return MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    Public Function ConfirmOkCancel(ByVal owner As System.Windows.Forms.IWin32Window, ByVal message As String) As Boolean
        Return MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK
    End Function

    Public Sub ShowNotImplemented()
        ShowInfo(Nothing, "Данная функциональность еще не реализована.")
    End Sub

    Public Sub ShowExceptionDialog(ByVal ex As Exception)
        Dim excForm As New ErrorForm(ex)
        ' Modal, so the calling thread waits here until the error form closes.
        excForm.ShowDialog()
    End Sub

#Region "Database access"
    ''' <summary>
    ''' The one connection for the module, created by OpenDatabaseConnection and released by
    ''' CloseDatabaseConnection.
    ''' </summary>
    Friend _dbConnection As NpgsqlConnection

    Public Function OpenDatabaseConnection() As Boolean
        _dbConnection = New NpgsqlConnection()
        Try
            _dbConnection.ConnectionString = AppSettings.Instance.ConnectionString
            _dbConnection.Open()
            _log.Info("Database connection established OK")
            Return True
        Catch e1 As Exception
            _log.Error(e1)
            ShowWarning(Nothing, _
                             "Невозможно открыть базу данных:" & vbCrLf & AppSettings.Instance.SDataBasePath)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Any exception from Close is swallowed. After a successful close the field is Nothing, so a
    ''' second call does nothing.
    ''' </summary>
    Public Sub CloseDatabaseConnection()
        Try
            If Not _dbConnection Is Nothing Then
                _dbConnection.Close()
                _dbConnection = Nothing
                _log.Info("Closing connection OK")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the parsing branch in SetRowValue and the formatting branch in GetRowValue. TypeRate
    ''' parses like TypeDouble but is formatted with four decimals.
    ''' </summary>
    Public Enum DataFieldType
        TypeInteger
        TypeLong
        TypeDouble
        TypeCurrency
        TypeDate
        TypeString
        TypeBoolean
        TypeRate
        TypeDateTime
    End Enum

    'Set value in a data row and column with an explicit conversion from string to target value type
    Public Sub SetRowValue(ByVal row As DataRow, ByVal colname As String, ByVal value As String, ByVal valueType As DataFieldType)
        If row Is Nothing Then
            Return
        End If
        If colname Is Nothing Then
            Return
        End If
        If colname = String.Empty Then
            Return
        End If
        ' Nothing or empty text is stored as DBNull instead of being parsed.
        If value Is Nothing OrElse value = "" Then
            row.Item(colname) = System.DBNull.Value
            Return
        End If

        Select Case valueType
            Case DataFieldType.TypeLong
                ' These Parse calls use the current culture and throw FormatException on bad text;
                ' nothing here catches it.
                row.Item(colname) = Long.Parse(value)
            Case DataFieldType.TypeInteger
                row.Item(colname) = Integer.Parse(value)
            Case DataFieldType.TypeCurrency
                ' NumberStyles.Currency also accepts a currency symbol and group separators; in an
                ' en-US culture "$1,234.50" gives 1234.5.
                row.Item(colname) = Double.Parse(value, NumberStyles.Currency)
            Case DataFieldType.TypeDate
                row.Item(colname) = Date.Parse(value)
            Case DataFieldType.TypeDouble, DataFieldType.TypeRate
                row.Item(colname) = Double.Parse(value)
            Case DataFieldType.TypeString
                row.Item(colname) = value
            Case DataFieldType.TypeBoolean
                Dim bVal As Boolean = False

                ' The match is case-sensitive. Any other text, such as "yes" or "t", leaves bVal
                ' False.
                Select Case value
                    Case "True", "T", "Y", "A"
                        bVal = True
                    Case "False", "F", "N", "I"
                        bVal = False
                End Select

                row.Item(colname) = bVal
            Case DataFieldType.TypeDateTime
                row.Item(colname) = Date.Parse(value)
        End Select
    End Sub

    'Get value in a data row and column with an explicit conversion from target value type to string
    Public Function GetRowValue(ByVal row As DataRow, ByVal colname As String, Optional ByVal valueType As DataFieldType = DataFieldType.TypeString) As String
        If row Is Nothing Then
            Return Nothing
        End If
        If colname Is Nothing OrElse colname = String.Empty Then
            Return Nothing
        End If

        ' DBNull yields String.Empty, unlike the Nothing returned for a missing row or column
        ' name.
        If (row.IsNull(colname)) Then
            Return String.Empty
        End If

        Select Case valueType
            Case DataFieldType.TypeLong, DataFieldType.TypeInteger
                Return CStr(row(colname))
            Case DataFieldType.TypeDouble
                Return CDbl(row(colname)).ToString
            Case DataFieldType.TypeCurrency
                ' 1234.5 becomes "1,234.50", and 0.5 becomes "0.50" because of the 0 before the
                ' decimal point.
                Return CDbl(row(colname)).ToString("#,###,###,###,##0.00")
            Case DataFieldType.TypeDate
                Return CDate(row(colname)).ToShortDateString
            Case DataFieldType.TypeString, DataFieldType.TypeBoolean
                Return CStr(row(colname))
            Case DataFieldType.TypeRate
                ' 0.05 becomes "0.0500".
                Return CDbl(row(colname)).ToString("0.0000")
            Case DataFieldType.TypeDateTime
                Return CDate(row(colname)).ToString("G")
        End Select

        ' Reached only for a valueType outside the enum's listed members.
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same pattern as the TypeCurrency branch of GetRowValue, so both produce identical
    ''' text for the same value.
    ''' </summary>
    Public Function FormatCurrency(ByVal value As Double) As String
        Return Format(value, "#,###,###,###,##0.00")
    End Function
    Public Function FormatCurrencyDecimal(ByVal value As Decimal) As String
        Return Format(value, "#,###,###,###,##0.00")
    End Function
#End Region

End Module
