/*
 * Defines the kinds of meeting agenda items, and two contracts: one returns strings about an
 * assembly's participants, representatives and agenda, looked up by GUID identifiers, and one
 * yields content as an untyped object.
 */
namespace GALRIRIX.GARTARO.Model.Assembly{
/// <summary>
/// Тип пункта повестки собрания
/// </summary>
public enum AgendaItemType
{
    /// <summary>
    /// Вопрос не определен
    /// </summary>
    Unknown = 0,
    /// <summary>
    /// Основной вопрос
    /// </summary>
    MainQuestion,
    /// <summary>
    /// Дополнительный вопрос
    /// </summary>
    AdditionalQuestions,
    /// <summary>
    /// Вопрос-запрос
    /// </summary>
    RequestQuestion
}
}
namespace GALRIRIX.GARTARO.Model.Assembly.Interfaces{public interface
IAssemblyDocService{string GetAssemblyRepresentativeCount(System.Guid
	manProcID,System.Guid managerId,System.Guid procedureID,System.Guid debtorId);
		/// <summary>
		/// Takes the same four identifiers as the representative count, and returns its count as a
		/// string.
		/// </summary>
		string GetAssemblyParticipantListCount(System.Guid manProcID,System.Guid managerId
			,System.Guid procedureID,System.Guid debtorId);string
		GenerateRepresentativeXmlDocument(System.Guid assemblyID,bool forAssembly);
		string GetQuestionList(System.Guid manProcID,System.Guid assemblyID);
		string GetAgendaPoints(System.Guid manProcID,System.Guid assemblyID);
		/// <summary>
		/// GetXMLAgenda, on the next line, receives -1 as printNumber when callers omit it.
		/// </summary>
		string GetAgendaPointsAdditional(System.Guid manProcID,System.Guid
			assemblyID);string GetAgendaPointsNew(System.Guid manProcID,System.Guid
			assemblyID);string GetXMLAgenda(System.Guid assemblyID,int printNumber=-1);
		string GetAgendaSimple(System.Guid manProcID,System.Guid assemblyID);
		string GetAgendaList(System.Guid manProcID,System.Guid assemblyID);
		/// <summary>
		/// This summary is keyed by manProcID alone, with no assembly identifier. IContentCollector
		/// returns object, so callers must cast the content.
		/// </summary>
		string GetAssemblyAgendaSummary(System.Guid manProcID);}public interface
	IContentCollector{object GetContent();}}
