/*
 * Declares what a task properties page can call on its form: task and view content, logging,
 * completing or ignoring a task, mail-out and bank printing, Word and envelope output, and
 * publication steps. Task, debtor and procedure ids are passed as strings, such as taskIdAsString,
 * not as Guid values.
 */
using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerTaskPropsExternal
    {
        string GetSroJson();

        string GetSroNameToPadezh(string sroName);

        string GetDateTimeNow();

        void SaveDateAcceptanceApp(string date);

        void OpenProcedureDocCopy();

        void LogError(string log_message);

        void LogDebug(string log_message);

        void DoUpdateManagerTasks();

        void AddBankToMailOut(string jsonText);

        string GetMaskMailOut();

        void PrintBank(string html);

        void PrintRequestArgs(string jsonText, string selectedNumbersJson);

        void PrintRequest(string selectedNumbersJson);

        void OpenFedresursMessageLink(string idAsString);

        string GetLastMailOutNumber();

        void AddToMailOut(string jsonText);

        string GetVersion();

        void OpenUrl(string url);

        string GetTaskProps();

        string GetEfirMessageText();

        /// <summary>
        /// OnForcedIgnoreTask takes the same arguments as this method and also returns a bool.
        /// </summary>
        bool OnCompleteTask(string taskIdAsString, string fullName, bool isHavePopulation, string selectedNumbersJson);

        bool OnForcedIgnoreTask(string taskIdAsString, string fullName, bool isHavePopulation, string selectedNumbersJson);

        bool CloseTaskPropsPanel();

        bool ShowWarningIfDataTransferCannotStart();

        string CheckEfirMessage(string taskIdAsString, string deptorIdAsString);

        string GetViewContent();

        string GetBankContent();

        string UpdateManagerParametrs(string jsonText);

        void StartEfirPublish(string taskIdAsString, string manprocIdAsString, string vel);

        void OpenRequestWordArgs(string jsonText, string selectedNumbersJson);

        /// <summary>
        /// Unlike the packet-request version, this PrintEnvelopes has no returnUserAction
        /// parameter.
        /// </summary>
        void PrintEnvelopes(string jsonText);
    }
}
