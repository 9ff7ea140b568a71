Namespace CardIndex
    ''' <summary>
    ''' What the page hands over for saving generated requests: the documents' names, their content (one text or
    ''' a list), where to save, whether to open them afterwards, whether to join them in one file, and the spouse's
    ''' name for the file name.
    ''' </summary>
    Public Class DocumentExport(Of TDocNames, TContent, TPathToSave, TOpenAfterSave, TSaveAsOne, TSpouseFIO)
        Public Property docNames As TDocNames
        Public Property content As TContent
        Public Property pathToSave As TPathToSave
        Public Property openAfterSave As TOpenAfterSave
        Public Property saveAsOne As TSaveAsOne
        Public Property spouseFIO As TSpouseFIO

        Public Sub New(ByVal docNames As TDocNames, ByVal content As TContent, ByVal pathToSave As TPathToSave,
                       ByVal openAfterSave As TOpenAfterSave, ByVal saveAsOne As TSaveAsOne, ByVal spouseFIO As TSpouseFIO)
            Me.docNames = docNames
            Me.content = content
            Me.pathToSave = pathToSave
            Me.openAfterSave = openAfterSave
            Me.saveAsOne = saveAsOne
            Me.spouseFIO = spouseFIO
        End Sub
    End Class
End Namespace
