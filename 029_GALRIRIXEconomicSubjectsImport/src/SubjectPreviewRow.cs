/*
 * Builds one import preview row from a source DataRow by filling a mock natural person and a mock
 * legal person from the mapped columns, then deciding which of the two the row stands for. Each
 * column's parsers write into both candidates unless a parser is tagged for the other kind. The
 * checker in the settings makes that choice, and Item, Name and Type all follow it.
 */
using System.Collections;
using System.Data;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import {
	class SubjectPreviewRow : PreviewRowBase {
		internal ILegalPerson legal_person;
		internal INaturalPerson natural_person;
		public override IEconomicItem Item {
			get {
				// The cast gives both branches the common type ISubject.
				return type == typeof( ILegalPerson )? (ISubject) legal_person: natural_person;
			}
		}
		public override string Name {
			get { return SubjectUtil.NameForList( (ISubject) Item ); }
		}
		public override string Type{
			get { return type == typeof(ILegalPerson)? "орг.": "физ.л."; }
		}
		public SubjectPreviewRow( SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note )
		{
			original_row = orow;
			column_values_map = cvmap;
			natural_person = new Mock.NaturalPerson();
			legal_person = new Mock.LegalPerson();
			status = Status.isApproved;
			legal_person.Note = note;
			natural_person.Note = note;

			ColumnFormatBase column;
			string s;
			foreach( var c in column_values_map )
			{
				column = (ColumnFormatBase) settings.columns[c];
				s = original_row[c].ToString();
				// This is a static list, reset to empty before each column's parsers run.
				ParsersForColumnForm.typeAddress = new ArrayList();

				// A parser typed "LegalPerson" skips the natural person and one typed
				// "NaturalPerson" skips the legal person, so any other type fills both.
				foreach( ICellParser cellParser in column.Parsers ) {
					if( cellParser.Type != "LegalPerson" )
						cellParser.ParseToItem( s, natural_person );
					if( (cellParser.Type != "NaturalPerson") )
						cellParser.ParseToItem( s, legal_person );
				}
			}

			// An index of -1 means there is no type column, so the checker gets an empty string.
			string s2 = itypecolumn == -1 ? "" : original_row[itypecolumn].ToString().Trim();
			bool b = ((Subjects.Import.Settings)settings).natural_person_checker.IsRightNaturalPerson(s2, natural_person);
			type = b ? typeof(INaturalPerson) : typeof(ILegalPerson);
		}
	}
}
