/*
 * Fills number templates. DefaultNumbers pairs a simple counter with a year-based counter; it
 * loads their last values from an INumbers store and saves back only the counters that changed.
 * Default is a Complex processor built from year, short-year, dispatch-channel and province
 * processors plus two DefaultNumbers sets: contragent numbers and global numbers.
 */
using System;

using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
    public class DefaultNumbers
    {
        public SimpleNumber SimpleNumberProcessor;
        public YearBasedNumber YearBasedNumberProcessor;

        public DefaultNumbers ( string simple_pattern, string year_based_pattern )
        {
            SimpleNumberProcessor = new SimpleNumber ( simple_pattern );
            YearBasedNumberProcessor = new YearBasedNumber ( year_based_pattern );
        }

        public bool Changed
        {
            get
            {
                // True if either counter changed since loading, which tells the caller whether
                // Save has anything to write.
                return SimpleNumberProcessor.Changed || YearBasedNumberProcessor.Changed;
            }
        }

        /// <summary>
        /// Call before processing so that both counters continue from the stored values; the
        /// year-based counter also receives the stored generation time.
        /// </summary>
        public void Load ( INumbers n )
        {
            SimpleNumberProcessor.Number = n.LastNumber;
            YearBasedNumberProcessor.Number = n.YearLastNumber;
            YearBasedNumberProcessor.PreviousGenerationTime = n.LastGenerationTime;
        }

        /// <summary>
        /// Writes only the counters whose Changed flag is set. The generation time is stored only
        /// together with the year-based number, so if only the simple counter changed,
        /// LastGenerationTime keeps its stored value.
        /// </summary>
        public void Save ( INumbers n, DateTime GenerationTime )
        {
            if ( SimpleNumberProcessor.Changed ) n.LastNumber = SimpleNumberProcessor.Number;
            if ( YearBasedNumberProcessor.Changed ) { n.YearLastNumber = YearBasedNumberProcessor.Number; n.LastGenerationTime = GenerationTime; }
        }
    }

    public class Default : Complex
    {
        public const string Template = "%NN%";

        public Year YearProcessor = new Year();
        public ShortYear ShortYearProcessor = new ShortYear();
        public DispatchChannel DispatchChannelProcessor = new DispatchChannel();
        public Province ProvinceProcessor = new Province();
        public DefaultNumbers ContragentNumbers = new DefaultNumbers ( "%ng%", "%ny%" );
        public DefaultNumbers GlobalNumbers = new DefaultNumbers ( "%NN%", "%NY%" );

        private DateTime m_GeneratingTime;

        public Default () : base ()
        {
            m_Processors = new ITemplated[] {
                YearProcessor,
                ShortYearProcessor,
                DispatchChannelProcessor,
                ProvinceProcessor,
                ContragentNumbers.SimpleNumberProcessor,
                ContragentNumbers.YearBasedNumberProcessor,
                GlobalNumbers.SimpleNumberProcessor,
                GlobalNumbers.YearBasedNumberProcessor
                };
            GenerationTime = DateTime.Now;
        }

        public override bool Process ( ref string templated_number )
        {
            // A null or empty template falls back to %NN% before the base processing, and the
            // fallback is also written back through the ref parameter.
            if ( string.IsNullOrEmpty ( templated_number ) ) templated_number = Template;
            return base.Process ( ref templated_number );
        }

        /// <summary>
        /// Only the setter is overridden; each assigned time is copied to m_GeneratingTime, where
        /// GeneratingTime exposes it, and then passed on to the base.
        /// </summary>
        public override DateTime GenerationTime
        {
            set
            {
                m_GeneratingTime = value;
                base.GenerationTime = value;
            }
        }

        public DateTime GeneratingTime { get { return m_GeneratingTime; } }
    }
}
