namespace ParticipantRecords
{
    /// <summary>
    /// Список участников, который сборщик содержимого отдаёт странице собрания: список в том виде,
    /// в каком его построил сборщик (для списков кредиторов JsonDBFactory это их JSON).
    /// </summary>
    public class ParticipantList<T>
    {
        public ParticipantList(T participants)
        {
            Participants = participants;
        }

        public T Participants { get; private set; }
    }
}
