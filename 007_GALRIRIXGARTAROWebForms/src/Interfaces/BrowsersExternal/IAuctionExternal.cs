using System.Runtime.InteropServices;

namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    
    /// <summary>
    /// ComVisible lets the embedded browser page call these members through its external object.
    /// </summary>
    [ComVisible(true)]
    public interface IAuctionExternal
    {
        /// <summary>
        /// Member names keep the global_external_GARTARO_ prefix because page script calls them by
        /// exact name.
        /// </summary>
        void global_external_GARTARO_SaveBiddings(string json);

        string global_external_GARTARO_LoadBiddings();

        string global_external_GARTARO_GetKMObjects();

        string global_external_GARTARO_GetProcedureData();

        /// <summary>
        /// Takes an untyped script object, so its shape is set only by the calling page.
        /// </summary>
        void ajax(object options);

        /// <summary>
        /// Отсылка готового Word-документа для Предложений о цене
        /// </summary>
        void openBiddingProposalToWord(string content, string title);

        /// <summary>
        /// Отправка сообщения через ЕФРСБ о приеме/отказе в заявки на торгах
        /// </summary>
        void messageToEfrsb(string content);

        /// <summary>
        /// Удаляет массив ID лотов
        /// </summary>
        void deleteLot(string content);
    }


}
