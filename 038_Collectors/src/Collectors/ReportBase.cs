/*
 * Stores the output path once; each subclass writes its files there in Execute.
 */
namespace Collectors {
    public abstract class ReportBase {
        protected readonly string OutputDirectory;
        public ReportBase(string path) {
            OutputDirectory = path;
        }

        public abstract void Execute();
    }
}
