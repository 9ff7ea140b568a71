/*
 * Builds a throwaway folder tree under the system temp directory, writes Russian text files into
 * it, indexes it with FileIndexer and queries the index with FileSearcher. Each test gets a fresh
 * root from the constructor, and Dispose removes it, so no index carries over between tests. Index
 * registers one folder under two result groups, so one pass feeds both content and folder-name
 * searches. The tests check that other word forms match, that hits are highlighted, and that a
 * second pass drops files deleted from disk.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using GALRIRIX.GARTARO.Search;
using Xunit;

namespace Search.Tests
{
    public class FileIndexTests : IDisposable
    {
        /// <summary>
        /// A GUID in the folder name keeps repeated or parallel runs from sharing an index; the "N"
        /// format gives 32 hex digits with no dashes.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "search-tests-" + Guid.NewGuid().ToString("N"));

        private string FM { get { return Path.Combine(root, "fm"); } }
        /// <summary>
        /// The folder name holds a space and Cyrillic letters, so such paths go through the
        /// indexer; the DialogPhrase search below expects this exact name back.
        /// </summary>
        private string Docs { get { return Path.Combine(FM, "Документы Иванов"); } }
        private string IndexDir { get { return Path.Combine(root, "index", "Files"); } }

        public FileIndexTests()
        {
            Directory.CreateDirectory(Docs);
        }

        public void Dispose()
        {
            // The recursive delete removes the written files and the index built under the same
            // root.
            Directory.Delete(root, true);
        }

        private string Write(string name, string text)
        {
            string path = Path.Combine(Docs, name);
            File.WriteAllText(path, text, Encoding.Default);
            return path;
        }

        private void Index()
        {
            // Both entries point at the fm root rather than Docs. Documents covers file contents
            // under it, and DialogPhrase lets the folder name itself be found, as the first test's
            // last assertion shows.
            var dirs = new List<DirectoryIndex> { new DirectoryIndex(SearchResultGroup.Documents, FM), new DirectoryIndex(SearchResultGroup.DialogPhrase, FM) };
            // Each call builds a new FileIndexer over the same index directory, so a second call
            // is a fresh pass against what the first one left.
            new FileIndexer(IndexDir, dirs).RunIndex();
        }

        [Fact]
        public void IndexedFileIsFoundByAnotherFormOfItsWord()
        {
            Write("Собрание.txt", "Собрание кредиторов назначено на понедельник");
            Write("Отчёт.txt", "Отчёт управляющего о ходе процедуры");
            // No filter reads a .doc here: that file drops out, the pass goes on.
            File.WriteAllText(Path.Combine(Docs, "Договор.doc"), "-");
            Index();

            var searcher = new FileSearcher(IndexDir);
            // The query's word form differs from the one in the text, so a hit shows that matching
            // goes beyond exact strings.
            var found = searcher.Find("кредитору", SearchResultGroup.Documents);

            Assert.Equal(new[] { "Собрание.txt" }, found.Select(d => d.Name));
            Assert.Contains("<B>кредиторов</B>", searcher.HighlightContent(found[0]));
            Assert.Equal(new[] { "Документы Иванов" }, searcher.Find("документ", SearchResultGroup.DialogPhrase).Select(d => d.Name));
        }

        [Fact]
        public void FileDeletedFromDiskLeavesTheIndexOnTheNextPass()
        {
            string meeting = Write("Собрание.txt", "Собрание кредиторов");
            Write("Отчёт.txt", "Отчёт управляющего");
            Index();
            // Deleting between passes checks that the second pass drops the vanished file's entry
            // and keeps the file that is still there.
            File.Delete(meeting);
            Index();

            var searcher = new FileSearcher(IndexDir);
            Assert.Empty(searcher.Find("кредиторы", SearchResultGroup.Documents));
            Assert.Single(searcher.Find("управляющий", SearchResultGroup.Documents));
        }
    }
}
