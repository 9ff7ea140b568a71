using System;

namespace GALRIRIX.GARTARO.WebForms.Model
{
    /// <summary>
    /// Аргументы формы, открываемой из страницы в фоне: ответ возвращается странице по CallbackId
    /// </summary>
    public class BwFormArgs
    {
        public Guid CallbackId { get; set; }

        public string FormName { get; set; }

        public string FormOperation { get; set; }

        public string Data { get; set; }

        public BwFormArgs()
        {
        }

        public BwFormArgs(Guid callbackId, string formName, string formOperation, string data)
        {
            CallbackId = callbackId;
            FormName = formName;
            FormOperation = formOperation;
            Data = data;
        }
    }
}
