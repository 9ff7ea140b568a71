/*
 * Runs the ContactAPI client against a local AnalyticsServer that answers from a JSON file in the
 * test binaries' folder. Each test first sets a new temp settings file, then stores the server's
 * prefix as the analytics link, so the client talks to the local server. Each test uses its own
 * port, and the server is disposed when its using block ends.
 */
using System;
using System.IO;
using System.Linq;
using AnalyticsService;
using GALRIRIX.GARTARO.Analytics.API;
using GALRIRIX.GARTARO.Common;
using Xunit;

namespace Services.Tests
{
    public class AnalyticsTests
    {
        [Fact]
        public void CounterpartyCheckFindsCompanyAndReadsItsCard()
        {
            const string prefix = "http://127.0.0.1:18765/";
            Settings.SettingsFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".config");
            // The stored link is the prefix without its final slash.
            Settings.Instance.ALinkAnalytics = prefix.TrimEnd('/');
            using (new AnalyticsServer(prefix, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "analytics-data.json")))
            {
                ContactAPI api = new ContactAPI();
                Assert.True(api.IsAuthorized());

                var found = api.SearchContragents("Ромашка", new ContactAPI.SearchOptions()).ToList();

                Assert.Single(found);
                // The id returned by the search is passed back into the card request, so one test
                // covers both the search call and the card call.
                ContactFullAssert(api, found[0].id, "7728513882");
            }
        }

        [Fact]
        public void PostOfficeCardComesWithItsAddressInParts()
        {
            const string prefix = "http://127.0.0.1:18766/";
            Settings.SettingsFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".config");
            Settings.Instance.ALinkAnalytics = prefix.TrimEnd('/');
            using (new AnalyticsServer(prefix, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "analytics-data.json")))
            {
                var post = new ContactAPI().GetPostContact();

                Assert.Single(post);
                Assert.Equal("7724490000", post[0].inn);
                Assert.Equal("Москва", post[0].city);
            }
        }

        /// <summary>
        /// Fetches the full card by id and checks only its INN. A null card fails the NotNull check
        /// before the field is read.
        /// </summary>
        private static void ContactFullAssert(ContactAPI api, string id, string inn)
        {
            var card = api.GetInfoByContragent(id);
            Assert.NotNull(card);
            Assert.Equal(inn, card.inn);
        }
    }
}
