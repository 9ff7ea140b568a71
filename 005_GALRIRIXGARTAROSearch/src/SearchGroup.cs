/*
 * Bundles the results of one SearchResultGroup under the group's display text and exposes the
 * first five for display. IsMoreResults and the count caption let the UI offer the rest.
 */
using System;
using System.Collections;
using System.Linq;
using Slepov.Russian.Morpher;

namespace GALRIRIX.GARTARO.Search
{
	public class SearchGroup : SearchResultBase
	{
		public const int TOP_COUNT = 5;

	    public IList SearchResults { get; set; }

	    public SearchResultGroup Group { get; set; }

		public IList TopSearchResults
		{
			get
			{
                return SearchResults.Cast<object>().Take(TOP_COUNT).ToList();
			}
		}


        public bool IsMoreResults
        {
			get
			{
				return SearchResults.Count > TOP_COUNT;
			}
		}

		public string CountOfFound
		{
			get
			{
				return CalculateCountOfFound();
			}
		}

		public SearchGroup(SearchResultGroup group, IList results)
			: base(Utils.FormatEnum(group))
		{
			Group = group;
            SearchResults = results;

            // Score is the highest score among results that are SearchResultBase. Max throws if
            // the list holds none of them.
            if (results != null)
			    Score = results.OfType<SearchResultBase>().Max(r => r.Score);
		}

        private string CalculateCountOfFound()
        {
            Склонятель склонятель = new Склонятель();

            // The morpher agrees the noun with the count, and the caption prints that form after
            // the number.
            var nouns = склонятель.Согласовать((uint)SearchResults.Count, "запись");
            return string.Format("Показать {0} {1}…", SearchResults.Count, nouns);
        }
	}
}
