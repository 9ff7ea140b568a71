' Holds up to four import tables for a creditor load, a primary and a secondary one each for
' natural persons and for legal entities; each starts as Nothing.
Namespace AccountTransactionCommit

    Friend Class CreditorTables

        Friend PersonTable As GALRIRIX.GARTARO.Interop.ImportCreditorTable = Nothing
        Friend PersonSecondaryTable As GALRIRIX.GARTARO.Interop.ImportCreditorTable = Nothing
        Friend EntityTable As GALRIRIX.GARTARO.Interop.ImportCreditorTable = Nothing
        Friend EntitySecondaryTable As GALRIRIX.GARTARO.Interop.ImportCreditorTable = Nothing

    End Class

End Namespace
