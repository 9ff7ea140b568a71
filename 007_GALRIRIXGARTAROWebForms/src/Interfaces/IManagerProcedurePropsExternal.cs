using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedurePropsExternal
    {
        Guid ManProcId { get; }

        Guid ProcedureId { get; }

        GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow ManagerProcedurePropsRow { get; }

        void SetTabReady(string tabFile);

        void OpenKadArbitr(string caseNumber);

        void ReCreateActions();
    }
}
