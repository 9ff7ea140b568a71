/*
 * Builds the list of field specifiers the merger compares for one counterparty: name and tax
 * fields chosen by whether the subject's type is a company, then phone and e-mail, then address
 * fields. Every address field comes from one four-entry template in Address, wrapped by a wrapper
 * for the address it targets, and SubjectUtil.isFullAddressed decides whether one address block or
 * three are added. Each call to Get builds a new array of new specifier objects.
 */
using System;

using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    /// <summary>
    /// Стандартные поля слияния контрагента: для юридического и физического лица, с одним почтовым
    /// адресом или с тремя адресами (SubjectUtil.isFullAddressed). Примечание не сравнивается:
    /// импорт переписывает его у каждой записи.
    /// </summary>
    public static class StandardFieldSpecifiers
    {
        /// <summary>
        /// The prefix is joined to each displayed title so the address blocks can be told apart,
        /// e.g. "Почтовый: " + "город" gives "Почтовый: город". The child function wraps each plain
        /// string specifier in the specifier for the address it reads. The order is always zip
        /// code, province, city, address line.
        /// </summary>
        private static IFieldSpecifier[] Address ( string prefix, Func<IFieldSpecifier, IFieldSpecifier> child )
        {
            return new IFieldSpecifier[] {
                child ( new SimpleStringFieldSpecifier ( "Адрес", prefix + "индекс", "ZipCode" ) ),
                child ( new SimpleStringFieldSpecifier ( "Адрес", prefix + "область", "Province" ) ),
                child ( new SimpleStringFieldSpecifier ( "Адрес", prefix + "город", "City" ) ),
                child ( new SimpleStringFieldSpecifier ( "Адрес", prefix + "улица, дом", "AddressLine" ) ) };
        }

        private static IFieldSpecifier[] Addresses ()
        {
            // In single-address mode there is no prefix and the result has 4 entries.
            if ( !SubjectUtil.isFullAddressed )
                return Address ( "", s => new AddressFieldSpecifier ( s ) );
            IFieldSpecifier[] post = Address ( "Почтовый: ", s => new AddressFieldSpecifier ( s ) );
            IFieldSpecifier[] legal = Address ( "Юридический: ", s => new AddressLegalFieldSpecifier ( s ) );
            IFieldSpecifier[] real = Address ( "Фактический: ", s => new AddressRealFieldSpecifier ( s ) );
            // In full mode the result has 12 entries ordered legal, actual, then postal, although
            // the postal block is built first.
            IFieldSpecifier[] result = new IFieldSpecifier[post.Length + legal.Length + real.Length];
            legal.CopyTo ( result, 0 );
            real.CopyTo ( result, legal.Length );
            post.CopyTo ( result, legal.Length + real.Length );
            return result;
        }

        /// <summary>
        /// Новый набор полей для типа контрагента s.
        /// </summary>
        public static IFieldSpecifier[] Get ( ISubject s )
        {
            // IsAssignableFrom on s.Type gives any type that implements ILegalPerson the five
            // company fields; every other type is handled as a natural person, with three name
            // keys and INN. Only the name fields use KeyStringFieldSpecifier.
            IFieldSpecifier[] own = typeof ( ILegalPerson ).IsAssignableFrom ( s.Type )
                ? new IFieldSpecifier[] {
                    new KeyStringFieldSpecifier ( "Наименование", "Полное наименование", "Name" ),
                    new SimpleStringFieldSpecifier ( "Наименование", "Краткое наименование", "ShortName" ),
                    new SimpleStringFieldSpecifier ( "Реквизиты", "ИНН", "INN" ),
                    new SimpleStringFieldSpecifier ( "Реквизиты", "КПП", "KPP" ),
                    new SimpleStringFieldSpecifier ( "Реквизиты", "ОГРН", "OGRN" ) }
                : new IFieldSpecifier[] {
                    new KeyStringFieldSpecifier ( "ФИО", "Фамилия", "LastName" ),
                    new KeyStringFieldSpecifier ( "ФИО", "Имя", "FirstName" ),
                    new KeyStringFieldSpecifier ( "ФИО", "Отчество", "MiddleName" ),
                    new SimpleStringFieldSpecifier ( "Реквизиты", "ИНН", "INN" ) };
            IFieldSpecifier[] contacts = {
                new SimpleStringFieldSpecifier ( "Контакты", "Телефон", "Phone" ),
                new SimpleStringFieldSpecifier ( "Контакты", "Электронная почта", "Email" ) };
            IFieldSpecifier[] addresses = Addresses ();
            // Example lengths: a company in full-address mode gets 5 + 2 + 12 = 19 entries, and a
            // person in single-address mode gets 4 + 2 + 4 = 10.
            IFieldSpecifier[] result = new IFieldSpecifier[own.Length + contacts.Length + addresses.Length];
            own.CopyTo ( result, 0 );
            contacts.CopyTo ( result, own.Length );
            addresses.CopyTo ( result, own.Length + contacts.Length );
            return result;
        }
    }
}
