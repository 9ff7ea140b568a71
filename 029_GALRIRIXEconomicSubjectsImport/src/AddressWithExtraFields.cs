namespace GALRIRIX.Economic.Subjects.Mock
{
    /// <summary>
    /// Адрес, в котором улица, дом, корпус и квартира хранятся отдельно от строки адреса.
    /// </summary>
    public class AddressWithExtraFields : Address
    {
        public string Street { get; set; }
        public string HouseNumber { get; set; }
        public string Building { get; set; }
        public string FlatNumber { get; set; }
    }
}
