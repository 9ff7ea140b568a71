/*
 * Declares report content retrieval, report generation from that content, diagram data passed as
 * JSON, and disposal.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface IFinan
    {
        /// <summary>
        /// Получить контент для отчета
        /// </summary>
        string GetContentForReport();

        void GenerateReport(string content);

        void PushDiagrammArray(string diagramsJson);

        /// <summary>
        /// Dispose is a plain member here rather than IDisposable, so a using statement cannot take
        /// an IFinan and callers must call it explicitly.
        /// </summary>
        void Dispose();
    }
}
