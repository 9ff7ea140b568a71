/*
 * Holds two optional decimal amounts, both null until assigned.
 */
using System.Data.OleDb;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace CaseForms
{
    class AmountHolder
    {
        public decimal? FirstAmount = null;
        public decimal? SecondAmount = null;
    }
}
