' Report generator that adds no behaviour of its own: its constructor only passes its five GUID
' identifiers on to BaseGenerator.
Imports GALRIRIX.GARTARO.Reports
Namespace Global.A
    Friend Class GeneratorDocumentYear
        Inherits GALRIRIX.GARTARO.Reports.BaseGenerator
        Sub New(ByVal ADocumentID As System.Guid, ByVal AManProcID As System.Guid, ByVal AManagerID As System.Guid, ByVal AProcedureID As System.Guid, ByVal ADeptorID As System.Guid)
            MyBase.New(ADocumentID, AManProcID, AManagerID, ADeptorID, AProcedureID)
        End Sub
    End Class
End Namespace
