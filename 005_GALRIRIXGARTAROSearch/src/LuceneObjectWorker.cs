/*
 * Keeps the Lucene index in step with data rows. Process receives a WorkArgument holding a group
 * name and a list of rows, and passes each row to ProcessRow. ProcessRow converts the name to a
 * SearchResultGroup and casts the row to the row type that group expects. Each handler drops null
 * rows, calls DeleteDocument with the row's key and the group's string, and then calls an
 * AddDocumentFor method to index the row again. Some groups accept several row types and some row
 * types serve several groups, so the group name decides which group string and add method are
 * used.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.ComponentModel;
using System.Reflection;
using Lucene.Net.Index;
using Lucene.Net.Store;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.Standard;
using Lucene.Net.Documents;
using GALRIRIX.GARTARO.Data;
using System.Data.SqlClient;
using System.Windows;
using System.Windows.Controls;
using System.Data.Common;
using Lucene.Net.Util;

namespace GALRIRIX.GARTARO.Search
{
    internal class LuceneObjectWorker : LuceneBaseWorker
    {
        /// <summary>
        /// Pair carried in DoWorkEventArgs.Argument: the group name that ProcessRow converts with
        /// SearchResultGroupConverter, and the rows to index under it. Both properties are set only
        /// by the constructor.
        /// </summary>
        public class WorkArgument
        {
            private string _type;
            private List<DataRow> _rows;

            public WorkArgument(string type, List<DataRow> rows)
            {
                this.Type = type;
                this.Rows = rows;
            }

            public string Type
            {
                get { return this._type; }
                private set { this._type = value; }
            }

            public List<DataRow> Rows
            {
                get { return this._rows; }
                private set { this._rows = value; }
            }
        }

        public LuceneObjectWorker(string dirIndex)
            : base(dirIndex)
        {
        }

        /// <summary>
        /// An argument that is not a WorkArgument, including null, ends the call without any delete
        /// or add.
        /// </summary>
        protected override void Process(DoWorkEventArgs e)
        {
            WorkArgument arg = e.Argument as WorkArgument;
            if (arg == null)
                return;
            // Rows are handled one at a time in list order with no try block, so an exception from
            // one row stops the loop and later rows are not processed; a null Rows list makes the
            // foreach throw NullReferenceException.
            foreach (DataRow row in arg.Rows)
            {
                ProcessRow(row, arg.Type);
            }
        }

        private void ProcessRow(DataRow o, string type)
        {
            // The name is converted once per row, and the resulting group picks both the cast and
            // the handler; for example, under Item an ItemListRow goes to the ItemListRow overload
            // and a DeptorsDebtRow to the DeptorsDebtRow overload, and both are indexed under the
            // Item group string.
            switch (SearchResultGroupConverter.StringToEnum(type))
            {
                case SearchResultGroup.Contacts:
                    this.ProcessContact((ContactDS.ContactRow)o);
                    break;
                case SearchResultGroup.Manager:
                    this.ProcessManager((ManagerDS.ManagerRow)o);
                    break;
                case SearchResultGroup.Action:
                    // Action accepts three row types. Anything that is neither an ActionRow nor an
                    // ActionStatusRow is cast to ViewMngProcActionRow, so a row of another type
                    // throws InvalidCastException there. A null row also reaches that cast, which
                    // succeeds, and the handler then returns.
                    if (o is ActionDS.ActionRow)
                        this.ProccessAction((ActionDS.ActionRow)o);
                    else if (o is ActionStatusDS.ActionStatusRow)
                        this.ProccessAction((ActionStatusDS.ActionStatusRow)o);
                    else
                        this.ProccessAction((ViewMngProcActionDS.ViewMngProcActionRow)o);
                    break;
                case SearchResultGroup.Procedure:
                    this.ProcessProcedure((ManagerProcedureDS.ManagerProcedureRow)o);
                    break;
                case SearchResultGroup.MailIn:
                    this.ProcessMail((MailDS.MailInRow)o);
                    break;
                case SearchResultGroup.MailOut:
                    this.ProcessMail((MailOutDS.MailOutRow)o);
                    break;
                case SearchResultGroup.Item:
                    // Only ItemListRow and DeptorsDebtRow are indexed here; a row of any other
                    // type, or null, reaches the break with nothing done.
                    if (o is ItemListDS.ItemListRow)
                        this.ProccessItem((ItemListDS.ItemListRow)o);
                    else if (o is DeptorsDebtDS.DeptorsDebtRow)
                        this.ProccessItem((DeptorsDebtDS.DeptorsDebtRow)o);
                    break;
                case SearchResultGroup.DocTemplate:
                    // DocumentGroupValuesRow and DocumentRow are both stored under DocTemplate;
                    // other row types are skipped.
                    if (o is DocumentGroupValuesDS.DocumentGroupValuesRow)
                        this.ProcessDocTemplate((DocumentGroupValuesDS.DocumentGroupValuesRow)o);
                    else if (o is DocumentDS.DocumentRow)
                        this.ProcessDoc((DocumentDS.DocumentRow)o);
                    break;
                // Registry and CurrRegistry take the same CreditorClaimRow type, so only the group
                // name decides which group string and which AddDocumentFor method are used.
                case SearchResultGroup.Registry:
                    this.ProcessRegistry((CreditorRegistryDS.CreditorClaimRow)o);
                    break;
                case SearchResultGroup.CurrRegistry:
                    this.ProcessCurrentRegistry((CreditorRegistryDS.CreditorClaimRow)o);
                    break;
                case SearchResultGroup.Finanalyze:
                    this.ProcessFinanalize((FinanalizDS.FinanalizRow)o);
                    break;
                case SearchResultGroup.Agreement:
                    // Both this branch and the Order branch cast everything else to MailOtherRow,
                    // so one MailOtherRow can be indexed as an Agreement, an Order or an OtherDoc
                    // depending on the group name sent with it.
                    if (o is MailAgreementDS.MailAgreementRow)
                        this.ProccessAgreement((MailAgreementDS.MailAgreementRow)o);
                    else
                        this.ProccessAgreement((MailOtherDS.MailOtherRow)o);
                    break;
                case SearchResultGroup.Order:
                    if (o is MailOrderDS.MailOrderRow)
                        this.ProcessOrder((MailOrderDS.MailOrderRow)o);
                    else
                        this.ProcessOrder((MailOtherDS.MailOtherRow)o);
                    break;
                case SearchResultGroup.OtherDoc:
                    this.ProcessOtherDoc((MailOtherDS.MailOtherRow)o);
                    break;
                case SearchResultGroup.Account:
                    this.ProcessAccount((AccountDS.AccountRow)o);
                    break;
                // Transaction and Transfer share AccountTransactionRow and differ only in group
                // string and add method.
                case SearchResultGroup.Transaction:
                    this.ProcessTransaction((AccountDS.AccountTransactionRow)o);
                    break;
                case SearchResultGroup.Transfer:
                    this.ProcessTransfer((AccountDS.AccountTransactionRow)o);
                    break;
                case SearchResultGroup.Assembly:
                    this.ProcessAssembly((AssemblyDS.AssemblyRow)o);
                    break;
                case SearchResultGroup.Analytics:
                    this.ProcessAnalytic((AnalyticsQueryDS.AnalyticsQueryRow)o);
                    break;
                // A group with no case here, including All, throws an Exception naming the type,
                // which also ends Process for the rest of the batch.
                default:
                    throw new Exception(string.Format("Неизвестный тип: {0}",type));
            }
        }

        /// <summary>
        /// Same shape as every handler below: a null row returns at once, DeleteDocument gets the
        /// row's key and the Contacts group string, and only after that is the row indexed again
        /// with AddDocumentForObject.
        /// </summary>
        private void ProcessContact(ContactDS.ContactRow contact)
        {
            if (contact == null)
            {
                return;
            }
            this.DeleteDocument(GetKey(contact), SearchResultGroupConverter.EnumToString(SearchResultGroup.Contacts));
            this.AddDocumentForObject(contact);
        }

        private void ProcessManager(ManagerDS.ManagerRow manager)
        {
            if (manager == null)
                return;
            this.DeleteDocument(GetKey(manager), SearchResultGroupConverter.EnumToString(SearchResultGroup.Manager));
            this.AddDocumentForObject(manager);
        }

        /// <summary>
        /// The view-row overload has no ManagerProcedure check, unlike the ActionStatusRow and
        /// ActionRow overloads below.
        /// </summary>
        private void ProccessAction(ViewMngProcActionDS.ViewMngProcActionRow action)
        {
            if (action == null)
                return;
            this.DeleteDocument(this.GetKey(action), SearchResultGroupConverter.EnumToString(SearchResultGroup.Action));
            this.AddDocumentForObject(action);
        }

        private void ProccessAction(ActionStatusDS.ActionStatusRow action)
        {
            // The row is handled only when ManagerProcedure holds an entry with the same
            // manproc_id; otherwise the handler returns before DeleteDocument, so nothing is
            // deleted or added for it.
            if (action == null || !ManagerProcedure.Any(p => p.manproc_id == action.manproc_id))
                return;
            this.DeleteDocument(this.GetKey(action), SearchResultGroupConverter.EnumToString(SearchResultGroup.Action));
            this.AddDocumentForObject(action);
        }

        private void ProccessAction(ActionDS.ActionRow action)
        {
            // Same ManagerProcedure filter as the ActionStatusRow overload.
            if (action == null || !ManagerProcedure.Any(p => p.manproc_id == action.manproc_id))
                return;
            this.DeleteDocument(this.GetKey(action), SearchResultGroupConverter.EnumToString(SearchResultGroup.Action));
            this.AddDocumentForObject(action);
        }

        private void ProcessProcedure(ManagerProcedureDS.ManagerProcedureRow procedure)
        {
            if (procedure == null)
                return;
            this.DeleteDocument(GetKey(procedure), SearchResultGroupConverter.EnumToString(SearchResultGroup.Procedure));
            this.AddDocumentForObject(procedure);
        }

        private void ProcessMail(MailDS.MailInRow mail)
        {
            if (mail == null)
                return;
            this.DeleteDocument(GetKey(mail), SearchResultGroupConverter.EnumToString(SearchResultGroup.MailIn));
            this.AddDocumentForObject(mail);
        }

        private void ProcessMail(MailOutDS.MailOutRow mail)
        {
            if (mail == null)
                return;
            this.DeleteDocument(GetKey(mail), SearchResultGroupConverter.EnumToString(SearchResultGroup.MailOut));
            this.AddDocumentForObject(mail);
        }

        private void ProccessItem(ItemListDS.ItemListRow i)
        {
            if (i == null)
                return;
            this.DeleteDocument(this.GetKey(i), SearchResultGroupConverter.EnumToString(SearchResultGroup.Item));
            this.AddDocumentForObject(i);
        }

        private void ProccessItem(DeptorsDebtDS.DeptorsDebtRow i)
        {
            if (i == null)
                return;
            this.DeleteDocument(this.GetKey(i), SearchResultGroupConverter.EnumToString(SearchResultGroup.Item));
            this.AddDocumentForObject(i);
        }

        private void ProcessDocTemplate(DocumentGroupValuesDS.DocumentGroupValuesRow template)
        {
            if (template == null)
                return;
            this.DeleteDocument(GetKey(template), SearchResultGroupConverter.EnumToString(SearchResultGroup.DocTemplate));
            this.AddDocumentForObject(template);
        }

        private void ProcessDoc(DocumentDS.DocumentRow doc)
        {
            if (doc == null)
                return;
            // DocumentRow is deleted under the DocTemplate group string, the group whose case
            // routes it here.
            this.DeleteDocument(GetKey(doc), SearchResultGroupConverter.EnumToString(SearchResultGroup.DocTemplate));
            this.AddDocumentForObject(doc);
        }

        private void ProcessRegistry(CreditorRegistryDS.CreditorClaimRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Registry));
            // Registry rows are added through AddDocumentForRegistry rather than
            // AddDocumentForObject.
            this.AddDocumentForRegistry(value);
        }

        private void ProcessCurrentRegistry(CreditorRegistryDS.CreditorClaimRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.CurrRegistry));
            // Same row type as ProcessRegistry, but deleted under the CurrRegistry group string
            // and added by AddDocumentForCurrentRegistry.
            this.AddDocumentForCurrentRegistry(value);
        }

        private void ProcessFinanalize(FinanalizDS.FinanalizRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Finanalyze));
            this.AddDocumentForObject(value);
        }

        /// <summary>
        /// Both agreement overloads delete under the Agreement group string and call the
        /// AddDocumentForAgreement overload for their own row type.
        /// </summary>
        private void ProccessAgreement(MailOtherDS.MailOtherRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Agreement));
            this.AddDocumentForAgreement(value);
        }

        private void ProccessAgreement(MailAgreementDS.MailAgreementRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Agreement));
            this.AddDocumentForAgreement(value);
        }

        private void ProcessOrder(MailOtherDS.MailOtherRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Order));
            this.AddDocumentForOrder(value);
        }

        private void ProcessOrder(MailOrderDS.MailOrderRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Order));
            this.AddDocumentForOrder(value);
        }

        /// <summary>
        /// A MailOtherRow routed as OtherDoc differs from the Agreement and Order paths only in its
        /// group string and add method.
        /// </summary>
        private void ProcessOtherDoc(MailOtherDS.MailOtherRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.OtherDoc));
            this.AddDocumentForOtherDoc(value);
        }

        private void ProcessAccount(AccountDS.AccountRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Account));
            this.AddDocumentForObject(value);
        }

        private void ProcessTransaction(AccountDS.AccountTransactionRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Transaction));
            this.AddDocumentForTransaction(value);
        }

        private void ProcessTransfer(AccountDS.AccountTransactionRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Transfer));
            this.AddDocumentForTransfer(value);
        }

        private void ProcessAssembly(AssemblyDS.AssemblyRow value)
        {
            if (value == null)
                return;
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Assembly));
            this.AddDocumentForObject(value);
        }

        private void ProcessAnalytic(AnalyticsQueryDS.AnalyticsQueryRow value)
        {
            if (value == null)
                return;
            // The delete runs for every non-null analytics row, but the add only when user_email
            // equals AnalyticsQueryBO.CurrentEmailForSearch by an exact, case-sensitive string
            // match; for any other address the handler ends after the delete.
            this.DeleteDocument(GetKey(value), SearchResultGroupConverter.EnumToString(SearchResultGroup.Analytics));
            if (value.user_email == AnalyticsQueryBO.CurrentEmailForSearch)
                this.AddDocumentForObject(value);
        }
    }
}
