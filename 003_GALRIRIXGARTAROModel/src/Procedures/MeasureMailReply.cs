using System;

namespace GALRIRIX.GARTARO.Model.Procedures
{
    /// <summary>
    /// Входящий ответ на исходящее письмо меры: id входящего и его номер с датой
    /// </summary>
    public class MeasureMailReply
    {
        public Guid IDВходящего { get; set; }

        public string ДанныеОВходящем { get; set; }
    }
}
