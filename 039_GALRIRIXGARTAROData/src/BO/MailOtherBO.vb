' Gives data access to the MailOther table, which three document types share. Every read passes
' through Fill, which puts SELECT * FROM MailOther before the caller's WHERE text. Every write
' passes through Save, which notes the first added row's id and then hands the table to
' DataAccess.Update. The overloads of FindDocument and GetNextMailNumber that take a type serve
' MailOrderBO, and the parameterless ones fix the type to other. Errors from Fill, Save and
' GetByFilter come back as BOException, while FindDocument, GetNextMailNumber and Delete let them
' pass unwrapped.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The other letters of a procedure (MailOther, document_type 5); the table also holds the
    ''' orders (4, MailOrderBO) and agreements (3, MailAgreementBO). Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class MailOtherBO

        Private Sub New()
        End Sub

        ''' <summary>Fills the table from MailOther (all types: documentType Nothing).</summary>
        Friend Shared Function Fill(Of T As DataTable)(ByVal table As T, ByVal where As String, ByVal ParamArray args() As Object) As T
            Try
                ' The where text is placed after a trailing space, so an empty string reads every
                ' row of every type; the values in args fill the @p0, @p1 placeholders that text
                ' uses.
                Return DataAccess.Fill(table, "SELECT * FROM MailOther " & where, Nothing, args)
            Catch ex As Exception
                Throw New BOException("Ошибка при получении прочей корреспонденции", ex)
            End Try
        End Function

        ''' <summary>The row made from the generated document, of the given type, Guid.Empty if none.</summary>
        Friend Shared Function FindDocument(ByVal originalDocumentId As Guid, ByVal documentType As MailOtherDS.document_enum) As Guid
            ' The enum is sent as a Short to compare with document_type; LIMIT 1 returns any one
            ' row when several were made from the same document.
            Dim value = DataAccess.ExecuteScalar("SELECT mail_id FROM MailOther WHERE original_document_id = @p0 AND document_type = @p1 LIMIT 1",
                                                 Nothing, originalDocumentId, CShort(documentType))
            ' A missing row gives Nothing and a NULL mail_id gives DBNull, and both map to
            ' Guid.Empty.
            Return If(value Is Nothing OrElse IsDBNull(value), Guid.Empty, CType(value, Guid))
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid, ByVal documentType As MailOtherDS.document_enum) As Long
            ' Only rows of this procedure and type whose mail_number is all digits count, with the
            ' type's number appended as literal SQL text; for example "7", "12" and "A-3" give 12
            ' + 1 = 13, and no numeric rows give 0 + 1 = 1.
            Return MailOutBO.MaxNumber("MailOther", manProcId, Nothing, " AND document_type = " & CShort(documentType).ToString()) + 1
        End Function

        ''' <summary>Writes the table's changes and returns the id of the first new row.</summary>
        Friend Shared Function Save(ByVal table As DataTable) As Guid
            Try
                ' The id is read before the update, while the row is still marked Added; only the
                ' first added row's id is returned even when several are added.
                Dim added = table.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) r.RowState = DataRowState.Added)
                Dim id = If(added Is Nothing, Guid.Empty, CType(added("mail_id"), Guid))
                DataAccess.Update(table, Nothing)
                Return id
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении прочей корреспонденции", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal mailId As Guid) As MailOtherDS
            Dim ds As New MailOtherDS()
            Fill(ds.MailOther, "WHERE mail_id = @p0", mailId)
            Return ds
        End Function

        ''' <summary>The row mailId if it is of the registry mailType (MailTypeEnum); any row for another kind.</summary>
        Public Shared Function GetByIdAndType(ByVal mailId As Guid, ByVal mailType As DBCommon.MailTypeEnum) As MailOtherDS
            Dim ds As New MailOtherDS()
            ' Agreement and Other add a type condition, so a row of another type yields an empty
            ' table; any other mailType, orders included, reads by id alone.
            Select Case mailType
                Case DBCommon.MailTypeEnum.Agreement
                    Fill(ds.MailOther, "WHERE mail_id = @p0 AND document_type = @p1", mailId, CShort(MailOtherDS.document_enum.agreement))
                Case DBCommon.MailTypeEnum.Other
                    Fill(ds.MailOther, "WHERE mail_id = @p0 AND document_type = @p1", mailId, CShort(MailOtherDS.document_enum.other))
                Case Else
                    Fill(ds.MailOther, "WHERE mail_id = @p0", mailId)
            End Select
            Return ds
        End Function

        ''' <summary>The procedure's rows of one document type that pass the grid's filter.</summary>
        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal documentType As MailOtherDS.document_enum, ByVal filterWhere As String, ByVal filterParams As IEnumerable) As MailOtherDS
            Try
                Dim ds As New MailOtherDS()
                ' filterWhere goes right after the table name, so a non-empty one has to carry its
                ' own WHERE keyword; the filter's named parameters are added next to @p0 and @p1.
                MailOutBO.FillFiltered(ds.MailOther, "SELECT * FROM MailOther" &
                                       MailOutBO.JoinWhere(filterWhere, "manproc_id = @p0 AND document_type = @p1") & " ORDER BY send_date",
                                       filterParams, manProcId, CShort(documentType))
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении прочей корреспонденции", ex)
            End Try
        End Function

        Public Shared Function GetAllForSearch() As MailOtherDS
            Dim ds As New MailOtherDS()
            ' The empty condition reads all rows of all three document types.
            Fill(ds.MailOther, "")
            Return ds
        End Function

        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            Return FindDocument(originalDocumentId, MailOtherDS.document_enum.other)
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid) As Long
            Return GetNextMailNumber(manProcId, MailOtherDS.document_enum.other)
        End Function

        ''' <summary>A new letter with its own id and type, not yet added to the table.</summary>
        Public Shared Function NewMailOtherRow(ByVal ds As MailOtherDS) As MailOtherDS.MailOtherRow
            Dim row = ds.MailOther.NewMailOtherRow()
            row.mail_id = Guid.NewGuid()
            row.document_type = MailOtherDS.document_enum.other
            Return row
        End Function

        Public Shared Function Create(ByVal ds As MailOtherDS) As Guid
            Return Save(ds.MailOther)
        End Function

        Public Shared Sub Update(ByVal ds As MailOtherDS)
            Save(ds.MailOther)
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            ' Deletes by id alone, with no check of document_type.
            DataAccess.Execute("DELETE FROM MailOther WHERE mail_id = @p0", Nothing, mailId)
        End Sub

    End Class

End Namespace
