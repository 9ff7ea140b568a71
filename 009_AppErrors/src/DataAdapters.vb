Imports System.Data.OleDb

Public MustInherit Class TableAdapterBase

    Public WithEvents conn As OleDbConnection

    Public Transaction As OleDbTransaction
    ' ---------- Command and DataAdapter components

    '
    ' Get/Set on oleDBDA
    '
    Public WithEvents oleDBDA As OleDbDataAdapter

    '
    ' Get/Set on selectCommand
    '
    Public WithEvents selectCommand As OleDbCommand

    '
    ' Get/Set on selectAllCommand
    '
    Public WithEvents selectAllCommand As OleDbCommand

    '
    ' Get/Set on selectIdentityCommand
    '
    Public WithEvents selectIdentityCommand As OleDbCommand

    '
    ' Get/Set on selectForExportCommand
    '
    Public WithEvents selectForExportCommand As OleDbCommand

    '
    ' Get/Set on insertCommand
    '
    Public WithEvents insertCommand As OleDbCommand

    '
    ' Get/Set on updateCommand
    '
    Public WithEvents updateCommand As OleDbCommand

    '
    ' Get/Set on deleteCommand
    '
    Public WithEvents deleteCommand As OleDbCommand

    '
    ' Get/Set on deleteAllCommand
    '
    Public WithEvents deleteAllCommand As OleDbCommand

    Public Sub New(ByRef connection As OleDbConnection)
        MyBase.New()
        InitializeComponent(connection)
    End Sub

    '
    ' Component Designer code 
    '
    <System.Diagnostics.DebuggerStepThrough()>
    Private Overloads Sub InitializeComponent(Optional ByRef connection As OleDbConnection = Nothing)
        ' 
        ' conn
        ' 
        conn = connection

        '
        ' oleDBDA
        '
        oleDBDA = New OleDbDataAdapter

        '
        'selectCommand
        '
        selectCommand = New OleDbCommand

        '
        'selectAllCommand
        '
        selectAllCommand = New OleDbCommand

        '
        'selectIdentityCommand
        '
        selectIdentityCommand = New OleDbCommand

        '
        'selectForExportCommand
        '
        selectForExportCommand = New OleDbCommand

        '
        ' insertCommand
        '
        insertCommand = New OleDbCommand

        '
        ' updateCommand
        '
        updateCommand = New OleDbCommand

        '
        ' deleteCommand
        '
        deleteCommand = New OleDbCommand

        '
        ' deleteAllCommand
        '
        deleteAllCommand = New OleDbCommand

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
