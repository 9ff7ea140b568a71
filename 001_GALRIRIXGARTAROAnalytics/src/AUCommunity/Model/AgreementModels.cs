// Part of the community site stand-in: the agreement description and the answer to an upload.
namespace GALRIRIX.GARTARO.Analytics.AUCommunity.Model
{
    public class CurrentAgreementInfo
    {
        public string Name { get; set; }
        public string Url { get; set; }
        public long Size { get; set; }
        public string Date { get; set; }
        public string MD5 { get; set; }
    }

    public class ArchivePostInfo
    {
        public bool success { get; set; }
        public string url { get; set; }
        public string error { get; set; }
    }
}
