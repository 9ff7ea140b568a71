using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedureForm : IManagerProcedurePropsExternal
    {
        Guid ManProcId { get; }

        double GetCurrentRatio { get; }

        void OpenModalBackgroundForm(Model.BwFormArgs uiData);

        void DeleteProcedure();
    }
}
