/*
 * Tests two helpers of the Common library: the CompareVariant attribute, which attaches display
 * texts and SQL templates to enum values, and ValidationContext, which checks tax numbers and
 * marks text boxes that hold bad values during a validation round.
 */
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;
using Xunit;

namespace Common.Tests
{
	public class CommonTests
	{
		public enum Compare
		{
			/// <summary>
			/// The third text is the SQL condition template, and the optional fourth is the format
			/// of the parameter value. Only StartWith gives that fourth text, so
			/// GetFormatParameterValue returns null for Equal.
			/// </summary>
			[CompareVariant("равно", "равно {0}", "{0} = {1}")]
			Equal,
			[CompareVariant("начинается с", "начинается с '{0}'", "{0} LIKE {1}", "{0}%")]
			StartWith
		}

		[Fact]
		public void CompareVariantAttributeGivesTheSqlOfAnEnumValue()
		{
			Assert.Equal("{0} LIKE {1}", CompareVariant.GetWhereCondition(Compare.StartWith));
			Assert.Equal("{0}%", CompareVariant.GetFormatParameterValue(Compare.StartWith));
			Assert.Null(CompareVariant.GetFormatParameterValue(Compare.Equal));
		}

		[Fact]
		public void TaxNumbersAreCheckedByTheirCheckDigits()
		{
			// Each rejected number differs from the accepted one only in its last digit, which the
			// test treats as a check digit.
			Assert.True(ValidationContext.ValidateINN("7707083893"));
			Assert.False(ValidationContext.ValidateINN("7707083894"));
			Assert.True(ValidationContext.ValidateOGRN("1027700132195"));
			Assert.False(ValidationContext.ValidateOGRN("1027700132196"));
		}

		[Fact]
		public void ARoundMarksBadValuesAndTheNextRoundClearsThem()
		{
			using (TextBox date = new TextBox())
			using (TextBox sum = new TextBox())
			{
				ValidationContext context = new ValidationContext();
				context.Initialize();
				// The date names a day that does not exist. The test expects this date, or the
				// currency text, to leave Validated false and to paint the date box in the
				// bad-value colour.
				date.Text = "31.02.2020";
				sum.Text = "12,345";
				context.ValidateDate(date);
				context.ValidateCurrency(sum);
				Assert.False(context.Validated);
				Assert.Equal(ValidationContext.GetBadValueColor(), date.BackColor);

				date.Text = "28.02.2020";
				sum.Text = "1 234,50";
				// StartValidation begins a new round, so the valid values entered now leave
				// Validated true and take away the bad-value colour.
				context.StartValidation();
				context.ValidateDate(date);
				context.ValidateCurrency(sum);
				Assert.True(context.Validated);
				Assert.NotEqual(ValidationContext.GetBadValueColor(), sum.BackColor);
			}
		}
	}
}
