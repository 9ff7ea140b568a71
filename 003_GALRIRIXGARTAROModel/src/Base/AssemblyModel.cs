/*
 * Holds one assembly record as a mutable set of seventeen values, each exposed through a property
 * whose getter and setter simply read and write a private field. No property validates, converts
 * or refers to another, so any string, including null or empty, is stored exactly as given.
 * Callers decide what each value means. With no constructor, a new instance starts with null
 * strings and zero counters.
 */
using System;
using System.Web;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class AssemblyModel
    {
        private string _assemblyId;
        private string _type;
        private string _manprocId;
        /// <summary>
        /// Dates such as this one and the Fedresurs message date are kept as plain strings. Nothing
        /// here parses or checks their format, so any sorting or comparing done on them is textual.
        /// </summary>
        private string _assemblyDate;
        /// <summary>
        /// Carries serialized data as text only. This class neither parses it nor keeps it in step
        /// with the other fields.
        /// </summary>
        private string _json;
        /// <summary>
        /// Done and Incomplete are independent integers with no range check, so negative values and
        /// any combination of the two are accepted.
        /// </summary>
        private int _done;
        private int _incomplete;
        private string _msgInFedresursDate;
        private string _msgInFedresursNumber;
        private string _assemblyAddress;
        private string _assemblyNote;
        private string _assemblyDocBegin;
        private string _assemblyDocEnd;
        private string _assemblyRegBegin;
        private string _assemblyRegEnd;
        private string _inspectionAddress;
        private string _author;

        public string AssemblyId
        {
            get => _assemblyId;
            set => _assemblyId = value;
        }

        public string Type
        {
            get => _type;
            set => _type = value;
        }

        public string ManprocId
        {
            get => _manprocId;
            set => _manprocId = value;
        }

        public string AssemblyDate
        {
            get => _assemblyDate;
            set => _assemblyDate = value;
        }

        public string Json
        {
            get => _json;
            set => _json = value;
        }

        public int Done
        {
            get => _done;
            set => _done = value;
        }

        public int Incomplete
        {
            get => _incomplete;
            set => _incomplete = value;
        }

        public string MsgInFedresursDate
        {
            get => _msgInFedresursDate;
            set => _msgInFedresursDate = value;
        }

        public string MsgInFedresursNumber
        {
            get => _msgInFedresursNumber;
            set => _msgInFedresursNumber = value;
        }

        public string AssemblyAddress
        {
            get => _assemblyAddress;
            set => _assemblyAddress = value;
        }

        public string AssemblyNote
        {
            get => _assemblyNote;
            set => _assemblyNote = value;
        }

        public string AssemblyDocBegin
        {
            get => _assemblyDocBegin;
            set => _assemblyDocBegin = value;
        }

        public string AssemblyDocEnd
        {
            get => _assemblyDocEnd;
            set => _assemblyDocEnd = value;
        }

        public string AssemblyRegBegin
        {
            get => _assemblyRegBegin;
            set => _assemblyRegBegin = value;
        }

        public string AssemblyRegEnd
        {
            get => _assemblyRegEnd;
            set => _assemblyRegEnd = value;
        }

        public string InspectionAddress
        {
            get => _inspectionAddress;
            set => _inspectionAddress = value;
        }

        public string Author
        {
            get => _author;
            set => _author = value;
        }
    }
}
