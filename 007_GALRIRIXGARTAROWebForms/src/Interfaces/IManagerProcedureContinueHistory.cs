using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedureContinueHistory
    {
        string ProcedureContinueDatesJson { get; }

        DateTime? ProcedureContinueDate { get; }

        string GetContent();

        void CloseForm();

        string AddProcedureContinueDate();

        string EditProcedureContinueDate(string continueInfoJson);

        bool ShowConfirmItemDelete();

        void SetContent(string content);

        void OpenInstruction();
    }
}
