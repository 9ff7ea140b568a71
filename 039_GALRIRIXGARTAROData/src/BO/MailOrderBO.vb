' Reads, numbers, creates, saves and deletes orders by handing each call to MailOtherBO with the
' order document type; the class keeps no state of its own. The caller gets a row from
' NewMailOrderRow, sets its fields, adds it to ds.MailOrder and then calls Create, which writes
' the table and returns the id of the first added row.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The orders of a procedure: the MailOther rows of document_type 4 (see MailOtherBO).</summary>
    Public NotInheritable Class MailOrderBO

        ''' <summary>
        ''' Only shared members, so the class is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal mailId As Guid) As MailOrderDS
            Dim ds As New MailOrderDS()
            ' The condition is on mail_id alone, not on document_type, so the id of an agreement
            ' or other letter also fills the order table.
            MailOtherBO.Fill(ds.MailOrder, "WHERE mail_id = @p0", mailId)
            Return ds
        End Function

        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            Return MailOtherBO.FindDocument(originalDocumentId, MailOtherDS.document_enum.order)
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid) As Long
            Return MailOtherBO.GetNextMailNumber(manProcId, MailOtherDS.document_enum.order)
        End Function

        ''' <summary>A new order with its own id and type, not yet added to the table.</summary>
        Public Shared Function NewMailOrderRow(ByVal ds As MailOrderDS) As MailOrderDS.MailOrderRow
            Dim row = ds.MailOrder.NewMailOrderRow()
            row.mail_id = Guid.NewGuid()
            row.document_type = MailOtherDS.document_enum.order
            Return row
        End Function

        Public Shared Function Create(ByVal ds As MailOrderDS) As Guid
            ' Returns Guid.Empty when the table holds no added row.
            Return MailOtherBO.Save(ds.MailOrder)
        End Function

        Public Shared Sub Update(ByVal ds As MailOrderDS)
            MailOtherBO.Save(ds.MailOrder)
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            ' Deletes by id whatever the row's document_type.
            MailOtherBO.Delete(mailId)
        End Sub

    End Class

End Namespace
