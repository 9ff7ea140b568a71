using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;


using Morpher;
using GALRIRIX.GARTARO.Data;
using static GALRIRIX.GARTARO.Data.DBCommon;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Model.Assembly // Bulletins
{
    /// <summary>
    /// Data holder for one agenda question as shown on a ballot; all fields are public and carry no
    /// validation.
    /// </summary>
    public class AgendItemModel
    {
        public Guid Id;
        public string Title;
        public string Message;

        private string number;
        public string Number
        {
            get
            {
                // For this ballot type the stored number is ignored and AdditionalQuestionNumber
                // is returned instead, so setting Number has no visible effect until BulletinType
                // changes.
                if (BulletinType == BulletinTypes.СописокПлюсДополнительныйВопрос)
                {
                    return AdditionalQuestionNumber;
                }
                return number;
            }
            set
            {
                // Stores the value even when the getter would return AdditionalQuestionNumber.
                number = value;
            }
        }

        /// <summary>
        /// Признак того, обсуждается ли данный вопрос в теукщей повестке текущего собрания
        /// </summary>
        private bool inAgenda = true;
        public bool InAgenda
        {
            get { return inAgenda; }
            set
            {
                inAgenda = value;
                // Removing a question from the agenda clears its stored number; setting InAgenda
                // back to true does not restore it.
                if (!inAgenda) { Number = string.Empty; }
            }
        }

        public IList Variants;
        public bool IsPresentCalcPercent = true; // влияет на расчет голосов по Бюллетеню
        public BulletinTypes BulletinType;
        /// <summary>
        /// Guid.Empty means no bulletin user is attached.
        /// </summary>
        public Guid IdBulletinUser = Guid.Empty;
        public string AdditionalQuestionNumber;
    }
    #region Повестка собрания
    /// <summary>
    /// Agenda entry with voting settings, the votes cast and the results for one question.
    /// </summary>
    public class AgendaItem
    {
        public string названиеВопроса;
        public string статусВопроса;
        public string видВопроса;
        public string типРасчетаГолосов;
        public bool учетГолосовЗалогКредиторов;
        public BulletinTypes типБюллетеня;
        public string формулировкаРешения;
        public IList формулировкаОтвета;
        public bool включенВповестку;
        /// <summary>
        /// Один элемент <see cref="ГолосованиеПоВопросу"/> соответствует одному вопросу повестки дня когда показываются проголосовавшие (собрание проведено).
        /// 
        /// ключ = guid Getid повестки день.
        /// значение++:
        ///    [Key] = Key,
        ///    [Message] = t.Message 
        ///    [Title] = t.Title 
        ///    [Number] = e.NUM         
        ///    [order] = x.[order]
        ///    [QuestionType] = e.QuestionType 
        ///    [BulletionType] = e.BulletinType                     
        ///    [Decision] = d.Decision 
        ///    [id] = d.Id 
        ///    [idQuestion] = d.BulletinCommonMessageID
        ///    [idBulletinUsers] = d.BulletinUserId
        ///    [IsDelete] = d.IsDelete       
        ///    [AdditionalQuestionNumber] = e.AdditionalQuestionNumber
        /// 
        /// </summary>
        public IDictionary<String, Object> ГолосованиеПоВопросу;
        /// <summary>
        /// Entries are untyped objects, so callers must cast them.
        /// </summary>
        public IList<Object> ГолосаПользователей;
        public IList<VoteResult> ВариантыГолосования;
        public string принятоеРешение;
        public string привязкаЗаявкиКдопВопросу;
        public string номерВсписке;
    }
    #endregion Повестка собрания
}
