/*
 * Builds a small in-memory database description with one contact table and a named filter on it,
 * then checks the WHERE text and SQL parameters the filter produces. NewFilter is shared with
 * FilterDialogTests.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Interface;
using Xunit;

namespace Common.Tests
{
	public class FilterTests
	{
		/// <summary>
		/// The filter holds two field filters: a filled LIKE on name with the value "Ром", and a
		/// More-than-1000 condition on debt whose IsFilled is false.
		/// </summary>
		internal static NamedCustomDBFilter NewFilter()
		{
			DatabaseDescription db = new DatabaseDescription();
			TableDList contact = new TableDList(db, null, "contact", "contact", "Контрагент");
			UFieldD name = new UFieldD(contact, "name", SqlDbType.NVarChar, 255, "Наименование");
			UFieldD debt = new UFieldD(contact, "debt", SqlDbType.Decimal, 18, "Долг");
			FilterItemsSpecs specs = new FilterItemsSpecs(contact);
			SFISpec nameSpec = new SFISpec(specs, name, "Наименование");
			NFISpec debtSpec = new NFISpec(specs, debt, "Долг", NFISpec.NFISubFormat.Currency);

			NamedCustomDBFilter filter = new NamedCustomDBFilter(specs, "Должники");
			filter.FieldFilters.Add(nameSpec.CreateField(CompareStringVariants.Like, "Ром", true));
			NumberFieldFilter debtFilter = (NumberFieldFilter)debtSpec.CreateField();
			debtFilter.CompareNumberVariant = CompareNumberVariants.More;
			debtFilter.ValueToCompareWith = 1000m;
			debtFilter.IsFilled = false;
			filter.FieldFilters.Add(debtFilter);
			return filter;
		}

		[Fact]
		public void FilterBecomesWhereTextWithMatchingParameters()
		{
			NamedCustomDBFilter filter = NewFilter();
			StringBuilder where = new StringBuilder();
			filter.PrepareWhereCondition(where, filter.FieldSpecificators.Table);
			ArrayList parameters = new ArrayList();
			filter.PrepareParameters(parameters);

			// The name value is wrapped in % on both sides for LIKE, "Ром" becoming "%Ром%". Each
			// parameter name starts with its field name, and the test pins the exact names the
			// filter chooses.
			Assert.Equal("(contact.name LIKE @name0) AND (contact.debt > @debt11)", where.ToString());
			// The debt condition gets its own parameter and appears in the WHERE text even though
			// its IsFilled is false.
			Assert.Equal(2, parameters.Count);
			Assert.Equal("@name0", ((SqlParameter)parameters[0]).ParameterName);
			Assert.Equal("%Ром%", ((SqlParameter)parameters[0]).Value);
			Assert.Equal("@debt11", ((SqlParameter)parameters[1]).ParameterName);
			Assert.Equal(1, filter.CustomItemCount);
		}
	}
}
