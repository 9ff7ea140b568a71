/*
 * Paging settings for a query, namely a wrapper, start Position and MaxSize, defaulting to 0 and
 * 200.
 */
namespace GALRIRIX.BLL.Interface
{
	using GALRIRIX.Common;

	public class QuerySpecificator
	{
		public IWrapper Wrapper;
		public int MaxSize;
		public int Position;

		public QuerySpecificator()
		{
			Wrapper=null;
			MaxSize=200;
			Position=0;
		}

		public QuerySpecificator(IWrapper w, int p,  int m)
		{
			Wrapper=w;
			MaxSize=m;
			Position=p;
		}

		/// <summary>
		/// Uses MaxSize 0 and Position -1, unlike GetAll, which uses Position 0 and MaxSize -1.
		/// </summary>
		public void All()
		{
			MaxSize=0;
			Position=-1;
		}

		/// <summary>
		/// One shared static instance, so writing its fields changes it for every caller.
		/// </summary>
		public static QuerySpecificator GetAll=new QuerySpecificator(null, 0, -1);
	}
}
