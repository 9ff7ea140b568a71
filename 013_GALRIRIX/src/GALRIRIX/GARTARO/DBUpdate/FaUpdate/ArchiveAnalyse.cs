/*
 * Plain data carrier with an identifier, three dates kept as strings and a list of earlier balance
 * models, and no behavior of its own.
 */
using GALRIRIX.GARTARO.Domain.FA.App;
using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.DBUpdate.FaUpdate
{
    public class ArchiveAnalyse
    {
        public Guid id { get; set; }
        public string DateCreated { get; set; }
        public string DateStart { get; set; }
        public string DateFinish { get; set; }
        public List<ПервичныеБалансыМодель> OldBalances { get; set; }
    }
}
