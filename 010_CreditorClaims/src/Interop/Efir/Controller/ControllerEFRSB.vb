Namespace Interop.Efir.Controller
''' <summary>
''' The message types of the Fedresurs register as the register's forms name them, by the code of
''' the type chooser (Efrsb_message_type.db_value); a code with no form of its own is a plain
''' message on Fedresurs.
''' </summary>
Public NotInheritable Class ControllerEFRSB

    Private Sub New()
    End Sub

    Private Shared ReadOnly MessageTypes As New Dictionary(Of String, String) From {
        {"a", "Сообщение о судебном акте"},
        {"b", "Сообщение о проведении торгов"},
        {"c", "Сообщение о собрании кредиторов"},
        {"d", "Сообщение о результате проведения СК"},
        {"q", "Сообщение о заседании комитета кредиторов"},
        {"r", "Сообщение о результатах заседания комитета кредиторов"},
        {"о", "Сообщение о собрании работников, бывших работников должника"},
        {"п", "Сообщение о результатах собрания работников, бывших работников должника"},
        {"6", "Сообщение о собрании участников строительства"},
        {"7", "Сообщение о результатах собрания участников строительства"},
        {"m", "Сообщение о результатах инвентаризации имущества должника"},
        {"n", "Сообщение об оценке имущества"},
        {"а", "Сообщение о признаках преднамеренного или фиктивного банкротства"},
        {"л", "Сообщение о заявлении о привлечении к субсидиарной ответственности"},
        {"м", "Сообщение о судебном акте о привлечении к субсидиарной ответственности"}}

    ''' <summary>The types named here (code, name), for choosing a type when the register's catalog can't be had.</summary>
    Public Shared Function GetKnownMessageTypes() As IEnumerable(Of KeyValuePair(Of String, String))
        Return MessageTypes
    End Function

    Public Shared Function GetMessageTypeFromForm(ByVal code As String) As String
        Dim name As String = Nothing
        Return If(code IsNot Nothing AndAlso MessageTypes.TryGetValue(code, name), name, "Сообщение на Федресурсе")
    End Function
End Class
End Namespace
