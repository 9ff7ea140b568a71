/*
 * Saves a manager, a debtor and a procedure linking them through the business-object classes into
 * the database that DatabaseFixture opens. It then builds a WebDocumentsBrowser for a new document
 * id over the saved procedure's id. The browser must return the document id and the procedure's
 * type id. Its content JSON must hold the JSON passed in under data, next to a common section. A
 * custom content request with null data must give an empty customData object.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GARTARO.Web.Documents.Browser;
using Xunit;

namespace WebForms.Tests
{
    public class DocumentsBrowserTests : IClassFixture<DatabaseFixture>
    {
        [Fact]
        public void BridgeHandsThePageTheProcedureAndItsPrintData()
        {
            var managers = new ManagerDS();
            var manager = ManagerBO.NewManagerRow(managers);
            manager.lastname = "Петров";
            managers.Manager.AddManagerRow(manager);
            // The manager is saved first, so its id exists before the procedure row refers to it.
            ManagerBO.Update(managers);
            var deptors = new DeptorDS();
            deptors.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptors));
            deptors.Deptor[deptors.Deptor.Count - 1].name = "ООО Ромашка";
            var procedures = new ManagerProcedureDS();
            var procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures);
            procedures.ManagerProcedure.AddManagerProcedureRow(procedure);
            // DeptorBO.Create returns the debtor's id, and that id goes straight into the
            // procedure row.
            procedure.deptor_id = DeptorBO.Create(deptors);
            procedure.manager_id = manager.manager_id;
            procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs);
            procedure.procedure_start = new DateTime(2024, 3, 1);
            // The browser is built on the id that Create returns, yet GetProcedureID must hand
            // back procedure_id, the type set above.
            Guid manProcId = ManagerProcedureBO.Create(procedures);
            string documentId = Guid.NewGuid().ToString();

            using (var browser = new WebDocumentsBrowser(documentId, manProcId, "{\"title\":\"Уведомление\"}"))
            {
                Assert.Equal(documentId, browser.GetDocumentID());
                Assert.Equal(procedure.procedure_id.ToString(), browser.GetProcedureID());
                var content = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(browser.GetContent());
                Assert.Equal("Уведомление", ((Dictionary<string, object>)content["data"])["title"]);
                Assert.True(content.ContainsKey("common"));
                Assert.Equal("{\"customData\":{}}", browser.GetCustomContent("voteList", null));
            }
        }
    }
}
