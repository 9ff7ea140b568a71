Imports System.Data.OleDb

Public MustInherit Class TableAdapterBase

    Public WithEvents conn As NpgsqlConnection

    Public Transaction As NpgsqlTransaction
    ' ---------- Command and DataAdapter components

    '
    ' Get/Set on oleDBDA
    '
    Public WithEvents oleDBDA As NpgsqlDataAdapter

    '
    ' Get/Set on selectCommand
    '
    Public WithEvents selectCommand As NpgsqlCommand

    '
    ' Get/Set on selectAllCommand
    '
    Public WithEvents selectAllCommand As NpgsqlCommand

    '
    ' Get/Set on selectIdentityCommand
    '
    Public WithEvents selectIdentityCommand As NpgsqlCommand

    '
    ' Get/Set on selectForExportCommand
    '
    Public WithEvents selectForExportCommand As NpgsqlCommand

    '
    ' Get/Set on insertCommand
    '
    Public WithEvents insertCommand As NpgsqlCommand

    '
    ' Get/Set on updateCommand
    '
    Public WithEvents updateCommand As NpgsqlCommand

    '
    ' Get/Set on deleteCommand
    '
    Public WithEvents deleteCommand As NpgsqlCommand

    '
    ' Get/Set on deleteAllCommand
    '
    Public WithEvents deleteAllCommand As NpgsqlCommand

    Public Sub New(ByRef connection As NpgsqlConnection)
        MyBase.New()
        InitializeComponent(connection)
    End Sub

    '
    ' Component Designer code 
    '
    <System.Diagnostics.DebuggerStepThrough()>
    Private Overloads Sub InitializeComponent(Optional ByRef connection As NpgsqlConnection = Nothing)
        ' 
        ' conn
        ' 
        conn = connection

        '
        ' oleDBDA
        '
        oleDBDA = New NpgsqlDataAdapter

        '
        'selectCommand
        '
        selectCommand = New NpgsqlCommand

        '
        'selectAllCommand
        '
        selectAllCommand = New NpgsqlCommand

        '
        'selectIdentityCommand
        '
        selectIdentityCommand = New NpgsqlCommand

        '
        'selectForExportCommand
        '
        selectForExportCommand = New NpgsqlCommand

        '
        ' insertCommand
        '
        insertCommand = New NpgsqlCommand

        '
        ' updateCommand
        '
        updateCommand = New NpgsqlCommand

        '
        ' deleteCommand
        '
        deleteCommand = New NpgsqlCommand

        '
        ' deleteAllCommand
        '
        deleteAllCommand = New NpgsqlCommand

        ' 
        ' oleDBDA
        ' 
        oleDBDA.DeleteCommand = deleteCommand
        oleDBDA.InsertCommand = insertCommand
        oleDBDA.SelectCommand = selectCommand
        oleDBDA.UpdateCommand = updateCommand

        ' 
        ' selectCommand
        ' 
        selectCommand.Connection = conn

        '
        ' selectAllCommand
        '
        selectAllCommand.Connection = conn

        '
        ' selectIdentityCommand
        '
        selectIdentityCommand.Connection = conn
        selectIdentityCommand.CommandText = "SELECT @@IDENTITY"

        '
        ' selectForExportCommand
        '
        selectForExportCommand.Connection = conn

        ' 
        ' insertCommand
        ' 
        insertCommand.Connection = conn

        ' 
        ' updateCommand
        ' 
        updateCommand.Connection = conn

        ' 
        ' deleteCommand
        ' 
        deleteCommand.Connection = conn

        '
        ' deleteAllCommand
        '
        deleteAllCommand.Connection = conn
    End Sub

    ''' <summary>
    ''' Переводит текст команд с диалекта Jet на PostgreSQL; наследник вызывает после того, как
    ''' задал свои команды. Позиционный ? становится именем параметра на том же месте,
    ''' TOP n - LIMIT n, @@IDENTITY - lastval(), LIKE (в Jet без учета регистра) - ILIKE.
    ''' </summary>
    Protected Sub TranslateCommands()
        For Each command As NpgsqlCommand In New NpgsqlCommand() {selectCommand, selectAllCommand, selectIdentityCommand, selectForExportCommand, insertCommand, updateCommand, deleteCommand, deleteAllCommand}
            Dim position As Integer = 0
            Dim sql As String = Regex.Replace(command.CommandText, "\?", Function(m As Match)
                                                                            position += 1
                                                                            If position > command.Parameters.Count Then Return m.Value
                                                                            Return "@" & command.Parameters(position - 1).ParameterName
                                                                        End Function)
            sql = Regex.Replace(sql, "^SELECT\s+TOP\s+(\d+)\s+(.*)$", "SELECT $2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            sql = Regex.Replace(sql, "@@IDENTITY", "lastval()", RegexOptions.IgnoreCase)
            command.CommandText = Regex.Replace(sql, "\bLIKE\b", "ILIKE", RegexOptions.IgnoreCase)
        Next
    End Sub

End Class

''' <summary>
''' Generic Data Adapter exception
''' </summary>
Public Class AppException
    Inherits System.Exception

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
