namespace GALRIRIX.GARTARO.Analytics.API
{
    /// <summary>
    /// Explicit values starting at 1 so that 0 is never a valid type; All = 4 covers every type.
    /// </summary>
    public enum RequestAccessType
    {
        /// <summary>
        /// Уведомление о регистрации юр.лица
        /// </summary>
        LegalPerson = 1,

        /// <summary>
        /// Уведомление о регистрации ИП
        /// </summary>
        Proprietorship = 2,

        /// <summary>
        /// Уведомление о регистрации физ. лица
        /// </summary>
        NaturalPersons = 3,

        /// <summary>
        /// Уведомление обо всех типах
        /// </summary>
        All = 4
    }
}
