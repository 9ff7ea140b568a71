namespace GALRIRIX.GARTARO.WebForms.Forms.SRequestBank
{
    /// <summary>
    /// Bank request bridge; unlike the agency version, the last number comes back as one string and
    /// mail info as a single argument.
    /// </summary>
    public interface IExternalPacketRequestBank
    {
        string GetViewName();
        string GetViewContent();

        /// <summary>
        /// Вернет форму создания запросов в банки
        /// </summary>
        string LoadPacketRequestBankForm();

        string GetMaskMailOut();

        /// <summary>
        /// Takes no mask, unlike the agency bridge, so the mask is not passed in.
        /// </summary>
        string GetLastMailOutNumber();

        void PrintBank(string content);

        /// <summary>
        /// Добавление все пакета запросов в исходящую корреспонденцию
        /// </summary>
        void AddToMailOut(string mailInfo);

        void OpenRequrestWord(string content);

        string GetDataFromLookup(string organizationType);

        void PrintEnvelopes(string envelopeData);

        string Ajax(string url);
    }
}
