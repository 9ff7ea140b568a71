/*
 * Chains two IWrapper objects, so w1 wraps first and w2 then wraps w1's result.
 */
namespace GALRIRIX.Common
{
	public class WrapperComposition : IWrapper
	{
		public IWrapper w1, w2;

		public WrapperComposition(IWrapper w1, IWrapper w2)
		{
			this.w1 = w1;
			this.w2 = w2;
		}

		public object Wrap(object o)
		{
			return w2.Wrap(w1.Wrap(o));
		}

		/// <summary>
		/// When either wrapper is null it returns the other one, and null when both are null.
		/// </summary>
		public static IWrapper SafeCreate(IWrapper w1, IWrapper w2)
		{
			if (w1 != null)
			{
				if (w2 != null)
				{
					return new WrapperComposition(w1, w2);
				}
				else
					return w1;
			}
			else
				return w2;
		}
	}
}
