/*
 * Filters a list of preview rows down to the items of approved rows, lazily, while it is
 * enumerated. ApprovedItems only wraps the list. Each GetEnumerator call builds an
 * ApprovedItemsEnumerator over a fresh list enumerator, which skips rows until it finds one with
 * approved status and then exposes that row's item.
 */
using System.Collections;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Import.Preview
{
	class ApprovedItems : IEnumerable
	{
		IList imports;

		public ApprovedItems(IList previewRows)
		{
			this.imports = previewRows;
		}

		
		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return new ApprovedItemsEnumerator(this.imports.GetEnumerator());
		}

		#endregion
	}
	class ApprovedItemsEnumerator : IEnumerator
	{
		IEnumerator imports;
		IEconomicItem current_item;

		public ApprovedItemsEnumerator(IEnumerator e)
		{
			this.imports = e;
		}

		#region IEnumerator Members

		public void Reset()
		{
			this.imports.Reset();
		}
		
		public object Current { get { return this.current_item; } }

		public bool MoveNext()
		{
			PreviewRowBase preview;
			do
			{
				if (!this.imports.MoveNext())
					return false;

				// The cast expects every list element to be a PreviewRowBase; any other element
				// throws InvalidCastException.
				preview = (PreviewRowBase)this.imports.Current;

			} while (preview.status != PreviewRowBase.Status.isApproved);

			this.current_item = preview.Item;
			return true;
		}

		#endregion

	}
}
