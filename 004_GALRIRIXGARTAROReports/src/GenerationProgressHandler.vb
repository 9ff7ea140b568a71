' Shows generation progress by subscribing to a generator's events. Init opens a progress form
' sized to the reported count, each Step advances it, and Finish closes it. Finish also clears the
' reference, so a later Init starts a fresh form. Missing parameters are reported as warnings on
' the main form.
Imports GALRIRIX.GARTARO.Common
Public Class GenerationProgressHandler
   ''' <summary>
   ''' Set only between Init and Finish; Step and Finish check it, so events arriving without an
   ''' Init are ignored.
   ''' </summary>
   Private FormProgress As FormProgressBar = Nothing
   Private m_Generator As BaseGenerator

   Public Sub New(ByVal Generator As BaseGenerator)
      m_Generator = Generator
      AddHandler Generator.DocumentGeneratorInit, AddressOf DocumentGenerator_Init
      AddHandler Generator.DocumentGeneratorStep, AddressOf DocumentGenerator_Step
      AddHandler Generator.DocumentGeneratorFinish, AddressOf DocumentGenerator_Finish
      AddHandler Generator.ParameterNotFound, AddressOf Generator_ParameterNotFound
   End Sub

   Private Sub DocumentGenerator_Init(ByVal sender As Object, ByVal e As DocumentGeneratorInitEventArgs)
      FormProgress = New FormProgressBar(e.Count)
      FormProgress.Show()
      FormProgress.ProgressBar.Value = 0
   End Sub

   Private Sub DocumentGenerator_Step(ByVal Sender As Object, ByVal e As System.EventArgs)
      If FormProgress IsNot Nothing Then
         FormProgress.MakeStep()
      End If
   End Sub

   Private Sub DocumentGenerator_Finish(ByVal Sender As Object, ByVal e As System.EventArgs)
      If FormProgress IsNot Nothing Then
         FormProgress.Close()
      End If
      FormProgress = Nothing
   End Sub

   Private Sub Generator_ParameterNotFound(ByVal Sender As Object, ByVal e As ParameterNotFoundEventArgs)
      ' Raises one warning dialog for each missing parameter name reported.
      Alert.Warning(GAppContext.Instance.MainForm, "Parameter " & e.Name & " not found")
   End Sub

End Class
