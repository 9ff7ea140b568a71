Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The groups of templates (DocumentGroup) that belong to a kind of meeting: 10 and 13 the
    ''' creditors' meeting (electronic, several), 14 and 15 the builders' meeting, 11 the
    ''' creditors' committee, 12 the workers' meeting.
    ''' </summary>
    Public NotInheritable Class DocumentGroupBO

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentOnAssembly As List(Of Guid)
            Get
                Return Groups(10, 13)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentsOnBuildings As List(Of Guid)
            Get
                Return Groups(14, 15)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentsOnCommCreditors As List(Of Guid)
            Get
                Return Groups(11)
            End Get
        End Property

        Public Shared ReadOnly Property DocumentsOnWorkerCreditors As List(Of Guid)
            Get
                Return Groups(12)
            End Get
        End Property

        Private Shared Function Groups(ByVal ParamArray numbers() As Long) As List(Of Guid)
            Return numbers.Select(Function(n) Common.Util.ConvertLongToGuid(n)).ToList()
        End Function

    End Class

End Namespace
