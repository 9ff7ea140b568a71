/*
 * Builds the creditor list for an assembly notification pack. The constructor resolves the
 * assembly from the args dictionary, then the procedure row that assembly belongs to, then the
 * assembly date. GetContent later uses that stored state to fetch a JSON string from JsonDBFactory
 * and wraps it in a ParticipantList. The debtor's builder flag is read when GetContent runs, and
 * it decides which of two creditor queries is used.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Web.Script.Serialization;
using ParticipantRecords;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.AssemblyDSTableAdapters;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Assembly.Interfaces;

namespace GALRIRIX.GARTARO.Model.Assembly.JsonFactory
{
    public class NotifyPackContentCollector : IContentCollector
    {

        private readonly DateTime _assemblyDate;
        private readonly Guid _managerProcedureID;
        private readonly AssemblyDS.AssemblyRow _assemblyRow;
        private readonly ManagerProcedureDS.ManagerProcedureRow _procedureRow;

        /// <summary>
        /// Создает новый экземпляр класса
        /// </summary>
        /// <param name="args">Набор входных параметров.
        /// <para>Должны быть определены два параметра: "idСобрания" и "датаСобрания"</para>
        /// </param>
        public NotifyPackContentCollector(IDictionary<string, string> args)
        {
            // Any failure in this block reaches callers only as the wrapping Exception below, with
            // the cause as its inner exception. Examples are a missing key in args, which raises
            // KeyNotFoundException, and an id that is not a Guid, which raises FormatException.
            try
            {
                Guid assemblyID = new Guid(args["idСобрания"]);
                AssemblyDS assemblyDataSet = AssemblyBO.GetByID(assemblyID);
                if (assemblyDataSet.Assembly[0] != null)
                    _assemblyRow = assemblyDataSet.Assembly[0];
                if (_assemblyRow != null)
                {
                    _managerProcedureID = _assemblyRow.manproc_id;
                    // The procedure row is looked up only when an assembly row was found, so
                    // _procedureRow can stay null.
                    _procedureRow = ManagerProcedureBO.GetByManProcId(_managerProcedureID, null).ManagerProcedure[0];
                }
                // The date is chosen in order: the args value if it parses, then the assembly's
                // own date if the row has one, then the current time. Example: with "датаСобрания"
                // = "abc" and assembly_date set, the result is assembly_date.
                if (!DateTime.TryParse(args["датаСобрания"], out _assemblyDate))
                {
                    if (_assemblyRow != null && !_assemblyRow.Isassembly_dateNull())
                        _assemblyDate = _assemblyRow.assembly_date;
                    else
                        _assemblyDate = DateTime.Now;

                }
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при получении собрания по его ID", e);
            }
        }

        public object GetContent()
        {
            return new ParticipantList<string>(GetCreditorsPackByType(_managerProcedureID, _assemblyDate));
        }

        private string GetCreditorsPackByType(Guid managerProcedureID, DateTime assemblyDate)
        {
            // This reads _procedureRow, which is set only when the constructor found the assembly
            // row.
            bool isBuilder = DeptorBO.IsBuilder(_procedureRow.deptor_id, null);
            if (isBuilder)
                return JsonDBFactory.GetCreditorsBuildersForNotification(managerProcedureID, assemblyDate);
            else
                return JsonDBFactory.GetCreditorsThirdStageForNotification(managerProcedureID, assemblyDate);
        }
    }
}
