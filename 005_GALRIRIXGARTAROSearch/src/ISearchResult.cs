namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// A hit of the file index (DocumentBase) or of the object index (ObjectBase): FullTextSearcher
    /// groups the hits by Group and takes the best five by Score.
    /// </summary>
    public interface ISearchResult
    {
        float Score { get; }

        SearchResultGroup Group { get; }
    }
}
