/*
 * Tests the merger, which resolves a conflict between an old object and an imported one field by
 * field. A new Conflict starts as Conflicted, and the static merge methods write the chosen values
 * into the merged object. ConflictBuffer holds edits until SaveData, and
 * ObjectValuesWithFilteredFields lists one row per field and can hide some rows.
 */
using GALRIRIX.Merger;
using Xunit;

namespace Common.Tests
{
	public class MergerTests
	{
		public class Firm
		{
			public string Name = "";
			public string Inn = "";
			public string Phone = "";
		}

		private static IFieldSpecifier[] Fields()
		{
			// The last argument names the Firm field that is read and written. The INN field uses
			// the key specifier.
			return new IFieldSpecifier[]
			{
				new KeyStringFieldSpecifier("", "ИНН", "Inn"),
				new SimpleStringFieldSpecifier("", "Наименование", "Name"),
				new SimpleStringFieldSpecifier("Контакты", "Телефон", "Phone"),
			};
		}

		private static Conflict NewConflict(Firm merged)
		{
			// The two objects share the INN but differ in name and phone, and the old phone is
			// empty.
			Firm old = new Firm { Name = "Ромашка", Inn = "7707083893", Phone = "" };
			Firm imported = new Firm { Name = "ООО Ромашка", Inn = "7707083893", Phone = "123-45-67" };
			return new Conflict(old, imported, merged, Fields());
		}

		[Fact]
		public void MergeDecisionKeepsOldValuesAndFillsGapsFromImport()
		{
			Firm merged = new Firm();
			Conflict conflict = NewConflict(merged);
			Assert.Equal(ConflictDecision.Conflicted, conflict.Decision);
			Assert.False(ObjectValues.AreEqual(conflict.Old, conflict.New, conflict.Fields));

			// Merging based on the old object keeps the old name and fills the empty old phone
			// from the import. Merging based on the new object then switches the name to the
			// imported one.
			Conflict.sMergeBasedOnOld(conflict);

			Assert.Equal(ConflictDecision.Merge, conflict.Decision);
			Assert.Equal("Ромашка", merged.Name);
			Assert.Equal("123-45-67", merged.Phone);
			Assert.Equal("Объединить", conflict.DecisionText);

			Conflict.sMergeBasedOnNew(conflict);
			Assert.Equal("ООО Ромашка", merged.Name);
		}

		[Fact]
		public void BufferedEditsReachTheMergedObjectOnlyOnSave()
		{
			Firm merged = new Firm();
			Conflict conflict = NewConflict(merged);
			ConflictBuffer buffer = new ConflictBuffer(conflict);
			ObjectValuesWithFilteredFields rows = new ObjectValuesWithFilteredFields(buffer);

			// DefaultMerge fills each row's merged value. Changing row 1, the name, changes only
			// the buffer until SaveData writes every field, the key INN included.
			rows.DefaultMerge();
			FieldValues name = (FieldValues)rows.Fields[1];
			name.Merged = name.New;

			Assert.Equal("", merged.Name);
			buffer.SaveData();
			Assert.Equal("ООО Ромашка", merged.Name);
			Assert.Equal("7707083893", merged.Inn);
		}

		[Fact]
		public void EqualRowsAreHiddenWhenTheSettingsSaySo()
		{
			// With both flags off, the INN row (equal on both sides) and the phone row (empty on
			// the old side) are hidden, which leaves only the non-key name row.
			ObjectValuesWithFilteredFields rows = new ObjectValuesWithFilteredFields(NewConflict(new Firm()));
			rows.m_ShowBothEqual = false;
			rows.m_ShowOldEmpty = false;

			Assert.Single(rows.Fields);
			FieldValues row = (FieldValues)rows.Fields[0];
			Assert.Equal("Наименование", row.Name);
			Assert.False(row.IsKeyField());
		}
	}
}
