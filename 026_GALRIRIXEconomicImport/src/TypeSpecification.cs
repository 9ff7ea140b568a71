/*
 * Describes a kind of import source: its SourceType, its display text, and factories for an
 * importer and for a source batch. The import wizard tries the importer first and falls back to
 * the source batch when CreateImporter returns null. File kinds add an extension and a file dialog
 * filter and compare equal by those two. Titles for the recent-used list are built as
 * tab-separated fields.
 */
using System;

namespace GALRIRIX.Economic.Import
{
	public abstract class TypeSpecification
	{
		public SourceType type;
		public string Description;

		public abstract AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home);

		public abstract ISourceBatch CreateSourceBatch(SettingsBase settings);

		public TypeSpecification(SourceType type, string Description)
		{
			this.type = type;
			this.Description = Description;
		}

		public override string ToString()
		{
			return Description;
		}

		public virtual string BuildTitleForRecentUsedList(SettingsBase settings)
		{
			return string.Format("типа {0}", this.Description);
		}
		protected string FillTitleForRecentUsedList(string desc, string src, string rest){
			// Joins the three parts with tabs, so desc, src and rest give "desc\tsrc\trest".
			return string.Format("{1}{0}{2}{0}{3}", "\t", desc, src, rest);
		}
	}

	public abstract class FileTypeSpecification : TypeSpecification
	{
		public string Extension;
		public string DialogString;

		public FileTypeSpecification(SourceType type, string Description, string Extension, string DialogString)
			: base(type, Description)
		{
			// Stored in upper case, so Equals compares extensions regardless of the case passed
			// in.
			this.Extension = Extension.ToUpper();
			this.DialogString = DialogString;
		}

		public override string BuildTitleForRecentUsedList(SettingsBase settings)
		{
			var file = System.IO.Path.GetFileName(settings.file_name);
			return FillTitleForRecentUsedList(Description, file, settings.file_name);
		}

		public override bool Equals(object obj)
		{
			if (obj is FileTypeSpecification)
			{
				var test = obj as FileTypeSpecification;
				if (test.Extension == Extension && test.DialogString == DialogString)
					return true;
				else
					return false;
			}
			else
				return base.Equals(obj);
		}

		/// <summary>
		/// This hash combines Extension and DialogString, so it follows the Equals above.
		/// </summary>
		public override int GetHashCode()
		{
			return (Extension ?? string.Empty).GetHashCode() ^ (DialogString ?? string.Empty).GetHashCode();
		}
	}

	public abstract class app1CTypeSpecification : TypeSpecification
	{
		public app1CTypeSpecification(SourceType type, string Description)
			: base(type, Description)
		{
		}

		public override string BuildTitleForRecentUsedList(SettingsBase settings)
		{
			// Uses the file name and the info base as the two fields after the description.
			return FillTitleForRecentUsedList(Description, settings.file_name, settings.info_base);
		}
	}

}
