Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>
''' The appraisers' results the financial analysis page was opened with (JSON), kept key by key
''' as the page wrote them, so they go back to it unchanged.
''' </summary>
Public Class DebtorPersonParamsFAModel
    Inherits Dictionary(Of String, Object)
End Class
End Namespace
