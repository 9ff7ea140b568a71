/*
 * Enumerations of comparison operators for date, number and string filter conditions. Each member
 * carries a CompareVariant attribute with a caption, a description template and a SQL condition
 * template, in which {0} is the compared expression and {1}, plus {2} for intervals, are the
 * bounds.
 */
using GALRIRIX.Common.DataMap;
using log4net;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Common
{
    #region Common enums for filters

    public enum CompareDateVariants
    {
        /// <summary>
        /// Equal is pinned to 0, so an unset field of this enum type defaults to Equal.
        /// </summary>
        [CompareVariant("точная дата", "равно {0}", "{0} = {1}")]
        Equal = 0,
        [CompareVariant("позже или равно определенной дате", "позже или равно {0}", "{0} >= {1}")]
        MoreEqual,
        [CompareVariant("раньше или равно определенной дате", "раньше или равно {0}", "{0} <= {1}")]
        LessEqual,
        /// <summary>
        /// Interval is the only date variant whose SQL template has a third placeholder, which
        /// holds the upper BETWEEN bound.
        /// </summary>
        [CompareVariant("в интервале дат", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
        Interval
    }

    public enum CompareNumberVariants
    {
        [CompareVariant("равно", "равно {0}", "{0} = {1}")]
        Equal = 0,
        [CompareVariant("больше", "больше {0}", "{0} > {1}")]
        More,
        [CompareVariant("больше или равно", "больше или равно {0}", "{0} >= {1}")]
        MoreOrEqual,
        [CompareVariant("меньше", "меньше {0}", "{0} < {1}")]
        Less,
        [CompareVariant("меньше или равно", "меньше или равно {0}", "{0} <= {1}")]
        LessOrEqual,
        [CompareVariant("в интервале", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
        Interval,
        [CompareVariant("не равно", "не равно {0}", "{0} <> {1}")]
        NotEqual
    }

    public enum CompareStringVariants
    {
        /// <summary>
        /// The fourth argument places the value among % wildcards for LIKE: for "abc", Like gives
        /// "%abc%", StartWith gives "abc%" and EndWith gives "%abc".
        /// </summary>
        [CompareVariant("содержит значение", "содержит '{0}'", "{0} LIKE {1}", "%{0}%")]
        Like = 0,
        [CompareVariant("начинается с", "начинается с '{0}'", "{0} LIKE {1}", "{0}%")]
        StartWith,
        [CompareVariant("заканчивается на", "заканчивается на '{0}'", "{0} LIKE {1}", "%{0}")]
        EndWith,
        [CompareVariant("равно", "равно '{0}'", "{0}={1}", "{0}")]
        Equal
    }

    #endregion

}
