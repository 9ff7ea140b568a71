Imports System.Xml
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The debtor's workers (WorkerDS). A worker's name and address are those of his contact
    ''' (Worker.contact_id, a person); the rest is the worker's own. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class WorkerBO

        Private Const SelectSql As String =
            "SELECT w.*, c.firstname, c.lastname, c.middlename, c.post_index, c.region1, c.city, c.a_address " &
            "FROM Worker w LEFT JOIN Contact c ON c.contact_id = w.contact_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As WorkerDS
            Try
                Dim ds As New WorkerDS()
                DataAccess.Fill(ds.Worker, SelectSql & where & " ORDER BY c.lastname, c.firstname, c.middlename", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка работников", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal workerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As WorkerDS
            Return Load("WHERE w.worker_id = @p0", trans, workerId)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As WorkerDS
            Return Load("WHERE w.deptor_id = @p0", trans, deptorId)
        End Function

        ''' <summary>The debtor's workers not dismissed by the date.</summary>
        Public Shared Function GetWorkerByDateDeptorId(ByVal deptorId As Guid, ByVal [date] As DateTime) As WorkerDS
            Return Load("WHERE w.deptor_id = @p0 AND (NOT COALESCE(w.fired, FALSE) OR w.date_fired > @p1)", Nothing, deptorId, [date])
        End Function

        ''' <summary>"Фамилия Имя Отчество" of the worker; empty when there is none.</summary>
        Public Shared Function GetWorkerName(ByVal workerId As Guid) As String
            Dim ds = GetById(workerId)
            If ds.Worker.Count = 0 Then Return String.Empty
            Dim row = ds.Worker(0)
            Return StringUtils.FullName(DBCommon.StringDBValue(row, "firstname"), DBCommon.StringDBValue(row, "middlename"), DBCommon.StringDBValue(row, "lastname"))
        End Function

        ''' <summary>Saves the new workers; a worker without a contact of his own gets one (a person) with his name and address.</summary>
        Public Shared Sub Create(ByVal ds As WorkerDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                Dim contacts As New ContactDS()
                For Each row In ds.Worker.Where(Function(w) w.RowState = DataRowState.Added)
                    If Not row.Iscontact_idNull() AndAlso ContactBO.GetById(row.contact_id, trans).Contact.Count > 0 Then Continue For
                    Dim contact = ContactBO.NewContactRow(contacts)
                    contacts.Contact.AddContactRow(contact)
                    If Not row.Iscontact_idNull() Then contact.contact_id = row.contact_id
                    contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Physical)
                    For Each column In {"firstname", "lastname", "middlename", "post_index", "region1", "city", "a_address"}
                        contact(column) = row(column)
                    Next
                    row.contact_id = contact.contact_id
                Next
                ContactBO.Create(contacts, trans)
                DataAccess.Update(ds.Worker, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при создании работника", ex)
            End Try
        End Sub

        ''' <summary>Records the date of the order of dismissal of the workers.</summary>
        Public Shared Sub DismissWorkersByDate(ByVal workerIds As IEnumerable(Of Guid), ByVal orderDate As DateTime)
            For Each workerId In workerIds
                DataAccess.Execute("UPDATE Worker SET order_date = @p1 WHERE worker_id = @p0", Nothing, workerId, orderDate)
            Next
        End Sub

        ''' <summary>
        ''' The worker as the templates read him (&lt;worker&gt; with fio, position, snils, address,
        ''' dates); Nothing for a worker dismissed before the procedure began.
        ''' </summary>
        Public Shared Function PrepareWorkerNode(ByVal worker As WorkerDS.WorkerRow, ByVal xdoc As XmlDocument, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As XmlNode
            If Not worker.IsfiredNull() AndAlso worker.fired AndAlso Not worker.Isdate_firedNull() AndAlso procedure IsNot Nothing AndAlso
               Not procedure.Isprocedure_startNull() AndAlso worker.date_fired < procedure.procedure_start Then Return Nothing
            Dim value = Function(column As String) DBCommon.StringDBValue(worker, column)
            Dim node = xdoc.CreateElement("worker")
            Dim add = Sub(name As String, text As String)
                          Dim child = xdoc.CreateElement(name)
                          child.InnerText = text
                          node.AppendChild(child)
                      End Sub
            add("id", worker.worker_id.ToString())
            add("fio", StringUtils.FullName(value("firstname"), value("middlename"), value("lastname")))
            add("lastname", value("lastname"))
            add("firstname", value("firstname"))
            add("middlename", value("middlename"))
            add("position", value("position"))
            add("snils", value("snils"))
            add("address", StringUtils.Address(value("post_index"), value("region1"), value("city"), value("a_address")))
            add("date_fired", If(worker.Isdate_firedNull(), String.Empty, worker.date_fired.ToString("dd.MM.yyyy")))
            add("order_date", If(worker.Isorder_dateNull(), String.Empty, worker.order_date.ToString("dd.MM.yyyy")))
            add("date_notification", If(worker.Isdate_notificationNull(), String.Empty, worker.date_notification.ToString("dd.MM.yyyy")))
            Return node
        End Function

        ''' <summary>The debtor's workers of the procedure as &lt;workers&gt; XML.</summary>
        Public Shared Function GetWorkersXmlDocument(ByVal deptorId As Guid, ByVal manProcId As Guid) As String
            Dim xdoc As New XmlDocument()
            Dim root = xdoc.AppendChild(xdoc.CreateElement("workers"))
            Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            For Each worker In GetByDeptorId(deptorId).Worker
                Dim node = PrepareWorkerNode(worker, xdoc, procedure)
                If node IsNot Nothing Then root.AppendChild(node)
            Next
            Return xdoc.InnerXml
        End Function

    End Class

End Namespace
