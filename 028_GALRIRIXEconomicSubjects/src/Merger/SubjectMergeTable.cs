/*
 * Merge table for an old, a new and a merged subject, whose field list is chosen from the old
 * subject alone.
 */
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class SubjectMergeTable : ObjectValues
    {
        public SubjectMergeTable ( ISubject Old, ISubject New, ISubject Merged )
            : base ( Old, New, Merged, SpecifiersCollectionProvider.GetSpecifiers ( Old ) )
        { }
        public ISubject MergedResult { get { return ( ISubject ) m_Merged; } }
    }
}
