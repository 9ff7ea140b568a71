namespace GALRIRIX.Common.USettings
{
	/// <summary>
	/// Адрес без области: индекс, город и улица с домом
	/// </summary>
	public interface IAddressWithoutProvince
	{
		string ZipCode { get; set; }
		string City { get; set; }
		string AddressLine { get; set; }
	}

	/// <summary>
	/// Адрес, в котором область записана текстом
	/// </summary>
	public interface IAddressWithCustomProvince : IAddressWithoutProvince
	{
		string Province { get; set; }
	}

	/// <summary>
	/// Адрес, в котором область выбирается из справочника
	/// </summary>
	public interface IAddressWithFixedProvince : IAddressWithoutProvince
	{
		IProvince ProvinceForEdit { get; set; }
	}

	/// <summary>
	/// Область из справочника
	/// </summary>
	public interface IProvince
	{
		string Name { get; }
	}
}
