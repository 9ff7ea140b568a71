/*
 * Builds absolute paths to the HTML pages shipped next to the running assembly. Every property
 * recomputes its path from ApplicationPath on each read, so nothing is cached. Most pages hang off
 * FormsPath, while BankruptcyPetitionPhysicalPath hangs off HtmlPath and IndexHtmlPath off the
 * assembly folder itself. Path.Combine only joins strings, so nothing here checks that a file
 * exists.
 */
using System;
using System.Reflection;
using System.IO;

namespace GALRIRIX.GARTARO.WebForms.Helpers
{
    public static class PathHelper
    {

        /// <summary>
        /// Folder of the assembly that contains this class, read from its Location on every call.
        /// </summary>
        public static string ApplicationPath {
            get {
                return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
        }

        /// <summary>
        /// The index page inside FormsPath, not the one IndexHtmlPath gives in the assembly folder.
        /// </summary>
        public static string Index
        {
            get
            {
                return Path.Combine(FormsPath, "index.html");
            }
        }


        /// <summary>
        /// Path.Combine keeps the forward slash as written. For an assembly in folder D the result
        /// is D\html/Forms\Assembly/index.html.
        /// </summary>
        public static string AssemblyIndex
        {
            get
            {
                string path = Path.Combine(FormsPath, "Assembly/index.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }

        /// <summary>
        /// Written with a backslash where its neighbours use forward slashes; on Windows both act
        /// as folder separators.
        /// </summary>
        public static string RegistryIndex
        {
            get
            {
                string path = Path.Combine(FormsPath, "Registry\\index.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }




        /// <summary>
        /// Index page of the FA folder under FormsPath.
        /// </summary>
        public static string FAIndexPath 
        { 
            get 
            {
                string path = Path.Combine(FormsPath, "FA/index.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;   
            } 
        }

        /// <summary>
        /// Lies under HtmlPath, one level above FormsPath, unlike the other pages: for folder D it
        /// is D\html\Bankrot/index.html.
        /// </summary>
        public static string BankruptcyPetitionPhysicalPath
        {

            get
            {
                return Path.Combine(HtmlPath, "Bankrot/index.html");
            }
        }

        /// <summary>
        /// The html folder next to the assembly and the parent of FormsPath.
        /// </summary>
        public static string HtmlPath
        {

            get
            {
                return Path.Combine(ApplicationPath, "html");
            }
        }

        /// <summary>
        /// Base of nearly every page path here and of GetPath, so changing it moves all of them at
        /// once.
        /// </summary>
        public static string FormsPath
        {

            get
            {
                return Path.Combine(ApplicationPath, "html/Forms");
            }
        }

        /// <summary>
        /// index.html directly in the assembly folder, outside the html folder.
        /// </summary>
        public static string IndexHtmlPath
        {

            get
            {
                string path = Path.Combine(ApplicationPath, "index.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }

        /// <summary>
        /// Joins a caller's relative path to the assembly folder rather than to FormsPath. A rooted
        /// htmlPath comes back unchanged, and a null one throws ArgumentNullException.
        /// </summary>
        public static string GetHtmlPath(string htmlPath)
        {
            return Path.Combine(ApplicationPath, htmlPath);
        }

        /// <summary>
        /// Procedure creation form in the screateprocedure folder of FormsPath.
        /// </summary>
        public static string CreateProcedureHtmlPath
        {
            get
            {
                string path = Path.Combine(FormsPath, "screateprocedure/createprocedureform.html");



                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }

        /// <summary>
        /// Finish page in the same screateprocedure folder as CreateProcedureHtmlPath.
        /// </summary>
        public static string CreateProcedureFinishHtmlPath
        {
            get
            {
                string path = Path.Combine(FormsPath, "screateprocedure/procedureCreateFinish.html");



                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }

        /// <summary>
        /// Request view page in the srequest folder of FormsPath.
        /// </summary>
        public static string PacketRequestHtmlPath
        {
            get
            {
                string path = Path.Combine(FormsPath, "srequest/srequestView.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }

        /// <summary>
        /// Index page of the Biddings folder under FormsPath.
        /// </summary>
        public static string BiddingHtmlPath
        {
            get
            {
                string path = Path.Combine(FormsPath, "Biddings/index.html");

                return string.IsNullOrEmpty(path) ? string.Empty : path;
            }
        }


      
        // The pages of the licence and manager screens, in the install folder like the others.
        public static string TrialExpiredIndexPath { get { return Path.Combine(FormsPath, "TrialExpired/index.html"); } }

        /// <summary>
        /// Each of these one-line properties joins FormsPath with a folder and index.html, so for
        /// folder D this one is D\html/Forms\ManagerSearch/index.html.
        /// </summary>
        public static string ManagerSearchIndexPath { get { return Path.Combine(FormsPath, "ManagerSearch/index.html"); } }

        public static string AdditionManagerIndexPath { get { return Path.Combine(FormsPath, "AdditionManager/index.html"); } }

        public static string BlockingWorkplaceIndexPath { get { return Path.Combine(FormsPath, "BlockingWorkplace/index.html"); } }

        public static string FastCreateProcedureHtmlPath { get { return Path.Combine(FormsPath, "FastCreateProcedure/index.html"); } }

        public static string FaPhysBancrDocIndexPath { get { return Path.Combine(FormsPath, "FaPhysBancrDoc/index.html"); } }

        // The pages of the procedure, exchange and move screens.
        public static string ManagerProcedureProps { get { return Path.Combine(FormsPath, "ManagerProcedureProps/index.html"); } }

        /// <summary>
        /// ManagerProcedureMove and ManagerProcedureMoveRItoRD point to separate folders, each with
        /// its own index page.
        /// </summary>
        public static string ManagerProcedureMove { get { return Path.Combine(FormsPath, "ManagerProcedureMove/index.html"); } }

        public static string ManagerProcedureMoveRItoRD { get { return Path.Combine(FormsPath, "ManagerProcedureMoveRItoRD/index.html"); } }

        public static string ProcedureContinueHistory { get { return Path.Combine(FormsPath, "ProcedureContinueHistory/index.html"); } }

        public static string DataExchangeHtmlPath { get { return Path.Combine(FormsPath, "DataExchange/index.html"); } }

        public static string ExchangeNewProcedureHtmlPath { get { return Path.Combine(FormsPath, "ExchangeNewProcedure/index.html"); } }

        /// <summary>
        /// The folder is CourtDocuments, not the property's own name, so search by folder name when
        /// tracing this page.
        /// </summary>
        public static string CourtDocsHtmlPath { get { return Path.Combine(FormsPath, "CourtDocuments/index.html"); } }

        public static string ManagerReportPreviewIndexPath { get { return Path.Combine(FormsPath, "ManagerReportPreview/index.html"); } }

        // The pages of the debtor, deals and personal-data screens.
        public static string DebtorIndex { get { return Path.Combine(FormsPath, "Debtor/index.html"); } }

        public static string DebtorCardPropsIndexPath { get { return Path.Combine(FormsPath, "DebtorCardProps/index.html"); } }

        public static string DealsIndex { get { return Path.Combine(FormsPath, "Deals/index.html"); } }

        public static string FaPersonParamsIndexPath { get { return Path.Combine(FormsPath, "FaPersonParams/index.html"); } }

        // The pages of the accounting, subscription and terms screens.
        public static string AccountPropsIndex { get { return Path.Combine(FormsPath, "AccountProps/index.html"); } }

        public static string AccountTransactionOutcomePath { get { return Path.Combine(FormsPath, "AccountTransactionOutcome/index.html"); } }

        public static string SubscriptionExpiredIndexPath { get { return Path.Combine(FormsPath, "SubscriptionExpired/index.html"); } }

        public static string TermsNewProcedureHtmlPath { get { return Path.Combine(FormsPath, "TermsNewProcedure/index.html"); } }

        public static string FormationRegisterCreditorsClaimsHtmlPath { get { return Path.Combine(FormsPath, "FormationRegisterCreditorsClaims/index.html"); } }

        public static string MassRepaymentHtmlPath { get { return Path.Combine(FormsPath, "MassRepayment/index.html"); } }

        // The pages of the manager's task list and of one task's details.
        public static string ManagerTaskListHtmlPath { get { return Path.Combine(FormsPath, "ManagerTaskList/index.html"); } }

        public static string ManagerTaskPropsHtmlPath { get { return Path.Combine(FormsPath, "ManagerTaskProps/index.html"); } }

        /// <summary>A page under the forms folder, given by its relative path.</summary>
        public static string CommAssemblyIndex { get { return Path.Combine(FormsPath, "CommAssembly/index.html"); } }

        public static string AssmblyWorkerIndex { get { return Path.Combine(FormsPath, "AssemblyWorker/index.html"); } }

        public static string AssemblyDevelopersIndex { get { return Path.Combine(FormsPath, "AssemblyDevelopers/index.html"); } }

        public static string CreditorMeetingNotification { get { return Path.Combine(FormsPath, "CreditorMeetingNotification/index.html"); } }

        /// <summary>
        /// Returns the index page of the CreditorsNotification folder; despite the name, it is only
        /// a path string.
        /// </summary>
        public static string CreditorsNotificationForm { get { return Path.Combine(FormsPath, "CreditorsNotification/index.html"); } }

        public static string WorkersNotificationPath { get { return Path.Combine(FormsPath, "WorkersNotification/index.html"); } }

        public static string PlanningSectionPath { get { return Path.Combine(FormsPath, "PlanningSection/index.html"); } }

        /// <summary>
        /// Like GetHtmlPath but rooted at FormsPath: "X/index.html" gives D\html/Forms\X/index.html
        /// for folder D, and a rooted argument comes back unchanged.
        /// </summary>
        public static string GetPath(string relativePath)
        {
            return Path.Combine(FormsPath, relativePath);
        }
    }
}
