/*
 * Keeps four import switches, each an Option object that pairs a display text with a checked flag.
 * The bool properties read and write those objects' Checked flags, so a bool and its Option always
 * agree. The Option fields and ListOptions are marked XmlIgnore; XML persistence goes through the
 * public read/write bool properties. Load and the copy constructor copy only the flags between
 * instances. Option equality and hashing use Name alone.
 */
using System;
using System.Xml.Serialization;

namespace GALRIRIX.Economic.Import
{
    [Serializable]
    public class OptionsBase
    {
        /// <summary>
        /// Each switch starts unchecked, because a bool defaults to false, except
        /// OptWriteAbsolutePathForFile, which the initializer sets to checked.
        /// </summary>
        [XmlIgnore]public Option OptDoNotCheckDuplicates = new Option("Не контроллировать конфликты — импортировать всё"); 
        [XmlIgnore]public Option OptVerboseOutput = new Option("Показывать в журнале импорта подробную информацию на каждый элемент");
        [XmlIgnore]public Option OptDoNotNoteImportSource = new Option("Не записывать в примечания информацию об источнике импорта");
        [XmlIgnore]public Option OptWriteAbsolutePathForFile = new Option("Записывать в примечания полный путь к файлу"){ Checked=true };

        private Option[] _options;

        /// <summary>
        /// Reading or writing this property goes straight to OptDoNotCheckDuplicates.Checked, so
        /// ticking the option through ListOptions changes this value too.
        /// </summary>
        public bool DoNotCheckDuplicates { get { return OptDoNotCheckDuplicates.Checked; } set { OptDoNotCheckDuplicates.Checked=value; } }

        public bool VerboseOutput { get { return OptVerboseOutput.Checked; } set { OptVerboseOutput.Checked=value; } }

        public bool DoNotNoteImportSource { get { return OptDoNotNoteImportSource.Checked; } set { OptDoNotNoteImportSource.Checked=value; } }

        public bool DoWriteAbsolutePathForFile { get { return OptWriteAbsolutePathForFile.Checked; } set { OptWriteAbsolutePathForFile.Checked=value; } }
        
        /// <summary>
        /// _options holds the same instances as the fields; Load copies the source values into
        /// those instances, so ListOptions keeps referring to the fields.
        /// </summary>
        public OptionsBase() { _options = new Option[] { OptDoNotCheckDuplicates, OptVerboseOutput, OptDoNotNoteImportSource, OptWriteAbsolutePathForFile }; }
        /// <summary>
        /// this() runs first and fills _options with this instance's fresh fields, then Load copies
        /// o's flags into them; names come from the field initializers, not from o.
        /// </summary>
        public OptionsBase(OptionsBase o) : this() { this.Load(o); }

        [XmlIgnore]
        public virtual Option[] ListOptions
        {
            get { return _options; }
            set { _options =  value; }
        }

        /// <summary>
        /// Only the Checked flags are copied; names and the ListOptions array keep their own
        /// instances, so a list already shown stays valid.
        /// </summary>
        public void Load(OptionsBase o)
        {
            OptDoNotCheckDuplicates.Checked = o.OptDoNotCheckDuplicates.Checked;
            OptVerboseOutput.Checked = o.OptVerboseOutput.Checked;
            OptDoNotNoteImportSource.Checked = o.OptDoNotNoteImportSource.Checked;
            OptWriteAbsolutePathForFile.Checked = o.OptWriteAbsolutePathForFile.Checked;
        }
    }

    public class Option
    {
        private string _name;

        private bool _checked;

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public bool Checked
        {
            get { return _checked; }
            set { _checked = value; }
        }

        public Option() { }
        public Option(string name)
        {
            Name=name;
        }

        /// <summary>
        /// The copy is a separate object with the same Name and Checked, so ticking it leaves the
        /// source untouched.
        /// </summary>
        public Option Copy()
        {
            Option NewObject = new Option(Name);
            NewObject.Checked = Checked;
            return NewObject;
        }

        /// <summary>
        /// Checked plays no part in equality; an Option whose Name is null or empty equals nothing,
        /// not even itself.
        /// </summary>
        public override bool Equals(object obj)
        {
            Option otherOb = obj as Option;
            if (otherOb == null || string.IsNullOrEmpty(this.Name))
                return false;
            return this.Name.Equals(otherOb.Name);
        }

        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }
    }
}
