/*
 * Turns an HTML string into a document on a background thread and reports progress through the
 * ProcArgs of the ThreadProc base. Worker writes the UTF-8 bytes to a file with
 * Util.FlushContentToFile. It passes the resulting path through ComBO.HtmlToWord and hands the
 * result to GeneratorUtil.OpenWordDocument.
 */
using System.Text;
using System.Threading;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Interop;
using GALRIRIX.GARTARO.Model;
using GALRIRIX.GARTARO.Reports;
using GALRIRIX.GARTARO.Reports.BO;
using GALRIRIX.Common.Sys;




namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    public class PrintPetition : ThreadProc
    {
        private string content;

        

        /// <summary>
        /// Progress runs over a Count of 20 and cannot be cancelled. The content is stored before
        /// the thread is made, so Worker reads the value from this call.
        /// </summary>
        public void Print(string content)
        {
            ProcArgs.UseReversInc = true;
            ProcArgs.UseAutoInc = true;
            ProcArgs.Count = 20;
            ProcArgs.Position = 0;
            ProcArgs.CanCanceled = false;

            this.content = content;
            CurrentThread = new Thread(Worker);
            this.Start();
        }

        void Worker()
        {
            string path = ComBO.HtmlToWord(Util.FlushContentToFile(Encoding.UTF8.GetBytes(content), ""));

            // Position moves 0, then 10, then 19 out of the Count of 20, and State becomes Ready
            // only after the last step.
            ProcArgs.Position = 10;
            GeneratorUtil.OpenWordDocument(ComBO.HtmlToWord(path));

            ProcArgs.Position = 19;
            ProcArgs.State = State.Ready;   
        }
    }
}
