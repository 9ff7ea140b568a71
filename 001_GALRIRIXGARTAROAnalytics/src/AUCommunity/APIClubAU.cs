// Stand-in for the arbitration managers' community site (an outside service) that hands out the
// agreement to sign and takes the signed archive: with no connection to the site, the agreement
// and its template are not to be had and the upload fails with a WebException, as its caller
// expects when offline. Saving and checking the copy kept in the user's storage is done for real.
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using GALRIRIX.GARTARO.Analytics.AUCommunity.Model;

namespace GALRIRIX.GARTARO.Analytics.AUCommunity
{
    public static class APIClubAU
    {
        public const string POST_AGREEMENT_PATH = "/agreement/upload";
        public const string SITE_REG_DEFAULT_PATH = "/site/registration";

        private static string _savedAgreementPath;

        private static WebException NoConnection()
        {
            return new WebException("Нет соединения с сервером сообщества", WebExceptionStatus.ConnectFailure);
        }

        public static string GetTermsOfUseTemplate()
        {
            return string.Empty;
        }

        public static CurrentAgreementInfo GetCurrentAgreementInfo()
        {
            throw NoConnection();
        }

        /// <summary>
        /// Содержимое файла по ссылке; null, когда его получить не удалось
        /// </summary>
        public static byte[] DowloadFromURL(string url)
        {
            return null;
        }

        public static string UploadFilesToRemoteUrl(string url, string fileName, byte[] content, NameValueCollection fields)
        {
            throw NoConnection();
        }

        /// <summary>
        /// Сохраняет соглашение в хранилище пользователя; без содержимого ничего не пишет
        /// </summary>
        public static void SaveAgreementToUserStorage(string folder, byte[] content, string name)
        {
            if (content == null) return;
            Directory.CreateDirectory(folder);
            _savedAgreementPath = Path.Combine(folder, name);
            File.WriteAllBytes(_savedAgreementPath, content);
        }

        /// <summary>
        /// Сохраненное соглашение не изменено: его MD5 совпадает с объявленным сервером
        /// </summary>
        public static bool ValidateInfo(CurrentAgreementInfo info)
        {
            if (info == null || string.IsNullOrEmpty(info.MD5) || _savedAgreementPath == null || !File.Exists(_savedAgreementPath))
                return false;
            using (MD5 md5 = MD5.Create())
            {
                string hash = System.BitConverter.ToString(md5.ComputeHash(File.ReadAllBytes(_savedAgreementPath))).Replace("-", string.Empty);
                return string.Equals(hash, info.MD5, System.StringComparison.OrdinalIgnoreCase);
            }
        }
    }
}
