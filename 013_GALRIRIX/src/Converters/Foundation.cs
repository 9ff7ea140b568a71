/*
 * Pairs a nullable foundation type with a nullable date, both JSON-mapped; a new instance has both
 * null, and the date is read and written through NullableDateConverter.
 */
using System;

using Newtonsoft.Json;

namespace Converters
{
	internal class Foundation
	{
		[JsonProperty("foundationType")]
		public DebtorAddress.FoundationTypeSource? FoundationType
		{
			get
			{
				return foundationType;
			}
			set
			{
				foundationType = value;
			}
		}

		[JsonProperty("foundationDate"), JsonConverter(typeof(Addresses.NullableDateConverter))]
		public DateTime? FoundationDate
		{
			get
			{
				return foundationDate;
			}
			set
			{
				foundationDate = value;
			}
		}

		private DebtorAddress.FoundationTypeSource? foundationType = default(DebtorAddress.FoundationTypeSource?);

		private DateTime? foundationDate;
	}
}
