namespace GALRIRIX.GARTARO.WebForms.Forms.SRequest
{
    /// <summary>
    /// Bridge for the mass request page for agencies; numbering is split into several calls.
    /// </summary>
    public interface IExternalPacketRequest
    {
        string GetViewName();

        string GetViewContent();

        /// <summary>
        /// Вернет форму создания пакета запросов на ОНМС и ФНС
        /// </summary>
        string LoadPacketRequestForm();

        /// <summary>
        /// Возвращает текущую маску номера исходящей корреспонденции
        /// </summary>
        string GetMaskMailOut();

        /// <summary>
        /// Returns the used numbers for the mask; the page passes them back to
        /// GetNextMailOutNumber.
        /// </summary>
        long[] GetLastMailOutNumber(string mask);
        /// <summary>
        /// The next number is built from the mask, the used numbers and an index, so several
        /// requests can get distinct numbers in one batch.
        /// </summary>
        string GetNextMailOutNumber(string mask, long[] numbers, long index);

        void PrintRequest(string content);

        /// <summary>
        /// Добавление все пакета запросов в исходящую корреспонденцию
        /// </summary>
        void AddToMailOut(string numbers, string organizationNames, string organizationAddresses, string fiscalParts);

        void OpenRequrestWord(string content);

        string GetDataFromLookup(string organizationType);

        void PrintEnvelopes(string envelopeData);

        /// <summary>
        /// URL requests go through the application and the response comes back as a string.
        /// </summary>
        string Ajax(string url);
    }
}
